Namespace eBook.DataLayer.InternalBooks

    ''' <summary>The task list book's data object; the business class keeps one and uses no member of it.</summary>
    Public Class CLS_TaskList
    End Class

End Namespace
