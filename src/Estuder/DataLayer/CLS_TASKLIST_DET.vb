Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace Estuder.DataLayer

    ''' <summary>
    ''' The steps of the task lists (table TASKLIST_DET), addressed by list and ItemOrder.
    ''' </summary>
    Public Class CLS_TASKLIST_DET

        ''' <summary>
        ''' Used by Insert, Update and FindBy; the hand-written queries name TASKLIST_DET directly.
        ''' </summary>
        Private Const TableName As String = "TASKLIST_DET"

        Private mConnectionString As String

        ''' <summary>
        ''' Only Nothing falls back to the global Estuder connection, which is read anew on each
        ''' call.
        ''' </summary>
        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.EstuderConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>The matching steps in ItemOrder.</summary>
        Public Function FindBy(Item As CLS_TaskItemInfo) As List(Of CLS_TaskItemInfo)
            ' Sorting happens in memory after the rows are read; OrderBy is stable, so steps that
            ' share an ItemOrder keep the order they came back in.
            Return SQLFunctions.FindBy(TableName, Item, ConnectionString).OrderBy(Function(i) i.ItemOrder).ToList
        End Function

        ''' <summary>The step, or Nothing when the list has none at that ItemOrder.</summary>
        Public Function GetTaskListItem(TaskListId As Integer, ItemOrder As Integer) As CLS_TaskItemInfo
            Dim table = SqlHelper.ExecuteDatatable("SELECT * FROM TASKLIST_DET WHERE TaskListId = @TaskListId AND ItemOrder = @ItemOrder", ConnectionString,
                New SqlParameter("@TaskListId", TaskListId), New SqlParameter("@ItemOrder", ItemOrder))
            ' The query has no ORDER BY, so if two rows share the list and ItemOrder, the server
            ' decides which one is returned.
            Return SQLFunctions.ToEntities(Of CLS_TaskItemInfo)(table).FirstOrDefault
        End Function

        Public Function Insert(Item As CLS_TaskItemInfo) As Integer
            Return SQLFunctions.Insert(TableName, Item, "Id", ConnectionString)
        End Function

        ''' <summary>Returns the rows changed.</summary>
        Public Function Update(Item As CLS_TaskItemInfo) As Integer
            Return SQLFunctions.Update(TableName, Item, "Id", ConnectionString)
        End Function

        Public Function Delete(TaskListId As Integer, ItemOrder As Integer) As Integer
            ' Removes every row with that pair and returns how many. Later steps keep their
            ' ItemOrder, so deleting order 2 from a list with 1, 2 and 3 returns 1 and leaves 1
            ' and 3.
            Return SqlHelper.ExecuteNonQuery("DELETE FROM TASKLIST_DET WHERE TaskListId = @TaskListId AND ItemOrder = @ItemOrder", ConnectionString,
                New SqlParameter("@TaskListId", TaskListId), New SqlParameter("@ItemOrder", ItemOrder))
        End Function

        Public Function ClearItems(TaskListId As Integer) As Integer
            ' Removes all steps of the list and returns the count, 0 when it had none; the header
            ' in TASKLIST_HDR is left as it is.
            Return SqlHelper.ExecuteNonQuery("DELETE FROM TASKLIST_DET WHERE TaskListId = @TaskListId", ConnectionString, New SqlParameter("@TaskListId", TaskListId))
        End Function

    End Class

End Namespace
