' Stand-in for the vendor framework's file helper (LORVAVEX.PROCNASA.BusinessLayer.CLS_FileAccess).
Imports System.IO

Namespace BusinessLayer

    Public Class CLS_FileAccess

        Public Shared Sub WriteFile(FileName As String, Data As Byte())
            File.WriteAllBytes(FileName, Data)
        End Sub

        Public Shared Function GetFileAsByteArray(FileName As String) As Byte()
            Return File.ReadAllBytes(FileName)
        End Function

    End Class

End Namespace
