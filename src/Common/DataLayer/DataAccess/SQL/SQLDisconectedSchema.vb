Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace Common.DataLayer.DataAccess.SQL

    ''' <summary>
    ''' Statements run on a connection opened and closed for each call.
    ''' </summary>
    Public Class SQLDisconectedSchema

        ''' <summary>
        ''' Static wrappers over SqlHelper that take the SQL and the connection string on each call.
        ''' TableExists counts INFORMATION_SCHEMA.TABLES rows with that name, views included, in
        ''' every schema, so a match in any schema returns True.
        ''' </summary>
        Public Shared Function TableExists(ByVal TableName As String, ByVal ConnectionString As String) As Boolean
            Return CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = @TableName", ConnectionString, New SqlParameter("@TableName", TableName))) > 0
        End Function

        Public Shared Function ExecuteDatatable(ByVal Sql As String, ByVal ConnectionString As String) As DataTable
            Return SqlHelper.ExecuteDatatable(Sql, ConnectionString)
        End Function

        Public Shared Function ExecuteNonQuery(ByVal Sql As String, ByVal ConnectionString As String) As Integer
            Return SqlHelper.ExecuteNonQuery(Sql, ConnectionString)
        End Function

    End Class

End Namespace
