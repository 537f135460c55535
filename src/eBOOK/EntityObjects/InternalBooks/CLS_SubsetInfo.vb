Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A sub-set (table SUBSET): the records of a source (a book, a report or a view) shown
    ''' under a title (with, optionally, a detail source, a filter and an e-mail template), with the
    ''' buttons its screen offers and its list of processes.
    ''' </summary>
    Public Class CLS_SubsetInfo

        ''' <summary>Normal and Libro are the book source under the names the default books use.</summary>
        Public Enum eSubSetSourceType
            None
            Book
            Report
            View
            Normal = Book
            Libro = Book
        End Enum

        Public Property Id As Integer
        Public Property Code As String
        Public Property Title As String
        Public Property SourceType As eSubSetSourceType
        Public Property SourceId As Integer
        Public Property SourceDetail As Boolean
        Public Property SourceTypeDetail As eSubSetSourceType
        Public Property SourceIdDetail As Integer
        Public Property FilterId As Integer
        Public Property EmailTemplate As Integer
        Public Property AllowEdit As Boolean
        Public Property AllowNew As Boolean
        Public Property DisplayEmailButton As Boolean
        Public Property DisplayExcelButton As Boolean
        Public Property DisplayPreviewButton As Boolean
        Public Property Processes As List(Of CLS_SubsetProcessInfo)
    End Class

End Namespace
