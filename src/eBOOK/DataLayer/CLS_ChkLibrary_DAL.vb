Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace eBook.DataLayer

    ''' <summary>
    ''' Table lookups of the library copier: a given connection string names the library to look
    ''' in, an empty one this object's library.
    ''' </summary>
    Public Class CLS_ChkLibrary_DAL

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        Private Function Library(ByVal NewConnectionString As String) As String
            Return If(String.IsNullOrEmpty(NewConnectionString), ConnectionString, NewConnectionString)
        End Function

        Public Function ExistTableName(ByVal TableName As String, ByVal NewConnectionString As String) As Boolean
            Return SQLDisconectedSchema.TableExists(TableName, Library(NewConnectionString))
        End Function

        ''' <summary>The header table of the book with that name; Nothing when there is no such book.</summary>
        Public Function GetHeaderTableName(ByVal BookName As String, ByVal NewConnectionString As String) As String
            Dim book As CLS_BookInfo = New CLS_Conf_Bloq With {.ConnectionString = Library(NewConnectionString)}.Find("Name", BookName)
            Return If(book Is Nothing, Nothing, book.HeaderTableName)
        End Function

        ''' <summary>The detail table of the book with that name; Nothing when there is no such book.</summary>
        Public Function GetDetailtableName(ByVal BookName As String, ByVal NewConnectionString As String) As String
            Dim book As CLS_BookInfo = New CLS_Conf_Bloq With {.ConnectionString = Library(NewConnectionString)}.Find("Name", BookName)
            Return If(book Is Nothing, Nothing, book.DetailTableName)
        End Function

    End Class

End Namespace
