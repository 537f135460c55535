Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL

Namespace ABCP.BusinessLayer

    ''' <summary>The permissions of the systems (table Permissions), in the Estuder database.</summary>
    Public Class CLS_Permission

        Private Const TableName As String = "Permissions"

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.EstuderConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>The system's permission with this index; Nothing when it has none.</summary>
        Public Function GetEntityObject(ByVal SystemId As Integer, ByVal PermissionIndex As Integer) As CLS_PermissionInfo
            Return SQLFunctions.FindBy(TableName, New CLS_PermissionInfo With {.SystemId = SystemId}, ConnectionString).FirstOrDefault(Function(p) p.PermissionIndex = PermissionIndex)
        End Function

        ''' <summary>
        ''' Adds the system's permission with this index unless it has one already; returns the
        ''' permission's Id.
        ''' </summary>
        Public Function CreateSystemPermission(ByVal SystemId As Integer, ByVal PermissionIndex As Integer, ByVal Description As String, ByVal DefaultValue As Boolean) As Integer
            Dim stored As CLS_PermissionInfo = GetEntityObject(SystemId, PermissionIndex)
            If stored IsNot Nothing Then Return stored.Id
            Return SQLFunctions.Insert(TableName, New CLS_PermissionInfo With {.SystemId = SystemId, .PermissionIndex = PermissionIndex, .Description = Description, .DefaultValue = DefaultValue}, "Id", ConnectionString)
        End Function

    End Class

End Namespace
