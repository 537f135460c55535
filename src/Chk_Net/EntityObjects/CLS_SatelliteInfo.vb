Namespace CHK_NET.EntityObjects

    ''' <summary>
    ''' A satellite (add-on module) registered in the local table Satellite.
    ''' </summary>
    Public Class CLS_SatelliteInfo
        Public Property ProgramCode As String
        Public Property ExpirationDate As Date
        Public Property SerialKey As String
    End Class

End Namespace
