Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer.InternalBooks

    ''' <summary>Agenda activity types: the rows of the header table of the book TiposAct_Sistema.</summary>
    Public Class CLS_ScheduleActivityTypeDAL

        ''' <summary>
        ''' A book name, not a table name; TableName resolves it to the book's header table.
        ''' </summary>
        Private Const BookName As String = "TiposAct_Sistema"

        ''' <summary>
        ''' Stays Nothing until set, which means the system connection is used.
        ''' </summary>
        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                ' Only a Nothing value falls back to the system connection string.
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        Private Function TableName() As String
            ' Asks CLS_MAESTRA on every call, through this object's connection, so each method
            ' below makes this lookup before its own query. A header table named X gives "[X]".
            Return String.Format("[{0}]", New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName))
        End Function

        Public Function GetSimpleHelpTable() As DataTable
            ' The rows come back ordered by Name, with only ID and Name.
            Return SqlHelper.ExecuteDatatable(String.Format("SELECT ID, Name FROM {0} ORDER BY Name", TableName), ConnectionString)
        End Function

        ''' <summary>Nothing when there is no such type.</summary>
        Public Function GetActivityType(ByVal Id As Integer) As CLS_ScheduleActivityTypeInfo
            ' The lookup is on the Id column of the resolved header table; a missing Id gives
            ' Nothing.
            Return SQLFunctions.FindFirst(Of CLS_ScheduleActivityTypeInfo)(TableName, "Id", Id, ConnectionString)
        End Function

        Public Function FindBy(ByVal ActivityTypeInfo As CLS_ScheduleActivityTypeInfo) As List(Of CLS_ScheduleActivityTypeInfo)
            ' The entity goes whole to SQLFunctions.FindBy, together with the bracketed header
            ' table name.
            Return SQLFunctions.FindBy(TableName, ActivityTypeInfo, ConnectionString)
        End Function

        Public Function Insert(ByVal ActivityTypeInfo As CLS_ScheduleActivityTypeInfo) As Integer
            ' Insert and Update both use the resolved table, keyed on Id.
            Return SQLFunctions.Insert(TableName, ActivityTypeInfo, "Id", ConnectionString)
        End Function

        Public Function Update(ByVal ActivityTypeInfo As CLS_ScheduleActivityTypeInfo) As Integer
            Return SQLFunctions.Update(TableName, ActivityTypeInfo, "Id", ConnectionString)
        End Function

    End Class

End Namespace
