Namespace eBook.EntityObjects.Sinf

    ''' <summary>
    ''' The general configuration of the accounting module (book eConfigGral, one record).
    ''' </summary>
    Public Class CLS_GeneralConfigInfo
        Public Property Id As Integer
        Public Property CtaBajaAldevia As String
    End Class

End Namespace
