' Defines the SOAP header that carries a username and password with a web service call.
' XmlSerializer writes it as an element in the service namespace, and deriving from SoapHeader
' lets a client method attach it; the properties store values with no validation or change.
#Region " Imports "

Imports System.Web.Services
Imports System.Xml.Serialization

#End Region

Namespace DbMinetraWS
''' <summary>
''' Represents the SOAP header
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3761.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/"), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://tempuri.org/", IsNullable:=False)> _
Public Class AuthHeader
    Inherits System.Web.Services.Protocols.SoapHeader

#Region " Attributes "

    Private usernameField As String
    Private passwordField As String
    Private anyAttrField() As System.Xml.XmlAttribute

#End Region

#Region " Public Properties "

    Public Property Username() As String
        Get
            Return Me.usernameField
        End Get
        Set(ByVal Value As String)
            Me.usernameField = Value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return Me.passwordField
        End Get
        Set(ByVal Value As String)
            Me.passwordField = Value
        End Set
    End Property

    ''' <summary>
    ''' XmlAnyAttribute gathers header attributes that map to no property into this array, so they
    ''' are kept on deserialization and written back on serialization.
    ''' </summary>
    <System.Xml.Serialization.XmlAnyAttributeAttribute()> _
    Public Property AnyAttr() As System.Xml.XmlAttribute()
        Get
            Return Me.anyAttrField
        End Get
        Set(ByVal Value() As System.Xml.XmlAttribute)
            Me.anyAttrField = Value
        End Set
    End Property

#End Region

#Region " Constructors "

    ''' <summary>
    ''' XmlSerializer needs this public parameterless constructor to create the header.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

#End Region

End Class
End Namespace
