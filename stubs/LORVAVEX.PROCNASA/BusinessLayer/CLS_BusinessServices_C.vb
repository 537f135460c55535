' Stand-in for the vendor framework's service credentials (LORVAVEX.PROCNASA.BusinessLayer.CLS_BusinessServices_C),
' from the host's settings SupportUserName and SupportPassword.
Imports System.Configuration

Namespace BusinessLayer

    Public Class CLS_BusinessServices_C
        Public ReadOnly Property Pm1 As String = ConfigurationManager.AppSettings("SupportUserName")
        Public ReadOnly Property Pm2 As String = ConfigurationManager.AppSettings("SupportPassword")
    End Class

End Namespace
