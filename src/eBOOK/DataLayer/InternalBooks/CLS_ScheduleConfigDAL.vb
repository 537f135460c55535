Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer.InternalBooks

    ''' <summary>
    ''' Agenda configurations: the rows of the header table of the book iScheduleConfig. The
    ''' agenda's book (BookId) is kept in the column Book; Notificar has no column in that book.
    ''' </summary>
    Public Class CLS_ScheduleConfigDAL

        ''' <summary>
        ''' The book whose header table TableName looks up; the table's real name is not written
        ''' anywhere in this class.
        ''' </summary>
        Private Const BookName As String = "iScheduleConfig"
        ''' <summary>
        ''' Every column plus Book a second time under the alias BookId, so the entity mapping fills
        ''' BookId. The lookups, FindBy and GetSchedulesConfig all select with it.
        ''' </summary>
        Private Const Columns As String = "*, Book AS BookId"

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                ' Until a connection string is set, or after it is set back to Nothing, every call
                ' runs on the global system connection.
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        Private Function TableName() As String
            ' The name is asked for on each call, on this object's connection. It is then wrapped
            ' in brackets so a name with spaces stays one identifier.
            Return String.Format("[{0}]", New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName))
        End Function

        ''' <summary>Nothing when there is no such configuration.</summary>
        Public Function GetScheduleConfig(ByVal Id As Integer) As CLS_ScheduleConfigInfo
            ' Matches the ID column; passing Columns makes BookId come back filled.
            Return SQLFunctions.FindFirst(Of CLS_ScheduleConfigInfo)(TableName, "ID", Id, ConnectionString, Columns)
        End Function

        ''' <summary>Nothing when there is no configuration with that code.</summary>
        Public Function GetScheduleConfig(ByVal Code As String) As CLS_ScheduleConfigInfo
            Return SQLFunctions.FindFirst(Of CLS_ScheduleConfigInfo)(TableName, "Code", Code, ConnectionString, Columns)
        End Function

        ''' <summary>Configurations that match every value the filter sets (Id, BookId, Code, Name, Description).</summary>
        Public Function FindBy(ByVal ScheduleConfigInfo As CLS_ScheduleConfigInfo) As List(Of CLS_ScheduleConfigInfo)
            Dim where As New List(Of String), parameters As New List(Of SqlParameter)
            ' This is query by example. An Id or BookId of 0 becomes Nothing and so means "any",
            ' as does a Code, Name or Description left Nothing. Book is the column that holds
            ' BookId.
            For Each column In {("ID", If(ScheduleConfigInfo.Id = 0, Nothing, CObj(ScheduleConfigInfo.Id))), ("Book", If(ScheduleConfigInfo.BookId = 0, Nothing, CObj(ScheduleConfigInfo.BookId))),
                                ("Code", CObj(ScheduleConfigInfo.Code)), ("Name", CObj(ScheduleConfigInfo.Name)), ("Description", CObj(ScheduleConfigInfo.Description))}
                ' A skipped value adds no condition; an empty string is not Nothing and does
                ' filter.
                If column.Item2 Is Nothing Then Continue For
                ' Each kept column adds "[col] = @col" and a parameter of the same name. For
                ' example, BookId 7 with Code "A" gives WHERE [Book] = @Book AND [Code] = @Code.
                where.Add(String.Format("[{0}] = @{0}", column.Item1))
                parameters.Add(New SqlParameter("@" & column.Item1, column.Item2))
            Next
            Dim sql As String = String.Format("SELECT {0} FROM {1}", Columns, TableName)
            ' With no condition every configuration is returned, and there is no ORDER BY.
            If where.Count > 0 Then sql &= " WHERE " & String.Join(" AND ", where)
            Return SQLFunctions.ToEntities(Of CLS_ScheduleConfigInfo)(SqlHelper.ExecuteDatatable(sql, ConnectionString, parameters.ToArray))
        End Function

        Private Shared Function Parameters(ByVal Info As CLS_ScheduleConfigInfo) As SqlParameter()
            ' Texts and EsAvanzada left Nothing are sent as DBNull, so they are written as NULL.
            ' Id and BookId are always sent, 0 included.
            Return {New SqlParameter("@Id", Info.Id), New SqlParameter("@Code", If(Info.Code, DBNull.Value)), New SqlParameter("@Name", If(Info.Name, DBNull.Value)),
                    New SqlParameter("@Description", If(Info.Description, DBNull.Value)), New SqlParameter("@Book", Info.BookId), New SqlParameter("@EsAvanzada", If(Info.EsAvanzada, DBNull.Value))}
        End Function

        ''' <summary>Adds the configuration and returns its new Id.</summary>
        Public Function Insert(ByVal ScheduleConfigInfo As CLS_ScheduleConfigInfo) As Integer
            ' The table assigns the Id. SCOPE_IDENTITY in the same batch returns the identity of
            ' this insert, which is written back into the passed object before it is returned.
            ScheduleConfigInfo.Id = CInt(SqlHelper.ExecuteScalar(String.Format("INSERT INTO {0} (Code, Name, Description, Book, EsAvanzada) VALUES (@Code, @Name, @Description, @Book, @EsAvanzada); SELECT SCOPE_IDENTITY()", TableName),
                                                             ConnectionString, Parameters(ScheduleConfigInfo)))
            Return ScheduleConfigInfo.Id
        End Function

        ''' <summary>Rewrites the configuration; returns the rows changed.</summary>
        Public Function Update(ByVal ScheduleConfigInfo As CLS_ScheduleConfigInfo) As Integer
            ' Every column is overwritten from the object, with Nothing becoming NULL. The row is
            ' found by Id, and 0 comes back when no row has it.
            Return SqlHelper.ExecuteNonQuery(String.Format("UPDATE {0} SET Code = @Code, Name = @Name, Description = @Description, Book = @Book, EsAvanzada = @EsAvanzada WHERE ID = @Id", TableName),
                                             ConnectionString, Parameters(ScheduleConfigInfo))
        End Function

        Public Function Delete(ByVal ConfigurationID As Integer) As Integer
            ' Returns the rows removed, 0 when there is no such Id. The view CreateView made for
            ' the configuration is left in place.
            Return SqlHelper.ExecuteNonQuery(String.Format("DELETE FROM {0} WHERE ID = @Id", TableName), ConnectionString, New SqlParameter("@Id", ConfigurationID))
        End Function

        ''' <summary>
        ''' (Re)creates the view VW_ followed by the configuration's code over the header table of
        ''' the configuration's book, the rows its agenda shows.
        ''' </summary>
        Public Sub CreateView(ByVal ScheduleConfigInfo As CLS_ScheduleConfigInfo)
            ' The book is looked up by BookId on this object's connection.
            Dim book As EntityObjects.CLS_BookInfo = New CLS_Conf_Bloq With {.ConnectionString = ConnectionString}.GetBook(ScheduleConfigInfo.BookId)
            ' This check runs before anything is dropped, so a missing book leaves an existing
            ' view as it was.
            If book Is Nothing Then Throw New Exception(String.Format("No existe el libro {0} de la agenda.", ScheduleConfigInfo.BookId))
            ' The view name follows the code, e.g. code AG1 gives VW_AG1. A changed code therefore
            ' makes a new view beside the old one.
            Dim view As String = "VW_" & ScheduleConfigInfo.Code
            ' CREATE VIEW fails on an existing name, so the old view is dropped first. If the
            ' create then fails, the view is gone.
            If SQLDisconectedSchema.TableExists(view, ConnectionString) Then SQLDisconectedSchema.ExecuteNonQuery(String.Format("DROP VIEW [{0}]", view), ConnectionString)
            ' SQL Server binds SELECT * when the view is created, so columns later added to the
            ' book's table appear only after the view is recreated.
            SQLDisconectedSchema.ExecuteNonQuery(String.Format("CREATE VIEW [{0}] AS SELECT * FROM [{1}]", view, book.HeaderTableName), ConnectionString)
        End Sub

        Public Function GetSimpleHelpTable() As DataTable
            ' Just the four columns for a pick list, ordered by code, with no BookId alias.
            Return SqlHelper.ExecuteDatatable(String.Format("SELECT ID, Code, Name, Description FROM {0} ORDER BY Code", TableName), ConnectionString)
        End Function

        Public Function GetSchedulesConfig() As DataTable
            ' The same rows as FindBy with an empty filter, sorted by Code, but returned as a
            ' DataTable.
            Return SqlHelper.ExecuteDatatable(String.Format("SELECT {0} FROM {1} ORDER BY Code", Columns, TableName), ConnectionString)
        End Function

    End Class

End Namespace
