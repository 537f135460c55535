' Makes sure the "eBookSinf" system exists in the ABCP system catalogue, creating it along with
' its permissions 0 "Generales" and 1 "Respaldos" when missing. After that it reads the current
' user's permissions on it. GetUserPermissionsOverSinf returns Nothing until the system exists, so
' VerifySinfPermissions should run first. Errors in either method are printed and rethrown as a
' plain Exception.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.Classes

Namespace eBook.BusinessLayer.Sinf

    Public Class CLS_PermissionBAL

        Public Function VerifySinfPermissions() As Boolean
            Try
                Dim systemBal As New ABCP.BusinessLayer.CLS_System
                Dim systemInfo As ABCP.EntityObjects.CLS_SystemInfo = systemBal.GetEntityObject("eBookSinf")
                Dim systemId As Integer = 0

                ' A missing record and a record with Id zero or below are both treated as absent,
                ' and a new record is saved.
                If (systemInfo Is Nothing) OrElse (systemInfo.Id <= 0) Then
                    systemInfo = New ABCP.EntityObjects.CLS_SystemInfo
                    systemInfo.Code = "eBookSinf"
                    systemInfo.Description = "eBookSinf"
                    systemId = systemBal.Save(systemInfo)
                Else
                    systemId = systemInfo.Id
                End If

                If systemId > 0 Then
                    Dim per As New ABCP.BusinessLayer.CLS_Permission
                    ' Each permission is created only when its lookup returns Nothing, so repeated
                    ' calls add no duplicates.
                    If (per.GetEntityObject(systemInfo.Id, 0) Is Nothing) Then
                        per.CreateSystemPermission(systemId, 0, "Generales", True)
                    End If
                    If (per.GetEntityObject(systemInfo.Id, 1) Is Nothing) Then
                        per.CreateSystemPermission(systemId, 1, "Respaldos", True)
                    End If
                End If
                ' Reports False when saving the system returned an id of zero or less; in that
                ' case no permission was created.
                Return systemId > 0

            Catch ex As Exception
                Dim msg As String = String.Format("Error trying to VerifySinfPermissions. {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        Public Function GetUserPermissionsOverSinf() As CLS_PERMISOS
            Try
                Dim systemBal As New ABCP.BusinessLayer.CLS_System
                Dim systemInfo As ABCP.EntityObjects.CLS_SystemInfo = systemBal.GetEntityObject("eBookSinf")
                ' Permissions are resolved for the logged-in user held in [GLOBAL].gUsuario, by
                ' ID, Puesto and GroupId.
                If Not systemInfo Is Nothing AndAlso systemInfo.Id > 0 Then
                    Return CLS_PERMISOS.GetAllPerms_(systemInfo.Id, [GLOBAL].gUsuario.ID, [GLOBAL].gUsuario.Puesto, [GLOBAL].gUsuario.GroupId)
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("Error trying to GetUserPermissionsOverSinf. {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

    End Class

End Namespace
