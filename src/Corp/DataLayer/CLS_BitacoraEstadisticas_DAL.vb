Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.Corp.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace Corp.DataLayer

    ''' <summary>
    ''' The corporate statistics log (table BitacoraEstadisticas); Sent marks the entries the
    ''' statistics service took.
    ''' </summary>
    Public Class CLS_BitacoraEstadisticas_DAL

        ''' <summary>
        ''' Stays Nothing until set; the property then falls back to the Estuder connection string
        ''' of GLOBAL.CONFIG, and setting Nothing restores that fallback.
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
        ''' Inserts one entry with CreationDate from the local clock (Now) and Sent 0, so it joins
        ''' the unsent queue that GetTopBitacora reads. LogType and Element are stored as their
        ''' integer values, User must not be Nothing because its Login is read, and SCOPE_IDENTITY
        ''' returns the new Id.
        ''' </summary>
        Public Function PushBitacora(User As PROCNASA.Classes.CLS_USUARIO, LogType As CLS_BitacoraInfo.eType, LogMessage As String, StationName As String, ProductName As String, FormName As String, Element As CLS_OptionTypeInfo.eMinetraElement, ProjectId As Integer, Version As String, License As String) As Int32
            Return CInt(SqlHelper.ExecuteScalar("INSERT INTO BitacoraEstadisticas (CreationDate, LogType, Message, StationName, ModuBita, FormBita, ElmtBita, Version, UsrNameBita, ProjectId, License, Sent) " &
                "VALUES (@CreationDate, @LogType, @Message, @StationName, @ModuBita, @FormBita, @ElmtBita, @Version, @UsrNameBita, @ProjectId, @License, 0); SELECT SCOPE_IDENTITY()", ConnectionString,
                New SqlParameter("@CreationDate", Now), New SqlParameter("@LogType", CInt(LogType)), New SqlParameter("@Message", LogMessage), New SqlParameter("@StationName", StationName),
                New SqlParameter("@ModuBita", ProductName), New SqlParameter("@FormBita", FormName), New SqlParameter("@ElmtBita", CInt(Element)), New SqlParameter("@Version", Version),
                New SqlParameter("@UsrNameBita", User.Login), New SqlParameter("@ProjectId", ProjectId), New SqlParameter("@License", License)))
        End Function

        Public Function GetTopBitacora() As DataTable
            ' Reads at most 100 unsent rows, lowest Id first. The sender sets each row's Sent
            ' column in this table, hands it to UpdateSentAttempt, and later calls CleanSent.
            Return SqlHelper.ExecuteDatatable("SELECT TOP 100 * FROM BitacoraEstadisticas WHERE Sent = 0 ORDER BY Id", ConnectionString)
        End Function

        Public Function GetBitacora(Row As DataRow) As CLS_BitacoraEstadisticas_Info
            ' Converts one row of the batch table into an entry object through
            ' SQLFunctions.ToEntity.
            Return SQLFunctions.ToEntity(Of CLS_BitacoraEstadisticas_Info)(Row)
        End Function

        Public Sub UpdateSentAttempt(Table As DataTable)
            For Each row As DataRow In Table.Rows
                ' Runs one UPDATE per row and writes back whatever Sent value the row holds, so
                ' rows left at 0 come back in the next batch. The table needs Sent and Id columns,
                ' as GetTopBitacora's table has.
                SqlHelper.ExecuteNonQuery("UPDATE BitacoraEstadisticas SET Sent = @Sent WHERE Id = @Id", ConnectionString, New SqlParameter("@Sent", row("Sent")), New SqlParameter("@Id", row("Id")))
            Next
        End Sub

        Public Sub CleanSent()
            ' Deletes only the rows marked 1; entries still at 0 are kept.
            SqlHelper.ExecuteNonQuery("DELETE FROM BitacoraEstadisticas WHERE Sent = 1", ConnectionString)
        End Sub

    End Class

End Namespace
