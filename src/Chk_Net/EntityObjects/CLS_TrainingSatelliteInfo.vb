Namespace CHK_NET.EntityObjects

    ''' <summary>
    ''' A satellite offered with a training project.
    ''' </summary>
    Public Class CLS_TrainingSatelliteInfo
        Public Property ProgramCode As String
        Public Property Description As String
        Public Property CreationDate As Date
        Public Property TrainingProject As Integer
        Public Property TrainingProjectVersion As String
        Public Property UrlTrainingVideo As String
    End Class

End Namespace
