Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA.DataAccess

Namespace Corp.DataLayer

    ''' <summary>
    ''' Users of the corporate database (table T_USER, columns named after CLS_USUARIO's fields).
    ''' </summary>
    Public Class CLS_User_DAL

        Public Shared Function GetAllUsers() As DataTable
            Return SqlHelper.ExecuteDatatable("SELECT * FROM T_USER", CLS_Projects_DAL.ConnectionString)
        End Function

        ''' <summary>The user (CLS_USUARIO) with this login, or Nothing.</summary>
        Public Shared Function GetUserByLogin(Login As String) As Object
            Return GetUsers("SELECT * FROM T_USER WHERE Login = @Value", Login).FirstOrDefault()
        End Function

        ''' <summary>The user (CLS_USUARIO) with these initials, or Nothing.</summary>
        Public Shared Function GetUserByInitials(Initials As String) As Object
            Return GetUsers("SELECT * FROM T_USER WHERE Iniciales = @Value", Initials).FirstOrDefault()
        End Function

        Public Shared Function GetUsersByGroup(GroupCode As String) As List(Of CLS_USUARIO)
            Return GetUsers("SELECT * FROM T_USER WHERE GroupCode = @Value", GroupCode)
        End Function

        Private Shared Function GetUsers(Sql As String, Value As String) As List(Of CLS_USUARIO)
            Return SQLFunctions.ToEntities(Of CLS_USUARIO)(SqlHelper.ExecuteDatatable(Sql, CLS_Projects_DAL.ConnectionString, New SqlParameter("@Value", Value)))
        End Function

    End Class

End Namespace
