Namespace eBook.EntityObjects

    ''' <summary>A database procedure a menu option runs (table ProceduresDb); its parameters are program parameters.</summary>
    Public Class CLS_ProceduresDbInfo
        Public Property Id As Integer
        Public Property Code As String
        Public Property Name As String
    End Class

End Namespace
