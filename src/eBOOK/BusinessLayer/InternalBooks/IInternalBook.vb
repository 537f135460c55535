Namespace eBook.BusinessLayer.InternalBooks

    ''' <summary>
    ''' A book the library installs itself: the internal-book verification finds every class that
    ''' implements this and creates or updates its book.
    ''' </summary>
    Public Interface IInternalBook
        ReadOnly Property BookName As String
        ReadOnly Property BookDescription As String
        ReadOnly Property Version As String
        ReadOnly Property FixedHeaderTable As Boolean
        Function GetTemplateFieldStruct() As CLS_Template_Field_Collection
    End Interface

End Namespace
