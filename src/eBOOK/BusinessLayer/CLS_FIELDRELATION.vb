' Holds a pair of field names, a source and a target, with no behavior.
Namespace eBook.BusinessLayer

    Public Class CLS_FIELDRELATION

        Public Property SourceField As String

        Public Property TargetField As String

    End Class

End Namespace
