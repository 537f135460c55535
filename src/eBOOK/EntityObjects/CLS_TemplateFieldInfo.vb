Namespace eBook.EntityObjects

    ''' <summary>
    ''' An extended field of a template (table DOC_CVE02).
    ''' </summary>
    Public Class CLS_TemplateFieldInfo
        Public Property Id As Integer
        Public Property TemplateId As Integer
        Public Property SectionType As String
        Public Property FieldName As String
        Public Property Description As String
        Public Property TabIndex As Integer
    End Class

End Namespace
