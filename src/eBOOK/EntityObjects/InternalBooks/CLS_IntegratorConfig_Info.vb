Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' An integrator configuration (a row of the eIntegratorConfig book) and the process buttons
    ''' bound to it.
    ''' </summary>
    Public Class CLS_IntegratorConfig_Info

        ''' <summary>Code of the user-administration system that holds the integrator permissions.</summary>
        Public Const m_SystemCode As String = "eIntegrator"

        Public Class Permissions
            ''' <summary>Index of each integrator permission within its system.</summary>
            Public Enum ePermissions
                <ComponentModel.Description("Administrar")> Administrar
                <ComponentModel.Description("Insertar")> Insertar
                <ComponentModel.Description("Actualizar")> Actualizar
                <ComponentModel.Description("Eliminar")> Eliminar
                <ComponentModel.Description("Reportes")> Reportes
            End Enum
        End Class

        Public Property Id As Integer
        Public Property ConfigurationKey As String
        Public Property IntegratorSchemeName As String
        Public Property IntegratorViewName As String
        Public Property MESTATUS As Boolean
        Public Property ALMESTATUS As Boolean
        Public Property DLTESTATUS As Boolean
        Public Property IDXMAXCONNECTERR As Integer
        Public Property LOG_PATH As String
        Public Property IDXSRVCONNERR As Integer
        Public Property IDXTIMEOUTCONNERR As Integer
        Public Property CLIENTES_ACTIVAR As Boolean
        Public Property CLIENTES_DESACTIVAR As Boolean
        Public Property ProcessButtons As New List(Of CLS_ButtonInfo)

    End Class

End Namespace
