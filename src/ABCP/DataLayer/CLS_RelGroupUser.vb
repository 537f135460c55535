Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL

Namespace ABCP.DataLayer

    ''' <summary>
    ''' Group memberships of the users (table RelGroupUser).
    ''' </summary>
    Public Class CLS_RelGroupUser

        ''' <summary>
        ''' Reads and adds RelGroupUser rows through SQLFunctions. The connection string is fixed in
        ''' the constructor, where a Nothing argument takes the global Estuder string as it is at
        ''' that moment.
        ''' </summary>
        Private ReadOnly mConnectionString As String

        Public Sub New(ConnectionString As String)
            mConnectionString = If(ConnectionString, PROCNASA.GLOBAL.CONFIG.EstuderConnectionString)
        End Sub

        Public Function Insert(Info As CLS_RelGroupUserInfo) As Integer
            Return SQLFunctions.Insert("RelGroupUser", Info, "Id", mConnectionString)
        End Function

        ''' <summary>
        ''' Only the Filter properties that differ from a new CLS_RelGroupUserInfo become
        ''' conditions; for example, Status = Inactive (0) adds none.
        ''' </summary>
        Public Function FindBy(Filter As CLS_RelGroupUserInfo) As List(Of CLS_RelGroupUserInfo)
            Return SQLFunctions.FindBy("RelGroupUser", Filter, mConnectionString)
        End Function

    End Class

End Namespace
