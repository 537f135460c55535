Namespace eBook.BusinessLayer.InternalBooks

    ''' <summary>
    ''' An internal book of the library: what CLS_InternalBook_StructVerification reads to create or
    ''' update the book's template, record and tables.
    ''' </summary>
    Public Interface IInternalBook
        ReadOnly Property BookName As String
        ReadOnly Property BookDescription As String
        ReadOnly Property Version As String
        ReadOnly Property FixedHeaderTable As Boolean
        Function GetTemplateFieldStruct() As CLS_Template_Field_Collection
    End Interface

End Namespace
