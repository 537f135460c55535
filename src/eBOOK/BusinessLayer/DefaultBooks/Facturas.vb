Namespace eBook.BusinessLayer.DefaultBooks

    ''' <summary>The invoices book; its template is the one of the yearly Sinfonía books.</summary>
    Public Class Facturas

        Public Const BookName As String = "eFacturas"

        ''' <summary>The tag that names the yearly invoices books.</summary>
        Public Class FacturasFieldCollection
            Public Const BookTag As String = "Facturas"
        End Class

    End Class

End Namespace
