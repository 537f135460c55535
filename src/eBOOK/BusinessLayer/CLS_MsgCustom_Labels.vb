Namespace eBook.BusinessLayer

    ''' <summary>Error messages of the integrator configuration book; {0} is the error's message.</summary>
    Public Class CLS_MsgCustom_Labels
        Public Const SetBookStructure As String = "No se pudo obtener la estructura del libro. {0}"
        Public Const SetSavePermits As String = "No se pudieron guardar los permisos del integrador. {0}"
    End Class

End Namespace
