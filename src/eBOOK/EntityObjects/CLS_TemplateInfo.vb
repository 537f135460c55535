Namespace eBook.EntityObjects

    ''' <summary>
    ''' A book template (table TEMPLATES); its fields are kept in DOC_GRL01, DOC_CVE02 and DOC_NUM03.
    ''' </summary>
    Public Class CLS_TemplateInfo

        Public Enum eType
            Base
            ModuleTemplate
            Workspace
        End Enum

        Public Property Id As Integer
        Public Property Description As String
        Public Property Version As String
        Public Property TemplateType As eType
        Public Property LastPassword As String
    End Class

End Namespace
