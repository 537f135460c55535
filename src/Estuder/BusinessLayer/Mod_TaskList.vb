Namespace Estuder.BusinessLayer

    ''' <summary>
    ''' Marks in a task list step's variable assignments ("name=value;"): a value that starts with
    ''' LiteralInstruction is a literal between two such marks; an '=' inside a value is kept as
    ''' LiteralEndOfLine.
    ''' </summary>
    Public Module Mod_TaskList
        Public Const LiteralInstruction As String = "'"
        Public Const LiteralEndOfLine As String = "&&"
    End Module

End Namespace
