Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>A process of the process administration book (a row of its header table).</summary>
    Public Class CLS_ProcesoModulo_Info
        Public Property Id As Integer
        Public Property Nombre As String
        Public Property Codigo As String
        Public Property ProcesoPadre As Integer
        Public Property Responsable As Integer
    End Class

End Namespace
