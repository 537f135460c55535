Namespace Estuder.EntityObjects

    ''' <summary>
    ''' The version record of the installed product (table ProductInfo).
    ''' </summary>
    Public Class CLS_ProductInfo
        Public Property Id As Integer
        Public Property EstuderVersion As String
    End Class

End Namespace
