Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace eBook.DataLayer

    ''' <summary>
    ''' Book tables and the books they belong to (table CONF_BLOQ).
    ''' </summary>
    Public Class CLS_MAESTRA

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>Nothing when there is no book with that name.</summary>
        Public Function GetHeaderTableName(ByVal BookName As String) As String
            Dim book As CLS_BookInfo = New CLS_Conf_Bloq With {.ConnectionString = ConnectionString}.Find("Name", BookName)
            Return If(book Is Nothing, Nothing, book.HeaderTableName)
        End Function

        ''' <summary>The book whose header or detail table this is; 0 when none.</summary>
        Public Function GetBookIdbyTableName(ByVal TableName As String) As Integer
            Dim books As New CLS_Conf_Bloq With {.ConnectionString = ConnectionString}
            Dim book As CLS_BookInfo = If(books.Find("HeaderTableName", TableName), books.Find("DetailTableName", TableName))
            Return If(book Is Nothing, 0, book.Id)
        End Function

    End Class

End Namespace
