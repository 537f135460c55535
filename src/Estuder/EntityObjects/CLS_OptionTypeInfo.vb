Namespace Estuder.EntityObjects

    ''' <summary>
    ''' A menu option type (table EXEC02).
    ''' </summary>
    Public Class CLS_OptionTypeInfo

        ''' <summary>Option type of the task lists.</summary>
        Public Const STR_TYPE_LIST As String = "TASK"

        ''' <summary>Library element an activity-log entry refers to.</summary>
        Public Enum eMinetraElement
            None
            eBook_Document
        End Enum

        Public Property Id As Integer
        Public Property OptionType As String
        Public Property Description As String
    End Class

End Namespace
