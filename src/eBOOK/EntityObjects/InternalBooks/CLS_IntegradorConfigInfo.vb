Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' An integration screen (table IntegradorConfig): a book shown with its sub-sets and tabs,
    ''' and the agenda (schedule) it uses.
    ''' </summary>
    Public Class CLS_IntegradorConfigInfo
        Public Property Id As Integer
        Public Property Clave As String
        Public Property Nombre As String
        Public Property Descripcion As String
        Public Property BookId As Integer
        Public Property ScheduleId As Integer
        Public Property UsarAgenda As Boolean
    End Class

End Namespace
