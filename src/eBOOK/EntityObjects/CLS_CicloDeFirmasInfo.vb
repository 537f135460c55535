Namespace eBook.EntityObjects

    ''' <summary>A signature cycle (table CicloDeFirmas) and its returns and batches reports.</summary>
    Public Class CLS_CicloDeFirmasInfo
        Public Property Id As Integer
        Public Property Clave As String
        Public Property ReporteDevolucion As Integer
        Public Property ReporteLotes As Integer
    End Class

End Namespace
