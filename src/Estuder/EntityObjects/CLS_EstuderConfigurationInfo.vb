Namespace Estuder.EntityObjects

    ''' <summary>
    ''' The client configuration record (table CONFIG99): branding images (the built-in
    ''' defaults' names until others are installed) and statistics upload.
    ''' </summary>
    Public Class CLS_EstuderConfigurationInfo
        Public Property Id As Integer
        Public Property UserName As String = String.Empty
        Public Property Image As Byte()
        Public Property ImageName As String = "Lorvavex.jpg"
        Public Property LogoFileData As Byte()
        Public Property LogoFileName As String = "LorvavexLogo.gif"
        Public Property SendStatistics As Boolean
    End Class

End Namespace
