' Stand-in for the vendor framework's encryption calls (LORVAVEX.PROCNASA.BusinessLayer.CLS_Encryption),
' all on the AES of CLS_AES.
Namespace BusinessLayer

    Public Class CLS_Encryption

        Public Shared Function Encrypt(Value As String) As String
            Return CLS_AES.Encrypt(Value)
        End Function

        Public Shared Function Decrypt(Value As String) As String
            Return CLS_AES.Decrypt(Value)
        End Function

        Public Shared Function AES256_Decrypt(Value As String) As String
            Return CLS_AES.Decrypt(Value)
        End Function

    End Class

End Namespace
