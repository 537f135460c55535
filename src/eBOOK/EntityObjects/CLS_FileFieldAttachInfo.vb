Namespace eBook.EntityObjects

    ''' <summary>
    ''' A file attached to one field of a book record (table FileFieldAttachment), identified by
    ''' BookId, SectionType, RowId and FieldName.
    ''' </summary>
    Public Class CLS_FileFieldAttachInfo
        Public Property Id As Integer
        Public Property BookId As Integer
        Public Property SectionType As String
        Public Property RowId As Integer
        Public Property FieldName As String
        Public Property FileName As String
        Public Property ContentType As String
        Public Property FileSize As Integer
        Public Property FileData As Byte()
        Public Property UserInitials As String
        Public Property UploadDate As Date
    End Class

End Namespace
