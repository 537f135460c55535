Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>A note on a document in a signature cycle (a row of the book iCicloFirmaDocNotas).</summary>
    Public Class CLS_iCicloFirmaDocNotasInfo
        Public Property Id As Integer
        Public Property idCiclo As Integer
        Public Property IdDocOriginal As Integer
        Public Property idGpoFirmante As Integer
        Public Property idGpoUsuSolicitante As String
        Public Property Usuario As String
        Public Property FechaHora As Date
    End Class

End Namespace
