' Stand-in for the vendor framework's user group (LORVAVEX.PROCNASA.Classes.CLS_GROUP), a row of T_GROUP.
Namespace Classes

    Public Class CLS_GROUP
        Public Property Id As Integer
        Public Property Code As String
        Public Property Name As String
    End Class

End Namespace
