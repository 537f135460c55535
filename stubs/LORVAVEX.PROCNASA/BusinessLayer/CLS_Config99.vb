' Stand-in for the vendor framework's configuration object (LORVAVEX.PROCNASA.BusinessLayer.CLS_Config99).
Namespace BusinessLayer

    Public Class CLS_Config99
        Public Property SystemConnectionString As String
        Public Property EstuderConnectionString As String
        Public Property CONN_STRING_BOOK As String
        Public Property CLAVE_SISTEMA As String
        Public Property ProjectCode As String
        Public Property LicenseSerial As String
    End Class

End Namespace
