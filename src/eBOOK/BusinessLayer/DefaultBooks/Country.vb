Namespace eBook.BusinessLayer.DefaultBooks

    ''' <summary>
    ''' The countries book (ePaises): its help lists the country key and name.
    ''' </summary>
    Public Class Country

        Public Const BookName As String = "ePaises"

        ''' <summary>The countries help, created on first use; 0 when the book does not exist.</summary>
        Public Shared Function GetOrCreateHelp() As Integer
            Return CLS_BaseDefaultBook.GetOrCreateBookHelp(BookName, "AyudaPaises", "IdPais", "Clave", "Nombre", "País")
        End Function

    End Class

End Namespace
