Namespace DbMinetraWS
''' <summary>
''' Type of a licence (travels as the member name).
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0"), _
    System.SerializableAttribute(), _
    System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")> _
Public Enum eType
    Standard
End Enum
End Namespace
