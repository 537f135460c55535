Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' An agenda configuration (a row of the book iScheduleConfig). BookId is the agenda's book,
    ''' kept in the column Book.
    ''' </summary>
    Public Class CLS_ScheduleConfigInfo
        Public Property Id As Integer
        Public Property BookId As Integer
        Public Property Code As String
        Public Property Name As String
        Public Property Description As String
        Public Property Notificar As Boolean
        Public Property EsAvanzada As String
        ''' <summary>The agenda's first search help; the book has no column for it, so it is not stored.</summary>
        Public Property Help1Id As Integer
    End Class

End Namespace
