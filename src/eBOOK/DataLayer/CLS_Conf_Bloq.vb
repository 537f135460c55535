Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer

    ''' <summary>
    ''' Book records (table CONF_BLOQ). A book marked deleted is left out of every lookup.
    ''' </summary>
    Public Class CLS_Conf_Bloq

        ''' <summary>
        ''' Table name used by Find, SimpleHelp_FindBy, Insert and Update. GetNextAvailableBookId
        ''' and DeleteLogic write CONF_BLOQ into their SQL directly, so renaming the table means
        ''' changing those queries too.
        ''' </summary>
        Private Const TableName As String = "CONF_BLOQ"

        ''' <summary>
        ''' Stays Nothing until a caller sets it; the property then falls back to the system
        ''' connection string.
        ''' </summary>
        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                ' The fallback applies only to Nothing, so an empty string set by a caller is kept
                ' and passed on as it is.
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>Nothing when there is no such book.</summary>
        Public Function GetBook(ByVal BookId As Integer) As CLS_BookInfo
            ' Find skips deleted books, so the Id of a deleted book also gives Nothing.
            Return Find("Id", BookId)
        End Function

        ''' <summary>0 when there is no book with that name.</summary>
        Public Function GetBookId(ByVal BookName As String) As Integer
            Dim book As CLS_BookInfo = Find("Name", BookName)
            ' 0 stands for "not found"; the next-Id query numbers an empty table from 1.
            Return If(book Is Nothing, 0, book.Id)
        End Function

        ''' <summary>The first book whose column holds the value.</summary>
        Friend Function Find(ByVal Column As String, ByVal Value As Object) As CLS_BookInfo
            ' The column name goes into the SQL text inside brackets, not as a parameter, so it
            ' must be a real CONF_BLOQ column; this class and the library copier pass only "Id"
            ' and "Name". Ordering by Id makes the lowest matching Id the one returned.
            Dim table As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE [{1}] = @Value AND Status <> @Deleted ORDER BY Id", TableName, Column), ConnectionString,
                                                                New SqlParameter("@Value", Value), New SqlParameter("@Deleted", CInt(CLS_BookInfo.eStatus.Deleted)))
            Return SQLFunctions.ToEntities(Of CLS_BookInfo)(table).FirstOrDefault
        End Function

        ''' <summary>Query by example over the books that are not deleted.</summary>
        Public Function SimpleHelp_FindBy(ByVal Filter As CLS_BookInfo) As List(Of CLS_BookInfo)
            ' The deleted filter runs in memory after the query, so deleted rows are still fetched
            ' and then dropped.
            Return SQLFunctions.FindBy(TableName, Filter, ConnectionString).Where(Function(b) b.Status <> CLS_BookInfo.eStatus.Deleted).ToList
        End Function

        ''' <summary>The Id the next book added will get.</summary>
        Public Function GetNextAvailableBookId() As Integer
            ' MAX reads every row, deleted ones included, so a deleted book's Id is not given out
            ' again. For example, Ids 1, 2 and 7 (7 deleted) give 8.
            Return CInt(SqlHelper.ExecuteScalar("SELECT ISNULL(MAX(Id), 0) + 1 FROM CONF_BLOQ", ConnectionString))
        End Function

        Public Function Insert(ByVal Book As CLS_BookInfo) As Integer
            ' "Id" names the key column for the insert.
            Return SQLFunctions.Insert(TableName, Book, "Id", ConnectionString)
        End Function

        Public Function Update(ByVal Book As CLS_BookInfo) As Integer
            Return SQLFunctions.Update(TableName, Book, "Id", ConnectionString)
        End Function

        Public Function DeleteLogic(ByVal BookId As Integer) As Integer
            ' A logical delete: the row stays, with Status set to Deleted, and every lookup above
            ' then hides it. The result is the number of rows changed, 0 when no book has that Id.
            Return SqlHelper.ExecuteNonQuery("UPDATE CONF_BLOQ SET Status = @Deleted WHERE Id = @Id", ConnectionString,
                                             New SqlParameter("@Deleted", CInt(CLS_BookInfo.eStatus.Deleted)), New SqlParameter("@Id", BookId))
        End Function

    End Class

End Namespace
