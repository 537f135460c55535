' Stand-in for the vendor framework's compression helper (LORVAVEX.PROCNASA.BusinessLayer.CLS_GZip).
Imports System.IO
Imports System.IO.Compression

Namespace BusinessLayer

    Public Class CLS_GZip

        ''' <summary>The UTF-8 bytes of the text, GZip-compressed.</summary>
        Public Shared Function CompressString(Text As String) As Byte()
            Using output As New MemoryStream
                Using zip As New GZipStream(output, CompressionMode.Compress)
                    Dim bytes = System.Text.Encoding.UTF8.GetBytes(Text)
                    zip.Write(bytes, 0, bytes.Length)
                End Using
                Return output.ToArray
            End Using
        End Function

    End Class

End Namespace
