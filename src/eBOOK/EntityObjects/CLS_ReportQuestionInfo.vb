Namespace eBook.EntityObjects

    ''' <summary>
    ''' A question a report asks before it runs (table ReportQuestions): the column it filters
    ''' (FilterName), the comparison, the prompt, and the help that offers the answers.
    ''' </summary>
    Public Class CLS_ReportQuestionInfo
        Public Property ReportId As Integer
        Public Property FilterName As String
        Public Property FilterPrompt As String
        Public Property CompareOperator As String
        Public Property FieldType As String
        Public Property HelpId As Integer
    End Class

End Namespace
