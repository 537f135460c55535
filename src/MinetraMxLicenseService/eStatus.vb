Namespace MinetraMxLicenseService

    ''' <summary>
    ''' Status of a licence.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Enum eStatus
        Active
        Disabled
    End Enum

End Namespace
