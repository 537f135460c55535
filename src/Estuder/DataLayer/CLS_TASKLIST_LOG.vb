Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL

Namespace Estuder.DataLayer

    ''' <summary>
    ''' An entry of a task list's execution log (table TASKLIST_LOG).
    ''' </summary>
    Public Class CLS_TASKLIST_LOG

        Private Const TableName As String = "TASKLIST_LOG"

        ''' <summary>
        ''' These properties make up the entry that Insert writes and the values that findBy filters
        ''' on.
        ''' </summary>
        Public Property TaskList_id As Integer
        Public Property TaskList_Name As String
        Public Property Item_Id As Integer
        Public Property Item_Desc As String
        Public Property Item_Order As Integer
        Public Property Event_Type As Integer
        Public Property Event_Date As Date
        Public Property Event_User As String
        Public Property Event_Desc As String
        Public Property Event_Result As Integer

        Private mConnectionString As String

        ''' <summary>
        ''' Only Nothing falls back to the global Estuder connection.
        ''' </summary>
        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.EstuderConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>Returns the new entry's Id.</summary>
        Public Function Insert() As Integer
            ' Passes Me as the entity, so the entry written is this object's current property
            ' values, in the database that ConnectionString names.
            Return SQLFunctions.Insert(TableName, Me, "Id", ConnectionString)
        End Function

        ''' <summary>The entries matching the filter's set properties, in the order written.</summary>
        Public Shared Function findBy(Filter As CLS_TASKLIST_LOG) As CLS_TASKLIST_LOG()
            ' Shared, so the filter's own ConnectionString picks the database, or the global
            ' setting when that is Nothing; Filter must not be Nothing.
            Return SQLFunctions.FindBy(TableName, Filter, Filter.ConnectionString).ToArray
        End Function

    End Class

End Namespace
