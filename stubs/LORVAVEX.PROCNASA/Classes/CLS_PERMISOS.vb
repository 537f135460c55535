' Stand-in for the vendor framework's permission set (LORVAVEX.PROCNASA.Classes.CLS_PERMISOS): the
' permissions a user holds over a system of the user administration (ABCP), by permission index, read
' from the administration's permission table (Permissions, in the Estuder database): each permission is
' held as its default value unless the host granted or denied it (table PermissionGrants) to the user,
' their position or their group; the user's grant wins over the position's, and that over the group's.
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
            For Each row As DataRow In SqlHelper.ExecuteDatatable("SELECT PermissionIndex, Value FROM PermissionGrants WHERE SystemId = @SystemId AND (UserId = @UserId OR Puesto = @Puesto OR GroupId = @GroupId) " &
                                                                  "ORDER BY CASE WHEN UserId IS NOT NULL THEN 2 WHEN Puesto IS NOT NULL THEN 1 ELSE 0 END", [GLOBAL].CONFIG.EstuderConnectionString,
                                                                  New SqlParameter("@SystemId", SystemId), New SqlParameter("@UserId", UserId), New SqlParameter("@Puesto", Puesto), New SqlParameter("@GroupId", GroupId)).Rows
                perms.mGranted(CInt(row("PermissionIndex"))) = CBool(row("Value"))
            Next
            Return perms
        End Function

    End Class

End Namespace
