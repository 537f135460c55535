Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects

Namespace Corp.EntityObjects

    ''' <summary>
    ''' An entry of the corporate statistics log (table BitacoraEstadisticas).
    ''' </summary>
    Public Class CLS_BitacoraEstadisticas_Info
        ''' <summary>
        ''' The identity value that PushBitacora gets back from SCOPE_IDENTITY.
        ''' </summary>
        Public Property Id As Integer
        Public Property CreationDate As Date
        ''' <summary>
        ''' Stored in the table as the enum's integer value.
        ''' </summary>
        Public Property LogType As CLS_BitacoraInfo.eType
        Public Property Message As String
        Public Property ModuBita As String
        Public Property FormBita As String
        ''' <summary>
        ''' A String here, although PushBitacora writes the element's integer value.
        ''' </summary>
        Public Property ElmtBita As String
        Public Property Version As String
        Public Property UsrNameBita As String
        ''' <summary>
        ''' The project passed to PushBitacora.
        ''' </summary>
        Public Property ProjectId As Integer
        Public Property License As String
    End Class

End Namespace
