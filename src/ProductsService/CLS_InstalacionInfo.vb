Namespace ProductsService

    ''' <summary>
    ''' The installation of a product version, as the products service sends it. The library reads none of its members.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class CLS_InstalacionInfo
    End Class

End Namespace
