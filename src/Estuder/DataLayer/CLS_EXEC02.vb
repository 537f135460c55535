Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace Estuder.DataLayer

    ''' <summary>
    ''' Menu option types (table EXEC02).
    ''' </summary>
    Public Class CLS_EXEC02

        ''' <summary>
        ''' Table name used by the insert, update, FindFirst and FindBy calls; GetOptionTypeTable
        ''' writes EXEC02 out in its own query instead.
        ''' </summary>
        Private Const TableName As String = "EXEC02"

        Private mConnectionString As String

        ''' <summary>
        ''' Only Nothing falls back to the global Estuder connection. The value is read on every
        ''' call, so a change applies from the next query on, and setting Nothing restores the
        ''' default.
        ''' </summary>
        Public Property ConnectionString As String
            Get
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

        Public Function GetEntityObject(Id As Integer) As CLS_OptionTypeInfo
            ' Looks the row up by the Id column; the OptionType overload below does the same by
            ' name, and GetId builds on that overload.
            Return SQLFunctions.FindFirst(Of CLS_OptionTypeInfo)(TableName, "Id", Id, ConnectionString)
        End Function

        Public Function GetEntityObject(OptionType As String) As CLS_OptionTypeInfo
            Return SQLFunctions.FindFirst(Of CLS_OptionTypeInfo)(TableName, "OptionType", OptionType, ConnectionString)
        End Function

        ''' <summary>The id of the option type, 0 when it is not in the catalogue.</summary>
        Public Function GetId(OptionType As String) As Integer
            Dim info = GetEntityObject(OptionType)
            Return If(info Is Nothing, 0, info.Id)
        End Function

        Public Function GetOptionTypeTable() As DataTable
            ' Returns only Id, OptionType and Description, sorted by OptionType.
            Return SqlHelper.ExecuteDatatable("SELECT Id, OptionType, Description FROM EXEC02 ORDER BY OptionType", ConnectionString)
        End Function

        Public Function Insert(Info As CLS_OptionTypeInfo) As Integer
            Return SQLFunctions.Insert(TableName, Info, "Id", ConnectionString)
        End Function

        Public Function Update(Info As CLS_OptionTypeInfo) As Integer
            ' The row count from SQLFunctions.Update is dropped, so the result is the Id that was
            ' passed in whether or not a row matched.
            SQLFunctions.Update(TableName, Info, "Id", ConnectionString)
            Return Info.Id
        End Function

        Public Function FindBy(Filter As CLS_OptionTypeInfo) As List(Of CLS_OptionTypeInfo)
            Return SQLFunctions.FindBy(TableName, Filter, ConnectionString)
        End Function

    End Class

End Namespace
