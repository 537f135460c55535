Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>A sender (a row of the book Sender).</summary>
    Public Class CLS_Sender_Info
        Public Property Id As Integer
        Public Property Sender_Code As String
        Public Property Sender_Name As String
        Public Property Address As String
    End Class

End Namespace
