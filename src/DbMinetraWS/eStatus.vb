Namespace DbMinetraWS
''' <summary>
''' Status of a licence (travels as the member name).
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0"), _
    System.SerializableAttribute(), _
    System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")> _
Public Enum eStatus
    Active
    Disabled
End Enum
End Namespace
