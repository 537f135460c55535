' Stand-in for the vendor framework's SQL Server connection data (LORVAVEX.PROCNASA.DataAccess.EntityObjects.CLS_SQLConnectionInfo).
Namespace DataAccess.EntityObjects

    Public Class CLS_SQLConnectionInfo
        Public Property Server As String
        Public Property UserName As String
        Public Property Password As String
        Public Property Database As String
    End Class

End Namespace
