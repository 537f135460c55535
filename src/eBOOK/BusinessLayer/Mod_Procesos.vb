Namespace eBook.BusinessLayer

    ''' <summary>
    ''' The process administration book: its name, its fields (labels and column names) and the
    ''' help over its process codes.
    ''' </summary>
    Public Module Mod_Procesos
        Public Const ADMINISTRACIÓN_DE_PROCESOS As String = "Administración de Procesos"
        Public Const NOMBRE_PROCESO As String = "Nombre"
        Public Const CODIGO_PROCESO As String = "Codigo"
        Public Const PROCESO_PADRE As String = "ProcesoPadre"
        Public Const RESPONSABLE_PROCESO As String = "Responsable"
        Public Const TITLE_CODIGO_AYUDA_PROCESO As String = "Códigos de Proceso"
        ''' <summary>Followed by the book's Id.</summary>
        Public Const HYPERLINK_CODIGO_AYUDA_PROCESO As String = "HELP_Proceso_"
        Public Const SQL_DB_TYPE_TEXT As String = CLS_FIELD_TYPES.TEXTO
        Public Const SQL_DB_TYPE_NUMERICO As String = CLS_FIELD_TYPES.NUMERO
    End Module

End Namespace
