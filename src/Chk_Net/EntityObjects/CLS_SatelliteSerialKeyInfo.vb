Namespace CHK_NET.EntityObjects

    ''' <summary>
    ''' A serial key sold for a satellite (add-on module).
    ''' </summary>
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
