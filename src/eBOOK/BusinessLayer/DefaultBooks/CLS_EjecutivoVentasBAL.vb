Namespace eBook.BusinessLayer.DefaultBooks

    ''' <summary>
    ''' The sales executives book (eEjecutivosVentas), whose key CveEjecutivoVenta the client
    ''' book binds to.
    ''' </summary>
    Public Class CLS_EjecutivoVentasBAL

        Public Const BookName As String = "eEjecutivosVentas"

        ''' <summary>The executives help, created on first use; 0 when the book does not exist.</summary>
        Public Shared Function GetOrCreateHelpCveEjecutivo() As Integer
            Return CLS_BaseDefaultBook.GetOrCreateBookHelp(BookName, "AyudaEjecutivosVentas", "CveEjecutivoVenta", "Cve. Ejecutivo", "Nombre", "Nombre")
        End Function

    End Class

End Namespace
