Namespace eBook.BusinessLayer.InternalBooks

    ''' <summary>
    ''' Internal book "ForumTopic". Forum topics: the title and description of each topic.
    ''' </summary>
    Public Class CLS_ForumTopic
        Inherits CLS_InternalBook
        Implements IInternalBook

        Public Const m_BookName As String = "ForumTopic"
        Public Const m_BookDescription As String = "Temas del Foro"
        Public Const m_Version As String = "1.0"

        Public ReadOnly Property BookName As String Implements IInternalBook.BookName
            Get
                Return m_BookName
            End Get
        End Property

        Public ReadOnly Property BookDescription As String Implements IInternalBook.BookDescription
            Get
                Return m_BookDescription
            End Get
        End Property

        Public ReadOnly Property Version As String Implements IInternalBook.Version
            Get
                Return m_Version
            End Get
        End Property

        Public ReadOnly Property FixedHeaderTable As Boolean Implements IInternalBook.FixedHeaderTable
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Two text fields, Title of up to 100 characters and Description of up to 500. These are
        ''' the two columns InstallDefaultTopics fills.
        ''' </summary>
        Public Function GetTemplateFieldStruct() As CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
            Return CLS_InternalBookRows.Fields({"Title", "Tema", CLS_FIELD_TYPES.TEXTO, "100"},
                {"Description", "Descripción", CLS_FIELD_TYPES.TEXTO, "500"})
        End Function

        ''' <summary>Adds the default topics the book lacks; returns how many were added.</summary>
        Public Function InstallDefaultTopics() As Integer
            ' Three topics are offered, each as Title then Description, matching the order of the
            ' column array. The count of added rows is returned, so on a repeat call where none
            ' are missing the result is 0.
            Return CLS_InternalBookRows.AddMissing(m_BookName, {"Title", "Description"}, 1,
                                                   {New Object() {"General", "Temas generales"},
                                                    New Object() {"Sugerencias", "Sugerencias y mejoras"},
                                                    New Object() {"Soporte", "Dudas y soporte"}})
        End Function

    End Class

End Namespace
