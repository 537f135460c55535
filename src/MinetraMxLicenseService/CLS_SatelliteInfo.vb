Namespace MinetraMxLicenseService

    ''' <summary>
    ''' A training satellite as the licence service sends it.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class CLS_SatelliteInfo
        ''' <summary>
        ''' These six properties bind to same-named elements. The Date property cannot hold Nothing,
        ''' so an absent CreationDate shows as Date.MinValue.
        ''' </summary>
        Public Property ProgramCode As String
        Public Property Description As String
        Public Property CreationDate As Date
        Public Property TrainingProject As Integer
        Public Property TrainingProjectVersion As String
        Public Property UrlTrainingVideo As String
    End Class

End Namespace
