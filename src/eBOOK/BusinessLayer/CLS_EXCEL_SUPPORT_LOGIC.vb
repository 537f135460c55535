Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Namespace eBook.BusinessLayer
  Public Class CLS_EXCEL_SUPPORT_LOGIC
    ''' <summary>
    ''' Delegates unchanged to the data layer. length is passed by reference, so whatever that call
    ''' sets reaches the caller.
    ''' </summary>
    Public Shared Function ValidaArchivoExista(fileName As String, ByRef length As Long) As Boolean
      Return CLS_EXCEL_SUPPORT_DATA.ValidaArchivoExista(fileName, length)
    End Function
    ''' <summary>
    ''' Maps a 1-based index to one or two characters of letters, and 0 gives an empty string. Past
    ''' letters.Length, i = (index-1)\L picks the first character (1-based) and j = (index-1) Mod L
    ''' picks the second (0-based). For example, index 2L+3 gives i=2 and j=2, which is
    ''' letters(1)&amp;letters(2). Two characters cover indexes up to L*(L+1).
    ''' </summary>
    Public Shared Function getExcelColumnName(index As Integer) As String
      Dim columnName As String
      Dim letters As String = ea.aox(1960376214)
      If index = 0 Then
        columnName = String.Empty
      ElseIf index <= letters.Length Then
        columnName = letters.Substring(index - 1, 1)
      Else
        Dim i As Integer = CInt(Int(CDbl(index - 1) / CDbl(letters.Length)))
        Dim j As Integer = ((index - 1) Mod letters.Length)
        columnName = letters.Substring(i - 1, 1) & letters.Substring(j, 1)
      End If
      Return columnName
    End Function

  End Class
End Namespace
