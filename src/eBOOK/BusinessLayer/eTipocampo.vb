Namespace eBook.BusinessLayer

    ''' <summary>
    ''' Field kinds of the agenda books, written into FieldType as the field type names of
    ''' CLS_FIELD_TYPES: an advanced search is a key looked up in a help, a combo box a list.
    ''' </summary>
    Public Class eTipocampo
        Public Const Numerico As String = CLS_FIELD_TYPES.NUMERO
        Public Const Alfanumerico As String = CLS_FIELD_TYPES.TEXTO
        Public Const Buscador_Avanzado As String = CLS_FIELD_TYPES.CLAVE
        Public Const ComboBox As String = CLS_Template_Fields.TipoDropDownList
    End Class

End Namespace
