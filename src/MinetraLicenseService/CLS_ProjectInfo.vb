Namespace MinetraLicenseService

    ''' <summary>
    ''' A project as the licence service sends it (EstuderDatabsase is the service's spelling).
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class CLS_ProjectInfo
        ''' <summary>
        ''' Each property matches a request or response element by name. A field the service leaves
        ''' out keeps its default (0, Nothing or Date.MinValue) without any error.
        ''' </summary>
        Public Property Id As Integer
        Public Property ClientId As Integer
        Public Property LicenseId As Integer
        Public Property LicenseObjectId As Integer
        Public Property SerialKey As String
        Public Property ProjectCode As String
        Public Property ConfigurationName As String
        Public Property Comment As String
        Public Property CreationDate As Date
        Public Property ProductVersion As String
        Public Property PasswordServer As String
        Public Property PasswordUser As String
        Public Property PasswordPassword As String
        Public Property PasswordDatabase As String
        Public Property EstuderServer As String
        Public Property EstuderUser As String
        Public Property EstuderPassword As String
        ''' <summary>
        ''' The element name comes from the property name, so correcting the spelling would stop
        ''' this value from arriving.
        ''' </summary>
        Public Property EstuderDatabsase As String
        Public Property EbookServer As String
        Public Property EbookUser As String
        Public Property EbookPassword As String
        Public Property EbookDatabase As String
        Public Property LibraryCategory As String
        Public Property LibraryName As String
        ''' <summary>
        ''' Decimal is sent as xs:decimal, so the price keeps its exact digits instead of passing
        ''' through binary floating point.
        ''' </summary>
        Public Property LibraryPrice As Decimal
    End Class

End Namespace
