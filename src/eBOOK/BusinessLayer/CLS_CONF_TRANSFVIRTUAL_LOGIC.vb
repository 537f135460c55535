' Holds one virtual-transfer configuration as a flat set of properties. A constructor obtains a
' CLS_Conf_TransfVirtual, either new or looked up by book id, and SetProperties then copies every
' value from it into this object's own backing fields. After construction the properties read and
' write only those copies, and nothing in the class writes back to _config. Each constructor must
' assign _config before it calls SetProperties.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

Namespace eBook.BusinessLayer
Public Class CLS_CONF_TRANSFVIRTUAL_LOGIC

    ''' <summary>
    ''' Source of the values that SetProperties copies; the shown code reads it only during that
    ''' copy step.
    ''' </summary>
    Private _config As CLS_Conf_TransfVirtual
    ''' <summary>
    ''' Starts from a fresh CLS_Conf_TransfVirtual, so the properties take whatever defaults that
    ''' object's constructor gives.
    ''' </summary>
    Sub New()
        Me._config = New CLS_Conf_TransfVirtual()
        SetProperties()
    End Sub

    ''' <summary>
    ''' Loads the configuration for bookId. SetProperties reads every member of the result, so the
    ''' lookup must return an object rather than Nothing.
    ''' </summary>
    Sub New(ByVal bookId As Integer)
        Me._config = CLS_Conf_TransfVirtual.getObjectFromBookId(bookId)
        SetProperties()
    End Sub

    Public Property UId() As Integer
        Get
            Return _uId
        End Get
        Set(ByVal Value As Integer)
            _uId = Value
        End Set
    End Property
    Private _uId As Integer

    Public Property UseFile() As Integer
        Get
            Return _useFile
        End Get
        Set(ByVal Value As Integer)
            _useFile = Value
        End Set
    End Property
    Private _useFile As Integer

    Public Property UCve_bloq() As Integer
        Get
            Return _uCveBloq
        End Get
        Set(ByVal Value As Integer)
            _uCveBloq = Value
        End Set
    End Property
    Private _uCveBloq As Integer

    Public Property UServidor() As String
        Get
            Return _uServidor
        End Get
        Set(ByVal Value As String)
            _uServidor = Value
        End Set
    End Property
    ''' <summary>
    ''' The String.Empty initializers on this field and the other U-prefixed string fields run
    ''' before each constructor body. SetProperties then overwrites them, so after construction the
    ''' values are the config's, not these defaults.
    ''' </summary>
    Private _uServidor As String = String.Empty

    Public Property UUsuario() As String
        Get
            Return _uUsuario
        End Get
        Set(ByVal Value As String)
            _uUsuario = Value
        End Set
    End Property
    Private _uUsuario As String = String.Empty

    Public Property UPassword() As String
        Get
            Return _uPassword
        End Get
        Set(ByVal Value As String)
            _uPassword = Value
        End Set
    End Property
    Private _uPassword As String = String.Empty

    Public Property UDatabase() As String
        Get
            Return _uDatabase
        End Get
        Set(ByVal Value As String)
            _uDatabase = Value
        End Set
    End Property
    Private _uDatabase As String = String.Empty

    Public Property UTableSchema() As String
        Get
            Return _uTableSchema
        End Get
        Set(ByVal Value As String)
            _uTableSchema = Value
        End Set
    End Property
    Private _uTableSchema As String = String.Empty

    Public Property UTable() As String
        Get
            Return _uTable
        End Get
        Set(ByVal Value As String)
            _uTable = Value
        End Set
    End Property
    Private _uTable As String = String.Empty

    Public Property UKeyCol() As String
        Get
            Return _uKeyCol
        End Get
        Set(ByVal Value As String)
            _uKeyCol = Value
        End Set
    End Property
    Private _uKeyCol As String = String.Empty

    Public Property UTabEquiv() As String
        Get
            Return _uTabEquiv
        End Get
        Set(ByVal Value As String)
            _uTabEquiv = Value
        End Set
    End Property
    Private _uTabEquiv As String = String.Empty

    Public Property UStoredProcedure() As String
        Get
            Return _uStoredProcedure
        End Get
        Set(ByVal Value As String)
            _uStoredProcedure = Value
        End Set
    End Property
    Private _uStoredProcedure As String = String.Empty

    Public Property UAvanceAct() As Integer
        Get
            Return _uAvanceAct
        End Get
        Set(ByVal Value As Integer)
            _uAvanceAct = Value
        End Set
    End Property
    Private _uAvanceAct As Integer
    Public Property FileName() As String
        Get
            Return _fileName
        End Get
        Set(value As String)
            _fileName = value
        End Set
    End Property
    ''' <summary>
    ''' FileName, WorkSheet, Protocolo and Service_Name have no initializer, so they hold Nothing
    ''' until SetProperties assigns them.
    ''' </summary>
    Private _fileName As String
    Public Property WorkSheet() As String
        Get
            Return _workSheet
        End Get
        Set(value As String)
            _workSheet = value
        End Set
    End Property
    Private _workSheet As String

    ''' <summary>
    ''' Arrays are reference types, so the getter hands back the stored array itself, not a copy. A
    ''' caller that changes its elements changes this object's value.
    ''' </summary>
    Public Property KeyColNames() As String()
        Get
            Return _keyColNames
        End Get
        Set(value As String())
            _keyColNames = value
        End Set
    End Property

    Private _keyColNames() As String
    Public Property Protocolo() As String
        Get
            Return _protocolo
        End Get
        Set(value As String)
            _protocolo = value
        End Set
    End Property

    Private _protocolo As String
    Public Property Puerto() As Integer
        Get
            Return _puerto
        End Get
        Set(value As Integer)
            _puerto = value
        End Set
    End Property
    Private _puerto As Integer
    Public Property Service_Name() As String
        Get
            Return _serviceName
        End Get
        Set(value As String)
            _serviceName = value
        End Set
    End Property

    Private _serviceName As String
    Public Property ProveedorBD() As Integer
        Get
            Return _proveedorBD
        End Get
        Set(value As Integer)
            _proveedorBD = value
        End Set
    End Property

    Private _proveedorBD As Integer
    ''' <summary>
    ''' Copies all twenty config members straight into the backing fields, bypassing the property
    ''' setters. A member added to the class needs a line here, or it keeps its initial value.
    ''' </summary>
    Private Sub SetProperties()
        _uId = _config.UId
        _fileName = _config.FileName
        _uAvanceAct = _config.UAvanceAct
        _uCveBloq = _config.UCve_bloq
        _uDatabase = _config.UDatabase
        _uKeyCol = _config.UKeyCol
        _uPassword = _config.UPassword
        _useFile = _config.UseFile
        _uServidor = _config.UServidor
        _uStoredProcedure = _config.UStoredProcedure
        _uTabEquiv = _config.UTabEquiv
        _uTable = _config.UTable
        _uTableSchema = _config.UTableSchema
        _uUsuario = _config.UUsuario

        _workSheet = _config.WorkSheet
        _keyColNames = _config.KeyColNames
        _protocolo = _config.Protocolo

        ' Integers are copied by value, so later changes to Puerto or ProveedorBD on this object
        ' stay local to it.
        _puerto = _config.Puerto
        _serviceName = _config.Service_Name
        _proveedorBD = _config.ProveedorBD
    End Sub

End Class
End Namespace
