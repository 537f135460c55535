Namespace eBook.EntityObjects

    ''' <summary>
    ''' A file attached to a record (table FileAttach): ProgramSec names the kind of record (e.g.
    ''' "cod_libro" for a book) and IdSec its key. FileSize is the size of FileData in bytes.
    ''' </summary>
    Public Class CLS_FileAttachInfo
        Public Property Id As Integer
        Public Property ProgramSec As String
        Public Property IdSec As Integer
        Public Property FileName As String
        Public Property ContentType As String
        Public Property FileSize As Long
        Public Property FileData As Byte()
    End Class

End Namespace
