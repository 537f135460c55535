' Forwards user lookups to CLS_User_DAL and returns the results unchanged, with no connection
' check. GetUserByLogin and GetUserByInitials are typed Object, so callers must cast to whatever
' the DAL returns, while GetUsersByGroup returns a typed CLS_USUARIO list.
#Region " Imports "

Imports LORVAVEX.MINETRA.CoreFoundation.Corp.DataLayer
Imports LORVAVEX.PROCNASA.Classes

#End Region

Namespace Corp.BusinessLayer
''' <summary>
''' Clase BAL para la tabla T_USER
''' </summary>
Public Class CLS_User_BAL

#Region "Public Methods"

    Public Shared Function GetAllUsers() As DataTable
        Return CLS_User_DAL.GetAllUsers()
    End Function

    Public Shared Function GetUserByLogin(ByVal Login As String) As Object
        Try
            Return CLS_User_DAL.GetUserByLogin(Login)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Shared Function GetUserByInitials(ByVal Initials As String) As Object
        Return CLS_User_DAL.GetUserByInitials(Initials)
    End Function

    Public Shared Function GetUsersByGroup(ByVal GroupCode As String) As List(Of CLS_USUARIO)
        Return CLS_User_DAL.GetUsersByGroup(GroupCode)
    End Function

#End Region

End Class
End Namespace
