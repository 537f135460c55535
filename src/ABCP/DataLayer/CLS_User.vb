Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.PROCNASA.DataAccess

Namespace ABCP.DataLayer

    ''' <summary>
    ''' The users of the library (table Users), in the Estuder database.
    ''' </summary>
    Public Class CLS_User

        ''' <summary>
        ''' Reads and writes the Users table through SQLFunctions, and through SqlHelper for the
        ''' help table. It uses the connection string given to the constructor or the property, else
        ''' the global Estuder string. Lookups return the lowest-Id match or Nothing, and Insert and
        ''' Update map CLS_UserInfo properties to columns of the same name.
        ''' </summary>
        Private Const TableName As String = "Users"

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                ' The fallback is read on every access, so an instance built before the global is
                ' set still uses the later value.
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.EstuderConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ConnectionString As String)
            mConnectionString = ConnectionString
        End Sub

        ''' <summary>
        ''' When several users share a login, the one with the lowest Id is returned.
        ''' </summary>
        Public Function GetEntityObject(UserName As String) As CLS_UserInfo
            Return SQLFunctions.FindFirst(Of CLS_UserInfo)(TableName, "Login", UserName, ConnectionString)
        End Function

        Public Function GetEntityObject(Id As Integer) As CLS_UserInfo
            Return SQLFunctions.FindFirst(Of CLS_UserInfo)(TableName, "Id", Id, ConnectionString)
        End Function

        ''' <summary>
        ''' Returns the new Id and also writes it into Info.Id. MemberOf is a list, not a column
        ''' type, so it is never stored.
        ''' </summary>
        Public Function Insert(Info As CLS_UserInfo) As Integer
            Return SQLFunctions.Insert(TableName, Info, "Id", ConnectionString)
        End Function

        Public Function Update(Info As CLS_UserInfo) As Integer
            Return SQLFunctions.Update(TableName, Info, "Id", ConnectionString)
        End Function

        Public Function GetSimpleHelpTable() As DataTable
            Return SqlHelper.ExecuteDatatable("SELECT Id, Initials, Login, Name, Email FROM Users ORDER BY Initials", ConnectionString)
        End Function

        Public Function FindBy(Filter As CLS_UserInfo) As List(Of CLS_UserInfo)
            Return SQLFunctions.FindBy(TableName, Filter, ConnectionString)
        End Function

    End Class

End Namespace
