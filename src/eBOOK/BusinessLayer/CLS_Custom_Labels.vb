Namespace eBook.BusinessLayer

    ''' <summary>
    ''' Labels of the integrator configuration book. Each field label is also the field's column
    ''' name in the book's table.
    ''' </summary>
    Public Class CLS_Custom_Labels
        ''' <summary>{0}: name of the book.</summary>
        Public Const SetHeader As String = "Configuración de los integradores (libro {0})"
        Public Const SetIntegratorConfKey As String = "ConfigurationKey"
        Public Const SetIntegratorSchemaName As String = "IntegratorSchemeName"
        Public Const SetIntegratorViewName As String = "IntegratorViewName"
        Public Const SetmEstatus As String = "MESTATUS"
        Public Const SetAlmEstatus As String = "ALMESTATUS"
        Public Const SetDtlEstatus As String = "DLTESTATUS"
        Public Const SetIdxMaxConnErr As String = "IDXMAXCONNECTERR"
        Public Const SetlogPath As String = "LOG_PATH"
        Public Const SetIdxSrvConnErr As String = "IDXSRVCONNERR"
        Public Const SetIdxTimeoutConnErr As String = "IDXTIMEOUTCONNERR"
        Public Const SetClientesActivar As String = "CLIENTES_ACTIVAR"
        Public Const SetClientesDesactivar As String = "CLIENTES_DESACTIVAR"
    End Class

End Namespace
