Namespace Estuder.EntityObjects

    ''' <summary>
    ''' One step of a task list (table TASKLIST_DET): a menu option (ItemId) or a command of a given
    ''' object type (ItemTypeId, ItemParam), with the variables it takes from the session.
    ''' </summary>
    Public Class CLS_TaskItemInfo
        Public Property Id As Integer
        Public Property TaskListId As Integer
        Public Property ItemOrder As Integer
        Public Property ItemId As Integer
        Public Property ItemTypeId As Integer
        Public Property ItemDescription As String
        Public Property ItemParam As String
        Public Property InputVariables As String
        Public Property OutputVariables As String
        Public Property NextItemSucc As Integer
        Public Property NextItemFail As Integer
        Public Property ExecutionStatus As Integer
        Public Property LastExecution As Date
    End Class

End Namespace
