Namespace MinetraLicenseService

    ''' <summary>
    ''' Connection data of the database server, encrypted.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class CLS_DatabaseConnectionInfo
        Public Property Server As String
        Public Property UserName As String
        Public Property Password As String
    End Class

End Namespace
