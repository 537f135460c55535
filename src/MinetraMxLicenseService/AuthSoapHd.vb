Namespace MinetraMxLicenseService

    ''' <summary>
    ''' The SOAP header with the caller's credentials.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://tempuri.org/", IsNullable:=False)>  _
    Public Class AuthSoapHd
        Inherits System.Web.Services.Protocols.SoapHeader

        ''' <summary>
        ''' Serialized with Password as child elements of the AuthSoapHd header element. Service
        ''' attaches the header to every operation through its AuthSoapHdValue property.
        ''' </summary>
        Public Property UserName As String
        Public Property Password As String
    End Class

End Namespace
