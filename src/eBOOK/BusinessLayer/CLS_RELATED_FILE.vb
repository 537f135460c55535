' Carries the file attached to a book, namely its name, full path, content type and bytes, loaded
' by the bookCode constructor through the CLS_FileAttach data object. The parameterless
' constructor and the property setters let callers fill it by hand instead.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer

Namespace eBook.BusinessLayer
Public Class CLS_RELATED_FILE
Public Sub New()

    End Sub

    Public Sub New(ByVal bookCode As Integer)
        Dim oFileAttachInfo As CLS_FileAttachInfo
        Dim oFileAttachDataDao = New CLS_FileAttach
        oFileAttachInfo = oFileAttachDataDao.GetFileAttach("cod_libro", bookCode, True)
        ' Only a found record with a positive Id fills the fields; otherwise they keep their empty
        ' defaults, with fileData a zero-length array rather than Nothing.
        If oFileAttachInfo IsNot Nothing AndAlso oFileAttachInfo.Id > 0 Then
            _fullPath = oFileAttachInfo.FileName
            ' fileName is the last segment of the stored path, and extension takes ContentType
            ' rather than a suffix of that name.
            _fileName = IO.Path.GetFileName(_fullPath)
            _extension = oFileAttachInfo.ContentType
            _fileData = oFileAttachInfo.FileData
        End If

    End Sub
#Region " Exposed Properties "
    Private _fileName As String = String.Empty
    Public Property fileName() As String
        Get
            Return _fileName
        End Get
        Set(ByVal value As String)
            _fileName = value
        End Set
    End Property

    Private _extension As String = String.Empty
    Public Property extension() As String
        Get
            Return _extension
        End Get
        Set(ByVal value As String)
            _extension = value
        End Set
    End Property

    Private _fullPath As String = String.Empty
    Public Property fullPath() As String
        Get
            Return _fullPath
        End Get
        Set(ByVal value As String)
            _fullPath = value
        End Set
    End Property

    Private _fileData() As Byte = New Byte() {}
    Public Property fileData() As Byte()
        Get
            Return _fileData
        End Get
        Set(ByVal value() As Byte)
            _fileData = value
        End Set
    End Property

#End Region

End Class
End Namespace
