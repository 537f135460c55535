Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Namespace eBook.BusinessLayer
  Public Class CLS_EXCEL_SUPPORT_LOGIC
    Public Shared Function ValidaArchivoExista(fileName As String, ByRef length As Long) As Boolean
      Return CLS_EXCEL_SUPPORT_DATA.ValidaArchivoExista(fileName, length)
    End Function
    Public Shared Function getExcelColumnName(index As Integer) As String
      Dim p As String
      Dim a As String = ea.aox(1960376214)
      If index = 0 Then
        p = String.Empty
      ElseIf index <= a.Length Then
        p = a.Substring(index - 1, 1)
      Else
        Dim i As Integer = CInt(Int(CDbl(index - 1) / CDbl(a.Length)))
        Dim j As Integer = ((index - 1) Mod a.Length)
        p = a.Substring(i - 1, 1) & a.Substring(j, 1)
      End If
      Return p
    End Function

  End Class
End Namespace
