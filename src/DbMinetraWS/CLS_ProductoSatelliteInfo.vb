' Describes one satellite product as exchanged with the web service: identity, version,
' description, location, executable, icon, license and two dates. Each property only wraps its
' private field for XmlSerializer, with no checks or conversion.
#Region " Imports "

Imports System.Xml.Serialization

#End Region

Namespace DbMinetraWS
''' <summary>
''' These attributes match those on CLS_LicenseInfo, so both types bind to the same service
''' namespace.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0"), _
    System.SerializableAttribute(), _
    System.Diagnostics.DebuggerStepThroughAttribute(), _
    System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")> _
Public Class CLS_ProductoSatelliteInfo

#Region " Attributes "

    Private idField As Integer

    Private nameField As String

    Private versionField As String

    Private descriptionField As String

    Private uRLField As String

    Private exeFileField As String

    Private iconField As String

    ''' <summary>
    ''' An omitted expiration or installation date reads as Date.MinValue, not Nothing, because Date
    ''' is a value type.
    ''' </summary>
    Private expirationDateField As Date

    Private licenseField As String

    Private installationDateField As Date

#End Region

#Region " Public Properties "

    Public Property Id() As Integer
        Get
            Return Me.idField
        End Get
        Set(value As Integer)
            Me.idField = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return Me.nameField
        End Get
        Set(value As String)
            Me.nameField = value
        End Set
    End Property

    ''' <summary>
    ''' Version is a string, so comparing versions here is textual unless a caller parses them.
    ''' </summary>
    Public Property Version() As String
        Get
            Return Me.versionField
        End Get
        Set(value As String)
            Me.versionField = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return Me.descriptionField
        End Get
        Set(value As String)
            Me.descriptionField = value
        End Set
    End Property

    ''' <summary>
    ''' The XML element takes its name URL from the property, not from the uRLField field.
    ''' </summary>
    Public Property URL() As String
        Get
            Return Me.uRLField
        End Get
        Set(value As String)
            Me.uRLField = value
        End Set
    End Property

    Public Property ExeFile() As String
        Get
            Return Me.exeFileField
        End Get
        Set(value As String)
            Me.exeFileField = value
        End Set
    End Property

    Public Property Icon() As String
        Get
            Return Me.iconField
        End Get
        Set(value As String)
            Me.iconField = value
        End Set
    End Property

    Public Property ExpirationDate() As Date
        Get
            Return Me.expirationDateField
        End Get
        Set(value As Date)
            Me.expirationDateField = value
        End Set
    End Property

    ''' <summary>
    ''' License is a plain string; nothing here links it to CLS_LicenseInfo.SerialKey.
    ''' </summary>
    Public Property License() As String
        Get
            Return Me.licenseField
        End Get
        Set(value As String)
            Me.licenseField = value
        End Set
    End Property

    Public Property InstallationDate() As Date
        Get
            Return Me.installationDateField
        End Get
        Set(value As Date)
            Me.installationDateField = value
        End Set
    End Property
#End Region

End Class
End Namespace
