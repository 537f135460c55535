' Stand-in for the vendor framework's global state (LORVAVEX.PROCNASA.GLOBAL): the host fills it.
Public Module [GLOBAL]

    ''' <summary>Configuration of the running library: connection strings and system keys.</summary>
    Public CONFIG As New BusinessLayer.CLS_Config99

    ''' <summary>The signed-in user, set by the host.</summary>
    Public gUsuario As New Classes.CLS_USUARIO

End Module
