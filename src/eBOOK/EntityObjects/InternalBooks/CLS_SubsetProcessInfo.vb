Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>One process of a sub-set's list (table SUBSET_PROCESS).</summary>
    Public Class CLS_SubsetProcessInfo
        Public Property Id As Integer
        Public Property SubsetId As Integer
        Public Property ProcessId As Integer
    End Class

End Namespace
