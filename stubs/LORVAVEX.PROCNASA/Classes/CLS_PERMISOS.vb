' Stand-in for the vendor framework's permission set (LORVAVEX.PROCNASA.Classes.CLS_PERMISOS): the
' permissions a user holds over a system of the user administration (ABCP), by permission index, read
' from the administration's permission table (Permissions, in the Estuder database). No grant to a
' user, position or group is stored anywhere here, so each permission is held as its default value.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace Classes

    Public Class CLS_PERMISOS

        Private ReadOnly mGranted As New Dictionary(Of Integer, Boolean)

        Public Property SystemId As Integer

        ''' <summary>Whether the user holds the system's permission with this index (False when there is none).</summary>
        Public ReadOnly Property Permiso(Index As Integer) As Boolean
            Get
                Return mGranted.ContainsKey(Index) AndAlso mGranted(Index)
            End Get
        End Property

        ''' <summary>Every permission of the system as the user (by id, position and group) holds it.</summary>
        Public Shared Function GetAllPerms_(SystemId As Integer, UserId As Integer, Puesto As Integer, GroupId As Integer) As CLS_PERMISOS
            Dim perms As New CLS_PERMISOS With {.SystemId = SystemId}
            For Each row As DataRow In SqlHelper.ExecuteDatatable("SELECT PermissionIndex, DefaultValue FROM Permissions WHERE SystemId = @SystemId",
                                                                  [GLOBAL].CONFIG.EstuderConnectionString, New SqlParameter("@SystemId", SystemId)).Rows
                perms.mGranted(CInt(row("PermissionIndex"))) = CBool(row("DefaultValue"))
            Next
            Return perms
        End Function

    End Class

End Namespace
