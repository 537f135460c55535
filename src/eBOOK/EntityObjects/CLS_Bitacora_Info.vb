Namespace eBook.EntityObjects

    ''' <summary>
    ''' An entry of the eBook transaction log (table eBookBitacora).
    ''' </summary>
    Public Class CLS_Bitacora_Info
        Public Property Id As Integer
        Public Property CreationDate As Date
        Public Property UserName As String
        Public Property BookId As Integer
        Public Property Message As String
    End Class

End Namespace
