' Holds two single-letter string constants, "E" for HEADER and "D" for DETAIL.
Namespace eBook.BusinessLayer
Public Class CLS_SECTION_TYPES
    Public Const HEADER As String = "E"
    Public Const DETAIL As String = "D"
End Class
End Namespace
