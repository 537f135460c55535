' Holds one license record as exchanged with the web service, covering identity, dates, usage
' limits, status and type, contact and recovery data, and library and master settings. Every
' property only reads and writes its private backing field, with no validation or conversion, so
' the object is filled and read by XmlSerializer or caller code.
#Region " Imports "

Imports System.Xml.Serialization

#End Region

Namespace DbMinetraWS
''' <summary>
''' The XmlType namespace makes this type's elements match the service namespace; Serializable also
''' allows runtime serialization, and DebuggerStepThrough keeps the debugger out of the accessors.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0"), _
    System.SerializableAttribute(), _
    System.Diagnostics.DebuggerStepThroughAttribute(), _
    System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")> _
Public Class CLS_LicenseInfo

#Region " Attributes "

    ''' <summary>
    ''' XmlSerializer writes only the public read/write properties; these private fields hold the
    ''' values and are never written themselves.
    ''' </summary>
    Private idField As Integer
    Private serialKeyField As String
    Private clientIdField As Integer
    ''' <summary>
    ''' Date fields default to Date.MinValue, which is what a caller sees when the service omits one
    ''' of these dates.
    ''' </summary>
    Private creationDateField As Date
    Private expirationDateField As Date
    Private maximumProjectsField As Integer
    Private maximumUsersField As Integer
    ''' <summary>
    ''' Status and LicenseType are enum-typed, so XmlSerializer maps them by member name and throws
    ''' on a name the enum lacks.
    ''' </summary>
    Private statusField As eStatus
    Private verificationDateField As Date
    Private licenseTypeField As eType
    Private licenseKeyField As String
    ''' <summary>
    ''' Boolean fields default to False and Integer fields to 0 when not set.
    ''' </summary>
    Private initialField As Boolean
    Private securityCodeField As String
    Private emailField As String
    Private secretQuestionField As String
    Private secretAnswerField As String
    Private isLibraryField As Boolean
    Private libraryNameField As String
    Private commentField As String
    Private isMasterField As Boolean
    Private consecutivoField As Integer

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Property names become XML element names, so renaming a property changes the contract with
    ''' the service.
    ''' </summary>
    Public Property Id() As Integer
        Get
            Return Me.idField
        End Get
        Set(ByVal Value As Integer)
            Me.idField = Value
        End Set
    End Property

    Public Property SerialKey() As String

        Get
            Return Me.serialKeyField
        End Get
        Set(ByVal Value As String)
            Me.serialKeyField = Value
        End Set
    End Property

    Public Property ClientId() As Integer
        Get
            Return Me.clientIdField
        End Get
        Set(ByVal Value As Integer)
            Me.clientIdField = Value
        End Set
    End Property

    Public Property CreationDate() As Date
        Get
            Return Me.creationDateField
        End Get
        Set(ByVal Value As Date)
            Me.creationDateField = Value
        End Set
    End Property

    Public Property ExpirationDate() As Date
        Get
            Return Me.expirationDateField
        End Get
        Set(ByVal Value As Date)
            Me.expirationDateField = Value
        End Set
    End Property

    ''' <summary>
    ''' The limits are plain Integers; nothing here checks them against projects or users in use.
    ''' </summary>
    Public Property MaximumProjects() As Integer
        Get
            Return Me.maximumProjectsField
        End Get
        Set(ByVal Value As Integer)
            Me.maximumProjectsField = Value
        End Set
    End Property

    Public Property MaximumUsers() As Integer
        Get
            Return Me.maximumUsersField
        End Get
        Set(ByVal Value As Integer)
            Me.maximumUsersField = Value
        End Set
    End Property

    Public Property Status() As eStatus
        Get
            Return Me.statusField
        End Get
        Set(ByVal Value As eStatus)
            Me.statusField = Value
        End Set
    End Property

    Public Property VerificationDate() As Date
        Get
            Return Me.verificationDateField
        End Get
        Set(ByVal Value As Date)
            Me.verificationDateField = Value
        End Set
    End Property

    Public Property LicenseType() As eType
        Get
            Return Me.licenseTypeField
        End Get
        Set(ByVal Value As eType)
            Me.licenseTypeField = Value
        End Set
    End Property

    Public Property LicenseKey() As String
        Get
            Return Me.licenseKeyField
        End Get
        Set(ByVal Value As String)
            Me.licenseKeyField = Value
        End Set
    End Property

    Public Property Initial() As Boolean
        Get
            Return Me.initialField
        End Get
        Set(ByVal Value As Boolean)
            Me.initialField = Value
        End Set
    End Property

    Public Property SecurityCode() As String
        Get
            Return Me.securityCodeField
        End Get
        Set(ByVal Value As String)
            Me.securityCodeField = Value
        End Set
    End Property

    Public Property Email() As String
        Get
            Return Me.emailField
        End Get
        Set(ByVal Value As String)
            Me.emailField = Value
        End Set
    End Property

    Public Property SecretQuestion() As String
        Get
            Return Me.secretQuestionField
        End Get
        Set(ByVal Value As String)
            Me.secretQuestionField = Value
        End Set
    End Property

    Public Property SecretAnswer() As String
        Get
            Return Me.secretAnswerField
        End Get
        Set(ByVal Value As String)
            Me.secretAnswerField = Value
        End Set
    End Property

    Public Property IsLibrary() As Boolean
        Get
            Return Me.isLibraryField
        End Get
        Set(ByVal Value As Boolean)
            Me.isLibraryField = Value
        End Set
    End Property

    Public Property LibraryName() As String
        Get
            Return Me.libraryNameField
        End Get
        Set(ByVal Value As String)
            Me.libraryNameField = Value
        End Set
    End Property

    Public Property Comment() As String
        Get
            Return Me.commentField
        End Get
        Set(ByVal Value As String)
            Me.commentField = Value
        End Set
    End Property

    Public Property IsMaster() As Boolean
        Get
            Return Me.isMasterField
        End Get
        Set(ByVal Value As Boolean)
            Me.isMasterField = Value
        End Set
    End Property

    ''' <summary>
    ''' Properties are serialized in declaration order, so inserting one before Consecutivo changes
    ''' the element order on the wire.
    ''' </summary>
    Public Property Consecutivo() As Integer
        Get
            Return Me.consecutivoField
        End Get
        Set(ByVal Value As Integer)
            Me.consecutivoField = Value
        End Set
    End Property

#End Region

End Class
End Namespace
