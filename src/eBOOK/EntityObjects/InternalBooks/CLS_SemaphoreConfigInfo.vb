Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A traffic-light configuration (a row of the book iSemaphoreConfig): the percentage
    ''' thresholds of each colour, the same for corrections (suffix C), and the mail addresses.
    ''' </summary>
    Public Class CLS_SemaphoreConfigInfo
        Public Property Id As Integer
        Public Property Code As String
        Public Property Name As String
        Public Property Description As String
        Public Property CorreoResponsable As String
        Public Property CorreoCopia As String
        Public Property CorreoOculto As String
        Public Property VerdePorcentaje As Decimal
        Public Property AmarilloPorcentaje As Decimal
        Public Property OrroPorcentaje As Decimal
        Public Property RojoPorcentaje As Decimal
        Public Property NegroPorcentaje As Decimal
        Public Property VerdePorcentajeC As Decimal
        Public Property AmarilloPorcentajeC As Decimal
        Public Property OrroPorcentajeC As Decimal
        Public Property RojoPorcentajeC As Decimal
        Public Property NegroPorcentajeC As Decimal
    End Class

End Namespace
