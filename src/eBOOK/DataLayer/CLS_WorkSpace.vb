Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer

    ''' <summary>
    ''' The tables of report workspaces: each holds the rows of its report's statement, on the
    ''' system connection.
    ''' </summary>
    Public Class CLS_WorkSpace

        ''' <summary>Creates the table from the statement's columns and rows.</summary>
        Public Shared Sub BuildTable(ByVal SqlStatement As String, ByVal TableName As String)
            SqlHelper.ExecuteNonQuery(String.Format("SELECT * INTO [{0}] FROM ({1}) AS ws", TableName, SqlStatement), PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        End Sub

        ''' <summary>Drops the table when it exists and builds it again from the statement.</summary>
        Public Shared Sub ReBuildTable(ByVal SqlStatement As String, ByVal TableName As String)
            SqlHelper.DropTable(TableName, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            BuildTable(SqlStatement, TableName)
        End Sub

        ''' <summary>The workspace books that are not deleted.</summary>
        Public Shared Function GetSimpleHelpTable() As DataTable
            Return SqlHelper.ExecuteDatatable("SELECT Id, Name, Description, HeaderTableName FROM CONF_BLOQ WHERE IsWorkSpace = 1 AND Status <> @Deleted ORDER BY Name",
                                              PROCNASA.GLOBAL.CONFIG.SystemConnectionString, New SqlParameter("@Deleted", CInt(CLS_BookInfo.eStatus.Deleted)))
        End Function

        ''' <summary>The workspace reports, with their book and table, whose report and book are not deleted.</summary>
        Public Shared Function GetWorkSpacesAvailable() As DataTable
            Return SqlHelper.ExecuteDatatable("SELECT r.Id, r.Nombre, r.Descripcion, b.Id AS BookId, b.HeaderTableName FROM CONF_REPORTES r INNER JOIN CONF_BLOQ b ON b.Id = r.Tablero " &
                                              "WHERE r.Tipo = @WorkSpace AND r.Estatus <> @ReportDeleted AND b.Status <> @Deleted ORDER BY r.Nombre", PROCNASA.GLOBAL.CONFIG.SystemConnectionString,
                                              New SqlParameter("@WorkSpace", CInt(CLS_ReportInfo.eReportType.WorkSpace)), New SqlParameter("@ReportDeleted", CLS_CONF_REPORTES.Deleted),
                                              New SqlParameter("@Deleted", CInt(CLS_BookInfo.eStatus.Deleted)))
        End Function

    End Class

End Namespace
