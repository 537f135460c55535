Namespace ProductsService

    ''' <summary>
    ''' The SOAP header with the caller's credentials.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://tempuri.org/", IsNullable:=false)>  _
    Public Class AuthSoapHd
        Inherits System.Web.Services.Protocols.SoapHeader

        ''' <summary>
        ''' Caller's user name, serialized into the SOAP header together with Password; this class
        ''' does no checking, so a blank or Nothing value is sent as set.
        ''' </summary>
        Public Property UserName As String
        ''' <summary>
        ''' Set on the same header instance as UserName, since the two travel together in one header
        ''' element.
        ''' </summary>
        Public Property Password As String
    End Class

End Namespace
