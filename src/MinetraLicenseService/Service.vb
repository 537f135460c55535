Imports System.Web.Services.Description
Imports System.Web.Services.Protocols

Namespace MinetraLicenseService

    ''' <summary>
    ''' Client of the licence web service (ASMX), with the operations the licence proxy calls. Its
    ''' address is the setting MinetraLicenseService_Service.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceSoap", [Namespace]:=Service.Ns)>  _
    Public Class [Service]
        Inherits SoapHttpClientProtocol

        ''' <summary>
        ''' Ns serves as the binding namespace, as each operation's request and response namespace,
        ''' and as the prefix of each SOAP action, for example Ns &amp; "GetLicense". It must equal
        ''' the namespace the service declares.
        ''' </summary>
        Friend Const Ns As String = "http://tempuri.org/"

        ''' <summary>
        ''' Backing store for the credentials header, held per client instance. Every call reads it,
        ''' so one assignment through AuthSoapHdValue covers each later operation on that instance.
        ''' </summary>
        Private AuthSoapHdField As AuthSoapHd

        Public Sub New()
            MyBase.New
            ' The endpoint is read from the MinetraLicenseService_Service setting once, here.
            ' Changing the setting later does not affect an existing instance, though assigning
            ' Url does.
            Me.Url = My.MySettings.Default.MinetraLicenseService_Service
        End Sub

        ''' <summary>
        ''' Every operation's SoapHeader attribute names this property with the default In
        ''' direction. Its value is therefore serialized into each request, and nothing from the
        ''' response is written back into it.
        ''' </summary>
        Public Property AuthSoapHdValue() As AuthSoapHd
            Get
                Return Me.AuthSoapHdField
            End Get
            Set
                Me.AuthSoapHdField = value
            End Set
        End Property

        ''' <summary>
        ''' HelloWorld takes no parameters; New Object(-1) {} below is the matching empty argument
        ''' array.
        ''' </summary>
        <SoapHeader("AuthSoapHdValue"),  _
         SoapDocumentMethod(Ns & "HelloWorld", RequestNamespace:=Ns, ResponseNamespace:=Ns, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>  _
        Public Function HelloWorld() As String
            ' Invoke finds this method's attributes by the name string, which must equal the
            ' method name. It then posts the wrapped request to Url and blocks until the answer
            ' comes back; a SOAP fault surfaces as a SoapException.
            Dim results() As Object = Me.Invoke("HelloWorld", New Object(-1) {})
            ' results(0) is the deserialized return element, and it is the only entry because no
            ' operation here has ByRef parameters. A String result of Nothing passes through
            ' unchanged.
            Return CType(results(0),String)
        End Function

        ''' <summary>
        ''' The result is typed Object, so its runtime type depends on what the service sends.
        ''' Callers have to test it before any cast.
        ''' </summary>
        <SoapHeader("AuthSoapHdValue"),  _
         SoapDocumentMethod(Ns & "GetLicenseOwner", RequestNamespace:=Ns, ResponseNamespace:=Ns, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>  _
        Public Function GetLicenseOwner(ByVal LicenseId As Integer) As Object
            ' In the wrapped style each argument becomes a child element named after its
            ' parameter, here LicenseId. Renaming a parameter therefore changes the request the
            ' service receives.
            Dim results() As Object = Me.Invoke("GetLicenseOwner", New Object() {LicenseId})
            Return CType(results(0),Object)
        End Function

        <SoapHeader("AuthSoapHdValue"),  _
         SoapDocumentMethod(Ns & "CreateProject", RequestNamespace:=Ns, ResponseNamespace:=Ns, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>  _
        Public Function CreateProject(ByVal ProjectInfo As CLS_ProjectInfo) As Integer
            ' The whole CLS_ProjectInfo is serialized. Unset Integer, Decimal and Date properties
            ' go out as 0 or Date.MinValue, while String properties left as Nothing are omitted.
            Dim results() As Object = Me.Invoke("CreateProject", New Object() {ProjectInfo})
            ' VB's CType turns a Nothing result into 0 for Integer and into False for Boolean. A 0
            ' or False here and in later methods can therefore also stand for an empty answer.
            Return CType(results(0),Integer)
        End Function

        <SoapHeader("AuthSoapHdValue"),  _
         SoapDocumentMethod(Ns & "UpdateProjectVersion", RequestNamespace:=Ns, ResponseNamespace:=Ns, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>  _
        Public Function UpdateProjectVersion(ByVal ProjectId As Integer, ByVal ProductVersion As String) As Boolean
            ' Arguments are matched to parameters by position, so the array keeps ProjectId first
            ' and ProductVersion second, following the signature.
            Dim results() As Object = Me.Invoke("UpdateProjectVersion", New Object() {ProjectId, ProductVersion})
            Return CType(results(0),Boolean)
        End Function

        <SoapHeader("AuthSoapHdValue"),  _
         SoapDocumentMethod(Ns & "GetProjects", RequestNamespace:=Ns, ResponseNamespace:=Ns, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>  _
        Public Function GetProjects(ByVal SerialKey As String) As CLS_ProjectInfo()
            Dim results() As Object = Me.Invoke("GetProjects", New Object() {SerialKey})
            ' The array cast passes Nothing through, so callers should check for Nothing as well
            ' as a zero-length array before looping.
            Return CType(results(0),CLS_ProjectInfo())
        End Function

        <SoapHeader("AuthSoapHdValue"),  _
         SoapDocumentMethod(Ns & "GetLicense", RequestNamespace:=Ns, ResponseNamespace:=Ns, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>  _
        Public Function GetLicense(ByVal SerialKey As String) As CLS_LicenseInfo
            Dim results() As Object = Me.Invoke("GetLicense", New Object() {SerialKey})
            ' A Nothing result is returned as is rather than raising an error, so reading a
            ' property without a check throws NullReferenceException.
            Return CType(results(0),CLS_LicenseInfo)
        End Function

        <SoapHeader("AuthSoapHdValue"),  _
         SoapDocumentMethod(Ns & "CanCreateNewProject", RequestNamespace:=Ns, ResponseNamespace:=Ns, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>  _
        Public Function CanCreateNewProject(ByVal SerialKey As String) As Boolean
            ' Only the serial key and the credentials header are sent; the decision is made
            ' entirely by the service.
            Dim results() As Object = Me.Invoke("CanCreateNewProject", New Object() {SerialKey})
            Return CType(results(0),Boolean)
        End Function

        <SoapHeader("AuthSoapHdValue"),  _
         SoapDocumentMethod(Ns & "VerifyLicenseExpiration", RequestNamespace:=Ns, ResponseNamespace:=Ns, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>  _
        Public Function VerifyLicenseExpiration(ByVal SerialKey As String) As String
            ' The answer is a String, not a Date or Boolean, and its text is passed back exactly
            ' as the service sends it.
            Dim results() As Object = Me.Invoke("VerifyLicenseExpiration", New Object() {SerialKey})
            Return CType(results(0),String)
        End Function

        <SoapHeader("AuthSoapHdValue"),  _
         SoapDocumentMethod(Ns & "SaveSecurityInfo", RequestNamespace:=Ns, ResponseNamespace:=Ns, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>  _
        Public Function SaveSecurityInfo(ByVal LicenseId As Integer, ByVal SecurityCode As String, ByVal Email As String, ByVal SecretQuestion As String, ByVal SecretAnswer As String) As Boolean
            ' The five arguments go out in signature order as separate elements. Since four of
            ' them are strings, swapping two still compiles but sends the wrong values.
            Dim results() As Object = Me.Invoke("SaveSecurityInfo", New Object() {LicenseId, SecurityCode, Email, SecretQuestion, SecretAnswer})
            Return CType(results(0),Boolean)
        End Function

        <SoapHeader("AuthSoapHdValue"),  _
         SoapDocumentMethod(Ns & "RecoverSecurityCode", RequestNamespace:=Ns, ResponseNamespace:=Ns, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>  _
        Public Function RecoverSecurityCode(ByVal LicenseId As Integer) As Boolean
            Dim results() As Object = Me.Invoke("RecoverSecurityCode", New Object() {LicenseId})
            Return CType(results(0),Boolean)
        End Function

        <SoapHeader("AuthSoapHdValue"),  _
         SoapDocumentMethod(Ns & "GetMinetraConnectionInfo", RequestNamespace:=Ns, ResponseNamespace:=Ns, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>  _
        Public Function GetMinetraConnectionInfo() As CLS_DatabaseConnectionInfo
            Dim results() As Object = Me.Invoke("GetMinetraConnectionInfo", New Object(-1) {})
            ' No arguments are sent. The returned CLS_DatabaseConnectionInfo may be Nothing, and
            ' its values are returned as received, with no transformation here.
            Return CType(results(0),CLS_DatabaseConnectionInfo)
        End Function

        <SoapHeader("AuthSoapHdValue"),  _
         SoapDocumentMethod(Ns & "GetDatabaseUse", RequestNamespace:=Ns, ResponseNamespace:=Ns, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>  _
        Public Function GetDatabaseUse(ByVal ProjectId As Integer) As Integer
            Dim results() As Object = Me.Invoke("GetDatabaseUse", New Object() {ProjectId})
            Return CType(results(0),Integer)
        End Function

        <SoapHeader("AuthSoapHdValue"),  _
         SoapDocumentMethod(Ns & "DeleteProject", RequestNamespace:=Ns, ResponseNamespace:=Ns, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>  _
        Public Function DeleteProject(ByVal ProjectId As Integer) As Boolean
            ' Only the project id is sent, and the service reports the outcome through the
            ' Boolean.
            Dim results() As Object = Me.Invoke("DeleteProject", New Object() {ProjectId})
            Return CType(results(0),Boolean)
        End Function

        <SoapHeader("AuthSoapHdValue"),  _
         SoapDocumentMethod(Ns & "GetProject", RequestNamespace:=Ns, ResponseNamespace:=Ns, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>  _
        Public Function GetProject(ByVal ProjectId As Integer) As CLS_ProjectInfo
            Dim results() As Object = Me.Invoke("GetProject", New Object() {ProjectId})
            ' This looks a project up by Id, while GetProjectByCode below uses the serial key and
            ' project code pair. Both return Nothing unchanged when no project is deserialized.
            Return CType(results(0),CLS_ProjectInfo)
        End Function

        <SoapHeader("AuthSoapHdValue"),  _
         SoapDocumentMethod(Ns & "GetProjectByCode", RequestNamespace:=Ns, ResponseNamespace:=Ns, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>  _
        Public Function GetProjectByCode(ByVal SerialKey As String, ByVal ProjectCode As String) As CLS_ProjectInfo
            Dim results() As Object = Me.Invoke("GetProjectByCode", New Object() {SerialKey, ProjectCode})
            Return CType(results(0),CLS_ProjectInfo)
        End Function

        <SoapHeader("AuthSoapHdValue"),  _
         SoapDocumentMethod(Ns & "RegisterSatellite", RequestNamespace:=Ns, ResponseNamespace:=Ns, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>  _
        Public Function RegisterSatellite(ByVal ProjectId As Decimal, ByVal ProgramName As String) As Long
            ' ProjectId is a Decimal here, unlike the Integer ids elsewhere, so it is sent as
            ' xs:decimal; an Integer argument widens to it implicitly. The answer is a Long.
            Dim results() As Object = Me.Invoke("RegisterSatellite", New Object() {ProjectId, ProgramName})
            Return CType(results(0),Long)
        End Function

        <SoapHeader("AuthSoapHdValue"),  _
         SoapDocumentMethod(Ns & "UnregisterSatellite", RequestNamespace:=Ns, ResponseNamespace:=Ns, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>  _
        Public Function UnregisterSatellite(ByVal ProjectId As Decimal, ByVal ProgramName As String) As Boolean
            ' Takes the same Decimal id type and program name as RegisterSatellite.
            Dim results() As Object = Me.Invoke("UnregisterSatellite", New Object() {ProjectId, ProgramName})
            Return CType(results(0),Boolean)
        End Function

        <SoapHeader("AuthSoapHdValue"),  _
         SoapDocumentMethod(Ns & "GetSatelliteSerialKey", RequestNamespace:=Ns, ResponseNamespace:=Ns, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>  _
        Public Function GetSatelliteSerialKey(ByVal ProgramCode As String, ByVal SerialKey As String) As CLS_SatelliteSerialKeyInfo
            ' ProgramCode comes before SerialKey. Swapping the two strings compiles silently, so
            ' check the order at each call site.
            Dim results() As Object = Me.Invoke("GetSatelliteSerialKey", New Object() {ProgramCode, SerialKey})
            Return CType(results(0),CLS_SatelliteSerialKeyInfo)
        End Function

        <SoapHeader("AuthSoapHdValue"),  _
         SoapDocumentMethod(Ns & "SatelliteSerialIsValidForRegister", RequestNamespace:=Ns, ResponseNamespace:=Ns, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>  _
        Public Function SatelliteSerialIsValidForRegister(ByVal ProgramName As String, ByVal SerialKey As String) As String
            ' Uses the same order as GetSatelliteSerialKey, program name first. The verdict comes
            ' back as a String, not a Boolean, and is passed on unchanged.
            Dim results() As Object = Me.Invoke("SatelliteSerialIsValidForRegister", New Object() {ProgramName, SerialKey})
            Return CType(results(0),String)
        End Function

        <SoapHeader("AuthSoapHdValue"),  _
         SoapDocumentMethod(Ns & "RegisterSatelliteSerialKey", RequestNamespace:=Ns, ResponseNamespace:=Ns, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>  _
        Public Function RegisterSatelliteSerialKey(ByVal ProjectId As Integer, ByVal ProgramName As String, ByVal SerialKey As String) As Boolean
            ' Here ProjectId is an Integer while RegisterSatellite takes a Decimal. The three
            ' arguments are sent in signature order.
            Dim results() As Object = Me.Invoke("RegisterSatelliteSerialKey", New Object() {ProjectId, ProgramName, SerialKey})
            Return CType(results(0),Boolean)
        End Function

        <SoapHeader("AuthSoapHdValue"),  _
         SoapDocumentMethod(Ns & "GetProjectSerialKey", RequestNamespace:=Ns, ResponseNamespace:=Ns, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>  _
        Public Function GetProjectSerialKey(ByVal ProjectId As Integer) As CLS_SatelliteSerialKeyInfo()
            Dim results() As Object = Me.Invoke("GetProjectSerialKey", New Object() {ProjectId})
            ' The array result may be Nothing, so test it before iterating.
            Return CType(results(0),CLS_SatelliteSerialKeyInfo())
        End Function

        <SoapHeader("AuthSoapHdValue"),  _
         SoapDocumentMethod(Ns & "GetTrainingSatellites", RequestNamespace:=Ns, ResponseNamespace:=Ns, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>  _
        Public Function GetTrainingSatellites() As CLS_SatelliteInfo()
            ' Takes no arguments, hence the empty array. The CLS_SatelliteInfo array may come back
            ' as Nothing.
            Dim results() As Object = Me.Invoke("GetTrainingSatellites", New Object(-1) {})
            Return CType(results(0),CLS_SatelliteInfo())
        End Function

        <SoapHeader("AuthSoapHdValue"),  _
         SoapDocumentMethod(Ns & "CreateTrainingProject", RequestNamespace:=Ns, ResponseNamespace:=Ns, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>  _
        Public Function CreateTrainingProject(ByVal TrainingProjectId As Integer, ByVal SerialKey As String) As Integer
            ' TrainingProjectId and SerialKey are sent in that order, and a Nothing answer becomes
            ' 0.
            Dim results() As Object = Me.Invoke("CreateTrainingProject", New Object() {TrainingProjectId, SerialKey})
            Return CType(results(0),Integer)
        End Function

        <SoapHeader("AuthSoapHdValue"),  _
         SoapDocumentMethod(Ns & "ExistsRFC", RequestNamespace:=Ns, ResponseNamespace:=Ns, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>  _
        Public Function ExistsRFC(ByVal RFC As String) As Integer
            ' The answer is an Integer rather than a Boolean and is returned as the service sends
            ' it.
            Dim results() As Object = Me.Invoke("ExistsRFC", New Object() {RFC})
            Return CType(results(0),Integer)
        End Function

        <SoapHeader("AuthSoapHdValue"),  _
         SoapDocumentMethod(Ns & "ListasRFC", RequestNamespace:=Ns, ResponseNamespace:=Ns, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>  _
        Public Function ListasRFC(ByVal RFC As String) As String()
            ' Takes the same RFC string as ExistsRFC and returns a String array that may be
            ' Nothing.
            Dim results() As Object = Me.Invoke("ListasRFC", New Object() {RFC})
            Return CType(results(0),String())
        End Function

    End Class

End Namespace
