' Stand-in for the vendor framework's global state (LORVAVEX.PROCNASA.GLOBAL): the host fills it.
Public Module [GLOBAL]

    ''' <summary>Configuration of the running library: connection strings and system keys.</summary>
    Public CONFIG As New BusinessLayer.CLS_Config99

    ''' <summary>Configuration of the corporate database, read from its XML file.</summary>
    Public CONFIG_CORP As New BusinessLayer.CLS_ConfigCorp(String.Empty)

    ''' <summary>True when the configuration comes from the corporate database (DbMinetra).</summary>
    Public LoadFromDbMinetra As Boolean

    ''' <summary>Ok when the host has reached the corporate database (DbMinetra).</summary>
    Public ConnectionExistsDbMinetra As CLS_ENUMERATORS.eBoolean

    ''' <summary>Name of the product (satellite) the host runs as.</summary>
    Public SateliteProductName As String

    ''' <summary>The signed-in user, set by the host.</summary>
    Public gUsuario As New Classes.CLS_USUARIO

End Module
