Namespace eBook.DataLayer

    ''' <summary>
    ''' File checks for the Excel import.
    ''' </summary>
    Public Class CLS_EXCEL_SUPPORT_DATA

        ''' <summary>True when the file exists; length receives its size in bytes (0 when missing).</summary>
        Public Shared Function ValidaArchivoExista(fileName As String, ByRef length As Long) As Boolean
            Dim fi As New IO.FileInfo(fileName)
            length = If(fi.Exists, fi.Length, 0)
            Return fi.Exists
        End Function

    End Class

End Namespace
