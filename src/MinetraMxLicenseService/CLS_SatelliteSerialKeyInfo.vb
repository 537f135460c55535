Namespace MinetraMxLicenseService

    ''' <summary>
    ''' A satellite serial key as the licence service sends it.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class CLS_SatelliteSerialKeyInfo
        Public Property ProgramCode As String
        Public Property SerialKey As String
        Public Property IsActive As Boolean
        Public Property CreationDate As Date
        Public Property ExpirationDate As Date
        Public Property SaleCode As String
        Public Property SaleQuantity As Integer
    End Class

End Namespace
