Namespace eBook.BusinessLayer.DefaultBooks

    ''' <summary>The customs data of the invoices.</summary>
    Public Class FacturaDatosAduana

        ''' <summary>The tag that names the yearly customs data books.</summary>
        Public Class DatosAduanaFieldCollection
            Public Const BookTag As String = "DatosAduana"
        End Class

    End Class

End Namespace
