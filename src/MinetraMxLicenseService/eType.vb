Namespace MinetraMxLicenseService

    ''' <summary>
    ''' Type of a licence.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Enum eType
        Standard
    End Enum

End Namespace
