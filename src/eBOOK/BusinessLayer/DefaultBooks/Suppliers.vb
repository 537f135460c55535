Namespace eBook.BusinessLayer.DefaultBooks

    ''' <summary>The supplier users book, the users tab of the suppliers screen.</summary>
    Public Class Suppliers
        Public Const BookName As String = "eSupplierUsers"
    End Class

End Namespace
