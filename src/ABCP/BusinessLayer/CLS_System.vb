Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL

Namespace ABCP.BusinessLayer

    ''' <summary>The systems of the user administration (table Systems), in the Estuder database.</summary>
    Public Class CLS_System

        Private Const TableName As String = "Systems"

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.EstuderConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>Nothing when there is no system with that code.</summary>
        Public Function GetEntityObject(ByVal Code As String) As CLS_SystemInfo
            Return SQLFunctions.FindFirst(Of CLS_SystemInfo)(TableName, "Code", Code, ConnectionString)
        End Function

        ''' <summary>Adds the system (Id 0) or rewrites it; returns its Id.</summary>
        Public Function Save(ByVal SystemInfo As CLS_SystemInfo) As Integer
            If SystemInfo.Id > 0 Then SQLFunctions.Update(TableName, SystemInfo, "Id", ConnectionString) Else SQLFunctions.Insert(TableName, SystemInfo, "Id", ConnectionString)
            Return SystemInfo.Id
        End Function

    End Class

End Namespace
