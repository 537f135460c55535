Namespace eBook.BusinessLayer

    ''' <summary>
    ''' Field type names of the HR layouts, on the CLS_FIELD_TYPES vocabulary; the field length
    ''' goes in Length.
    ''' </summary>
    Public Class Constantes

        Public Class TipoCampo
            Public Const Caracter As String = CLS_FIELD_TYPES.TEXTO
            Public Const Numero As String = CLS_FIELD_TYPES.NUMERO
            Public Const FechaHora As String = CLS_FIELD_TYPES.FECHA
            Public Const ListaDropdown As String = CLS_Template_Fields.TipoDropDownList
        End Class

        Public Const clAlfa50 As String = CLS_FIELD_TYPES.TEXTO
        Public Const clAlfa250 As String = CLS_FIELD_TYPES.TEXTO

    End Class

End Namespace
