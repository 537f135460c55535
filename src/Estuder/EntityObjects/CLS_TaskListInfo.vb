Namespace Estuder.EntityObjects

    ''' <summary>
    ''' The header of a task list (table TASKLIST_HDR).
    ''' </summary>
    Public Class CLS_TaskListInfo
        Public Property Id As Integer
        Public Property Code As String
        Public Property Name As String
        Public Property Description As String
        Public Property CurrentStep As Integer
        Public Property IsSilenceMode As Boolean
        Public Property CreationUser As String
    End Class

End Namespace
