Namespace CHK_NET.EntityObjects

    ''' <summary>
    ''' A project of a licence: its three databases (Password, Estuder, Ebook) and the library it runs.
    ''' </summary>
    Public Class CLS_ProjectInfo
        ''' <summary>
        ''' Plain data holder for a project. The keys and serial tie it to a licence and client, and
        ''' three parallel groups of server, user, password and database name describe its Password,
        ''' Estuder and Ebook databases. The library it runs is given by category, name and price.
        ''' </summary>
        Public Property Id As Integer
        Public Property ClientId As Integer
        Public Property IdSerial As Integer
        Public Property LicenseObjectId As Integer
        Public Property LicenseSerial As String
        Public Property ProjectKey As String
        Public Property ConfigurationName As String
        Public Property Comment As String
        Public Property CreationDate As Date
        Public Property Exe_Version As String
        Public Property PasswordServer As String
        Public Property PasswordUser As String
        Public Property PasswordPassword As String
        Public Property PasswordDatabase As String
        Public Property EstuderServer As String
        Public Property EstuderUser As String
        Public Property EstuderPassword As String
        Public Property EstuderDatabase As String
        Public Property EbookServer As String
        Public Property EbookUser As String
        Public Property EbookPassword As String
        Public Property EbookDatabase As String
        Public Property LibraryCategory As String
        Public Property LibraryName As String
        ''' <summary>
        ''' Decimal keeps the price exact, without binary floating-point rounding.
        ''' </summary>
        Public Property LibraryPrice As Decimal
    End Class

End Namespace
