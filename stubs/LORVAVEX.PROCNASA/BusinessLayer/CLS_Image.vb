' Stand-in for the vendor framework's image helper (LORVAVEX.PROCNASA.BusinessLayer.CLS_Image).
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Namespace BusinessLayer

    Public Class CLS_Image

        Public Shared Function ConvertImageToByteArray(Image As Image, Format As ImageFormat) As Byte()
            Using output As New MemoryStream
                Image.Save(output, Format)
                Return output.ToArray
            End Using
        End Function

    End Class

End Namespace
