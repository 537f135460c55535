Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace Estuder.DataLayer

    ''' <summary>
    ''' The activity log (table Bitacora). ST marks the entries already sent as statistics; the
    ''' upload flag lives in CONFIG99.SendingStatistics.
    ''' </summary>
    Public Class CLS_Bitacora

        ''' <summary>
        ''' Every report and batch query shares this list. UserId and SCC are not read back, so
        ''' these rows carry the ST mark but not the change-control mark.
        ''' </summary>
        Private Const Columns As String = "ID, CreationDate, LogType, Message, ModuBita, FormBita, ElmtBita, Version, UsrNameBita, StationName, ST"

        ''' <summary>
        ''' Stays Nothing until set; the property then falls back to the Estuder connection string
        ''' of GLOBAL.CONFIG.
        ''' </summary>
        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.EstuderConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' Both PushBitacora overloads use this insert. It stamps CreationDate with Now and starts
        ''' ST and SCC at 0, so the entry waits for both the statistics upload and the change
        ''' control. It returns the new ID from SCOPE_IDENTITY.
        ''' </summary>
        Private Function Insert(UserId As Integer, UserName As String, LogType As CLS_BitacoraInfo.eType, LogMessage As String, StationName As String, ProductName As String, FormName As String, Element As Integer, Version As String) As Integer
            Return CInt(SqlHelper.ExecuteScalar("INSERT INTO Bitacora (CreationDate, UserId, UsrNameBita, LogType, Message, StationName, ModuBita, FormBita, ElmtBita, Version, ST, SCC) " &
                "VALUES (@CreationDate, @UserId, @UsrNameBita, @LogType, @Message, @StationName, @ModuBita, @FormBita, @ElmtBita, @Version, 0, 0); SELECT SCOPE_IDENTITY()", ConnectionString,
                New SqlParameter("@CreationDate", Now), New SqlParameter("@UserId", UserId), New SqlParameter("@UsrNameBita", UserName), New SqlParameter("@LogType", CInt(LogType)),
                New SqlParameter("@Message", LogMessage), New SqlParameter("@StationName", StationName), New SqlParameter("@ModuBita", ProductName),
                New SqlParameter("@FormBita", FormName), New SqlParameter("@ElmtBita", Element), New SqlParameter("@Version", Version)))
        End Function

        Public Function PushBitacora(UserId As Integer, LogType As CLS_BitacoraInfo.eType, LogMessage As String, StationName As String) As Integer
            ' Stores a bare entry with no user name, product, form or version, and element 0.
            Return Insert(UserId, Nothing, LogType, LogMessage, StationName, Nothing, Nothing, 0, Nothing)
        End Function

        Public Function PushBitacora(User As PROCNASA.Classes.CLS_USUARIO, LogType As CLS_BitacoraInfo.eType, LogMessage As String, StationName As String, ProductName As String, FormName As String, Element As CLS_OptionTypeInfo.eMinetraElement, Version As String) As Integer
            ' Takes the ID and Login from User, which must not be Nothing; Element goes in as its
            ' integer value.
            Return Insert(User.ID, User.Login, LogType, LogMessage, StationName, ProductName, FormName, Element, Version)
        End Function

        Public Function GetSimpleReport(InitialDate As Date, FinalDate As Date) As DataTable
            ' BETWEEN includes both ends. A FinalDate with no time part covers only the first
            ' instant of that day, so later entries from that day are left out.
            Return SqlHelper.ExecuteDatatable("SELECT " & Columns & " FROM Bitacora WHERE CreationDate BETWEEN @InitialDate AND @FinalDate ORDER BY ID", ConnectionString,
                New SqlParameter("@InitialDate", InitialDate), New SqlParameter("@FinalDate", FinalDate))
        End Function

        Public Function GetSimpleReport(InitialDate As Date, FinalDate As Date, UserId As String) As DataTable
            ' UserId is compared with UsrNameBita, the login name that Insert stores, not with the
            ' numeric UserId column.
            Return SqlHelper.ExecuteDatatable("SELECT " & Columns & " FROM Bitacora WHERE CreationDate BETWEEN @InitialDate AND @FinalDate AND UsrNameBita = @UserId ORDER BY ID", ConnectionString,
                New SqlParameter("@InitialDate", InitialDate), New SqlParameter("@FinalDate", FinalDate), New SqlParameter("@UserId", UserId))
        End Function

        Public Function ExisteEnBitacora(InitialDate As Date, FinalDate As Date, TipoBitacora As CLS_BitacoraInfo.eType) As Boolean
            ' True when at least one entry of that type falls in the inclusive range.
            Return CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM Bitacora WHERE CreationDate BETWEEN @InitialDate AND @FinalDate AND LogType = @LogType", ConnectionString,
                New SqlParameter("@InitialDate", InitialDate), New SqlParameter("@FinalDate", FinalDate), New SqlParameter("@LogType", CInt(TipoBitacora)))) > 0
        End Function

        Public Function GetBitacora(InitialDate As Date, FinalDate As Date, TipoBitacora As CLS_BitacoraInfo.eType, Mensaje As String) As List(Of CLS_BitacoraInfo)
            ' The message must match exactly, as well as the type and the date range.
            Dim table = SqlHelper.ExecuteDatatable("SELECT " & Columns & " FROM Bitacora WHERE CreationDate BETWEEN @InitialDate AND @FinalDate AND LogType = @LogType AND Message = @Message ORDER BY ID", ConnectionString,
                New SqlParameter("@InitialDate", InitialDate), New SqlParameter("@FinalDate", FinalDate), New SqlParameter("@LogType", CInt(TipoBitacora)), New SqlParameter("@Message", Mensaje))
            ' Each row is converted by GetBitacora(Row) below, keeping ID order.
            Return table.Rows.Cast(Of DataRow).Select(Function(row) GetBitacora(row)).ToList
        End Function

        Public Function GetBitacora(Row As DataRow) As CLS_BitacoraInfo
            Return SQLFunctions.ToEntity(Of CLS_BitacoraInfo)(Row)
        End Function

        ''' <summary>Kilobytes taken by the entries older than the given days.</summary>
        Public Function SpaceUsed(Dias As Integer) As Single
            ' Estimates the size by summing the character lengths of the text columns plus 32 per
            ' row. ISNULL stops a NULL column from making the row's sum NULL. It uses the same
            ' limit as CleanBitacora, so it reports what cleaning would remove.
            Dim value As Object = SqlHelper.ExecuteScalar("SELECT SUM(LEN(ISNULL(Message, '')) + LEN(ISNULL(ModuBita, '')) + LEN(ISNULL(FormBita, '')) + LEN(ISNULL(UsrNameBita, '')) + LEN(ISNULL(StationName, '')) + 32) FROM Bitacora WHERE CreationDate < @Limit",
                ConnectionString, New SqlParameter("@Limit", Today.AddDays(-Dias)))
            ' SUM over no rows gives NULL, which is returned as 0; otherwise the total is divided
            ' by 1024, so 2048 gives 2.
            Return If(value Is DBNull.Value, 0, CSng(value) / 1024)
        End Function

        ''' <summary>Removes the entries older than the given days.</summary>
        Public Function CleanBitacora(Dias As Integer) As Boolean
            ' The limit is midnight of today minus Dias, so Dias 0 deletes everything before
            ' today; True is returned whether or not any row was deleted.
            SqlHelper.ExecuteNonQuery("DELETE FROM Bitacora WHERE CreationDate < @Limit", ConnectionString, New SqlParameter("@Limit", Today.AddDays(-Dias)))
            Return True
        End Function

        ''' <summary>The entries of the given database not yet taken by the change control (SCC).</summary>
        Public Function GetSCCBitacora(ConnectionString As String) As DataTable
            ' The parameter hides the property, so this reads whatever database the caller names,
            ' not this instance's.
            Return SqlHelper.ExecuteDatatable("SELECT " & Columns & " FROM Bitacora WHERE SCC = 0 ORDER BY ID", ConnectionString)
        End Function

        Public Function UpdateSCCBitacora(Id As Integer, ConnectionString As String) As Boolean
            ' True only when a row with that ID was marked.
            Return SqlHelper.ExecuteNonQuery("UPDATE Bitacora SET SCC = 1 WHERE ID = @Id", ConnectionString, New SqlParameter("@Id", Id)) > 0
        End Function

        ''' <summary>Takes the upload flag; False when another upload holds it.</summary>
        Public Function VerifySendingStatistics() As Boolean
            ' Checks and sets in one UPDATE. It touches only the lowest-Id CONFIG99 row, and only
            ' when its flag is 0 or NULL, so of two racing callers one gets True and the other
            ' False. The winner must call ResetSendingStatistics afterwards, or every later upload
            ' gets False.
            Return SqlHelper.ExecuteNonQuery("UPDATE CONFIG99 SET SendingStatistics = 1 WHERE Id = (SELECT MIN(Id) FROM CONFIG99) AND ISNULL(SendingStatistics, 0) = 0", ConnectionString) > 0
        End Function

        Public Sub ResetSendingStatistics()
            ' Clears the flag on every CONFIG99 row, not only the row that VerifySendingStatistics
            ' set.
            SqlHelper.ExecuteNonQuery("UPDATE CONFIG99 SET SendingStatistics = 0", ConnectionString)
        End Sub

        ''' <summary>The next batch of entries not sent yet.</summary>
        Public Function GetTopBitacora() As DataTable
            ' Reads at most 100 entries with ST 0, lowest ID first.
            Return SqlHelper.ExecuteDatatable("SELECT TOP 100 " & Columns & " FROM Bitacora WHERE ST = 0 ORDER BY ID", ConnectionString)
        End Function

        ''' <summary>Stores the sent mark (ST) of each row of the batch.</summary>
        Public Sub UpdateSentAttempt(Table As DataTable)
            For Each row As DataRow In Table.Rows
                ' Writes back each row's ST, so rows left at 0 return in the next batch; the table
                ' needs ST and ID columns.
                SqlHelper.ExecuteNonQuery("UPDATE Bitacora SET ST = @ST WHERE ID = @Id", ConnectionString, New SqlParameter("@ST", row("ST")), New SqlParameter("@Id", row("ID")))
            Next
        End Sub

        Public Sub CleanSent()
            ' Deletes only the entries whose ST is 1.
            SqlHelper.ExecuteNonQuery("DELETE FROM Bitacora WHERE ST = 1", ConnectionString)
        End Sub

    End Class

End Namespace
