Namespace eBook.BusinessLayer.DefaultBooks

    ''' <summary>The schedule programmings book, a tab of the clients screen.</summary>
    Public Class Cat_Sch_Progs
        Public Const BookName As String = "Cat_Sch_Progs"
    End Class

End Namespace
