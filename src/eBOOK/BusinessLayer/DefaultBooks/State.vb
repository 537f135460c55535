Namespace eBook.BusinessLayer.DefaultBooks

    ''' <summary>
    ''' The states book (eEstados): its help lists the state key and name, and carries the
    ''' country of each state (DataLayer.DefaultBooks.State.CountryIdField) to filter by it.
    ''' </summary>
    Public Class State

        Public Const BookName As String = "eEstados"

        ''' <summary>The states help, created on first use; 0 when the book does not exist.</summary>
        Public Shared Function GetOrCreateHelp() As Integer
            Return CLS_BaseDefaultBook.GetOrCreateBookHelp(BookName, "AyudaEstados", "IdEstado", "Clave", "Nombre", "Estado")
        End Function

    End Class

End Namespace
