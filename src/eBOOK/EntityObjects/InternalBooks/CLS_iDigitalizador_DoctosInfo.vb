Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A scanned file attached to a document in a signature cycle (a row of the book
    ''' iDigitalizador_Doctos). DocumentosId is the book of the original document.
    ''' </summary>
    Public Class CLS_iDigitalizador_DoctosInfo
        Public Property Id As Integer
        Public Property Folio As String
        Public Property IdCiclo As Integer
        Public Property DocumentosId As Decimal
        Public Property Nombre_del_documento As String
        Public Property idGpoFirmante As Integer
        Public Property idDocOriginal As Integer
        Public Property USUARIO As String
        Public Property FECHAHORA As Date
        Public Property DOCUMENTO As Byte()
    End Class

End Namespace
