Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>An agenda activity type (a row of the book TiposAct_Sistema).</summary>
    Public Class CLS_ScheduleActivityTypeInfo
        Public Property Id As Integer
        Public Property Name As String
    End Class

End Namespace
