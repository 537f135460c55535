' Stand-in for the vendor framework's AES helper (LORVAVEX.PROCNASA.BusinessLayer.CLS_AES): AES-256 with a
' key of this stand-in, cipher text as Base64 of IV and data. A value that is not its own cipher text
' is handed back unchanged by Decrypt.
Imports System.Security.Cryptography
Imports System.Text

Namespace BusinessLayer

    Public Class CLS_AES

        Private Shared ReadOnly Key As Byte() = New Rfc2898DeriveBytes("LORVAVEX.PROCNASA", Encoding.UTF8.GetBytes("CLS_AES.Key"), 1000).GetBytes(32)

        Public Shared Function Encrypt(Value As String) As String
            Using aes As Aes = Aes.Create()
                aes.Key = Key
                Dim data As Byte() = Encoding.UTF8.GetBytes(Value)
                Using encryptor = aes.CreateEncryptor()
                    Return Convert.ToBase64String(aes.IV.Concat(encryptor.TransformFinalBlock(data, 0, data.Length)).ToArray())
                End Using
            End Using
        End Function

        Friend Shared Function Decrypt(Value As String) As String
            Try
                Dim data As Byte() = Convert.FromBase64String(Value)
                Using aes As Aes = Aes.Create()
                    aes.Key = Key
                    aes.IV = data.Take(16).ToArray()
                    Using decryptor = aes.CreateDecryptor()
                        Return Encoding.UTF8.GetString(decryptor.TransformFinalBlock(data, 16, data.Length - 16))
                    End Using
                End Using
            Catch
                Return Value
            End Try
        End Function

    End Class

End Namespace
