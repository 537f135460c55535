Namespace eBook.EntityObjects

    ''' <summary>An e-mail template (table EmailTemplate) a sub-set sends its records with.</summary>
    Public Class CLS_EmailTemplateInfo
        Public Property Id As Integer
        Public Property Name As String
    End Class

End Namespace
