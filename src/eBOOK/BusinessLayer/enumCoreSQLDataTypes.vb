Namespace eBook.BusinessLayer

    ''' <summary>SQL data types of template fields, as the field types the book tables are built from.</summary>
    Public Class enumCoreSQLDataTypes
        Public Const dtString As String = CLS_FIELD_TYPES.TEXTO
        Public Const dtSQLFecha As String = CLS_FIELD_TYPES.FECHA
        Public Const dtSQLNumeric_int As String = CLS_FIELD_TYPES.NUMERO
    End Class

End Namespace
