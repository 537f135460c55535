Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A link between an integrator and a sub-set (book iIntegradorSubConjuntos). The ids are kept
    ''' as text, as the book's fields hold them; Nothing means not given.
    ''' </summary>
    Public Class CLS_SubConjuntosIntegradorInfo
        Public Property Id As Integer
        Public Property IntegradorId As String
        Public Property SubconjuntoId As String
        Public Property SubconjuntoName As String
    End Class

End Namespace
