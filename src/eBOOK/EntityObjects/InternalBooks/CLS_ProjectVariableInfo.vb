Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A project variable: one row of the ProjectVariables book, found by program, section and
    ''' variable name. NumeroValue is kept in the book's CurrencyValue column.
    ''' </summary>
    Public Class CLS_ProjectVariableInfo
        Public Property Id As Integer
        Public Property ProgramName As String
        Public Property SectionName As String
        ''' <summary>Read-only on the book's form: set by code, empty until then.</summary>
        Public Property VariableType As String = String.Empty
        Public Property VariableName As String
        Public Property NumeroValue As Decimal
    End Class

End Namespace
