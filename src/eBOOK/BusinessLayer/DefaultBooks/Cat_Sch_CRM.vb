Namespace eBook.BusinessLayer.DefaultBooks

    ''' <summary>The CRM agenda book, the book of the clients' default schedule.</summary>
    Public Class Cat_Sch_CRM
        Public Const BookName As String = "Cat_Sch_CRM"
    End Class

End Namespace
