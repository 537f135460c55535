' Stand-in for the vendor framework's user (LORVAVEX.PROCNASA.Classes.CLS_USUARIO).
Namespace Classes

    Public Class CLS_USUARIO : Inherits CLS_ELEMENTO
        Public Property Login As String
    End Class

End Namespace
