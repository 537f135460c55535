Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A parameter of a program's procedure: one row of the ProgramParameters book, its columns
    ''' named as these properties (the table's ID is Id).
    ''' </summary>
    Public Class CLS_ProgramParametersInfo
        Public Property Id As Integer
        Public Property Name As String
        Public Property Description As String
        Public Property ProgramCode As String
        Public Property ProcedureId As Integer
        Public Property Category As String
        Public Property Enabled As Boolean
        Public Property Modificable As String
        Public Property Grouped As Boolean
        Public Property Sortable As Boolean
        Public Property Moveable As Boolean
        Public Property Creatable As Boolean
        Public Property AditionalParams As String
        ''' <summary>The help window the parameter offers; the book has no column for it.</summary>
        Public Property IdHelp As Integer
    End Class

End Namespace
