Imports LORVAVEX.MINETRA.CoreFoundation.Common.EntityObjects

Namespace eBook.DataLayer

    ''' <summary>
    ''' One condition of a template filter: the field it compares, the operator, the value (fixed,
    ''' asked of the user or taken from an environment variable) and how it joins the others.
    ''' </summary>
    Public Class CLS_TemplateFilters_Detail
        Public Property Id As Integer
        Public Property VariableName As String
        Public Property Concatena As String
        Public Property FieldName As String
        Public Property FieldDescription As String
        Public Property FieldBookType As String
        Public Property SectionType As String
        Public Property [Operator] As String
        Public Property DefValue As String
        Public Property Ask As Boolean
        Public Property Obligatorio As Boolean
        Public Property SoloLectura As Boolean
        Public Property EnvironmentVariable As CLS_EnvironmentVariables.eVariable
        Public Property FieldHelpId As Integer
    End Class

End Namespace
