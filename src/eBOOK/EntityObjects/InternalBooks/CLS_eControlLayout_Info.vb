Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A saved layout of a form's controls (book Layout): the default one or a user's own.
    ''' </summary>
    Public Class CLS_eControlLayout_Info
        Public Property Id As Integer
        Public Property FormName As String
        Public Property LayoutName As String
        Public Property ExtraKey As String
        Public Property LayoutXml As String
        Public Property IsDefault As Boolean
    End Class

End Namespace
