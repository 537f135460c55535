' A SOAP client over SoapHttpClientProtocol that calls six remote operations, each in a blocking
' form and an event-based asynchronous form. Every operation sends the AuthSoapHd header held in
' AuthSoapHdValue, so callers set that property before calling. Blocking calls pass an argument
' array to Invoke and cast the first result slot. Asynchronous calls pass the same array to
' InvokeAsync with a completion callback created on first use, which wraps the base class's
' InvokeCompletedEventArgs into the operation's own args and raises its Completed event. The
' shadowed Url and UseDefaultCredentials share one flag, so default credentials switched on for a
' local endpoint are switched off again when the URL moves away, unless the caller set them.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ProductsService
    
    ''' <summary>
    ''' The binding name given here ties every SoapDocumentMethodAttribute below to one SOAP binding
    ''' in the service description.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class [Service]
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Backing store for the SOAP header; the SoapHeaderAttribute on each operation reaches it
        ''' only through the AuthSoapHdValue property name.
        ''' </summary>
        Private AuthSoapHdField As AuthSoapHd
        
        ''' <summary>
        ''' One callback field per operation, filled on the first asynchronous call and reused for
        ''' every later call, so repeated calls do not allocate a new delegate each time.
        ''' </summary>
        Private HelloWorldOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetProductosOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetLastProductsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetInstalacionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetHistorialVersionesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RegisterProductVersionOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the caller has assigned UseDefaultCredentials, or when the constructor's URL
        ''' was not local. It is False only when the constructor itself turned default credentials
        ''' on, which is the one case the Url setter is allowed to undo.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' The assignment goes through the shadowed Url setter below, not straight to the base
            ' property.
            Me.Url = My.MySettings.Default.PrivoRia_v5_2_3_7_ProductsService_Service
            ' Local means host localhost with a port of 1024 or more: host localhost on port 8080
            ' gives True, the same host on port 80 gives False.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' Marks the credentials as switched on automatically rather than by the caller, so
                ' a later move to a non-local URL may turn them off.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local endpoint the flag is set up front, so later Url changes never
                ' touch UseDefaultCredentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' The SoapHeaderAttribute on each operation names this property as a string, so renaming
        ''' it breaks header binding at run time rather than at build time.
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
        ''' Declared Shadows, so code holding this object through a SoapHttpClientProtocol reference
        ''' sets the base Url directly and skips the credential reset below.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three must hold: the old URL is local, the constructor switched credentials
                ' on automatically, and the new URL is not local. Example: built with
                ' localhost:8080, then pointed at a remote host, UseDefaultCredentials becomes
                ' False.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes through MyBase so the flag stays False. Moving back to a local URL
                    ' later does not switch default credentials on again.
                    MyBase.UseDefaultCredentials = false
                End If
                ' Assigned after the check because the check must read the previous URL from
                ' MyBase.Url.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Declared Shadows for the same reason as Url: only writes through this type update the
        ''' flag.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Any assignment counts as explicit, even one that repeats the current value, and
                ' disables the Url-setter reset for the rest of the object's life.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Each Completed event is raised only from the matching private completion callback.
        ''' Because that callback is a SendOrPostCallback, the base class delivers it through the
        ''' synchronization context captured when the call began.
        ''' </summary>
        Public Event HelloWorldCompleted As HelloWorldCompletedEventHandler
        
        Public Event GetProductosCompleted As GetProductosCompletedEventHandler
        
        Public Event GetLastProductsCompleted As GetLastProductsCompletedEventHandler
        
        Public Event GetInstalacionCompleted As GetInstalacionCompletedEventHandler
        
        Public Event GetHistorialVersionesCompleted As GetHistorialVersionesCompletedEventHandler
        
        Public Event RegisterProductVersionCompleted As RegisterProductVersionCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapHeaderAttribute("AuthSoapHdValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/HelloWorld", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HelloWorld() As String
            ' A zero-length argument array, because HelloWorld takes no parameters. Slot 0 of the
            ' results holds the single return value.
            Dim results() As Object = Me.Invoke("HelloWorld", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub HelloWorldAsync()
            Me.HelloWorldAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' userState travels with the call and comes back in the event args. It is also the key
        ''' CancelAsync uses to find the call.
        ''' </summary>
        Public Overloads Sub HelloWorldAsync(ByVal userState As Object)
            If (Me.HelloWorldOperationCompleted Is Nothing) Then
                Me.HelloWorldOperationCompleted = AddressOf Me.OnHelloWorldOperationCompleted
            End If
            Me.InvokeAsync("HelloWorld", New Object(-1) {}, Me.HelloWorldOperationCompleted, userState)
        End Sub
        
        Private Sub OnHelloWorldOperationCompleted(ByVal arg As Object)
            ' HelloWorldCompletedEvent is the backing delegate field Visual Basic creates for the
            ' event. Testing it first skips the cast and the argument allocation when no handler
            ' is attached.
            If (Not (Me.HelloWorldCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The whole Results array is passed on unchanged, together with the error,
                ' cancellation flag and caller state.
                RaiseEvent HelloWorldCompleted(Me, New HelloWorldCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapHeaderAttribute("AuthSoapHdValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetProductos", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetProductos(ByVal licencia As String, ByVal proyecto As Integer) As CLS_ProductoInfo()
            ' Invoke maps array elements to the method's parameters by position, so the order
            ' licencia, proyecto must match the signature and the service's request elements.
            Dim results() As Object = Me.Invoke("GetProductos", New Object() {licencia, proyecto})
            Return CType(results(0),CLS_ProductoInfo())
        End Function
        
        Public Overloads Sub GetProductosAsync(ByVal licencia As String, ByVal proyecto As Integer)
            Me.GetProductosAsync(licencia, proyecto, Nothing)
        End Sub
        
        Public Overloads Sub GetProductosAsync(ByVal licencia As String, ByVal proyecto As Integer, ByVal userState As Object)
            If (Me.GetProductosOperationCompleted Is Nothing) Then
                Me.GetProductosOperationCompleted = AddressOf Me.OnGetProductosOperationCompleted
            End If
            ' The array built here must keep the same order as in the blocking GetProductos call.
            Me.InvokeAsync("GetProductos", New Object() {licencia, proyecto}, Me.GetProductosOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetProductosOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetProductosCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetProductosCompleted(Me, New GetProductosCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapHeaderAttribute("AuthSoapHdValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetLastProducts", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetLastProducts(ByVal licencia As String, ByVal proyecto As Integer) As CLS_ProductoInfo()
            ' Same argument shape and result type as GetProductos; only the SOAP action and
            ' operation name differ.
            Dim results() As Object = Me.Invoke("GetLastProducts", New Object() {licencia, proyecto})
            Return CType(results(0),CLS_ProductoInfo())
        End Function
        
        Public Overloads Sub GetLastProductsAsync(ByVal licencia As String, ByVal proyecto As Integer)
            Me.GetLastProductsAsync(licencia, proyecto, Nothing)
        End Sub
        
        Public Overloads Sub GetLastProductsAsync(ByVal licencia As String, ByVal proyecto As Integer, ByVal userState As Object)
            If (Me.GetLastProductsOperationCompleted Is Nothing) Then
                Me.GetLastProductsOperationCompleted = AddressOf Me.OnGetLastProductsOperationCompleted
            End If
            Me.InvokeAsync("GetLastProducts", New Object() {licencia, proyecto}, Me.GetLastProductsOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetLastProductsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetLastProductsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results still hold the raw returned array; the typed args object receives it
                ' whole.
                RaiseEvent GetLastProductsCompleted(Me, New GetLastProductsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapHeaderAttribute("AuthSoapHdValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetInstalacion", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetInstalacion(ByVal Producto As String, ByVal Version As String) As CLS_InstalacionInfo
            ' Arguments go out in the order Producto, Version. The result is a single
            ' CLS_InstalacionInfo, not an array.
            Dim results() As Object = Me.Invoke("GetInstalacion", New Object() {Producto, Version})
            Return CType(results(0),CLS_InstalacionInfo)
        End Function
        
        Public Overloads Sub GetInstalacionAsync(ByVal Producto As String, ByVal Version As String)
            Me.GetInstalacionAsync(Producto, Version, Nothing)
        End Sub
        
        Public Overloads Sub GetInstalacionAsync(ByVal Producto As String, ByVal Version As String, ByVal userState As Object)
            If (Me.GetInstalacionOperationCompleted Is Nothing) Then
                Me.GetInstalacionOperationCompleted = AddressOf Me.OnGetInstalacionOperationCompleted
            End If
            ' Parameter names here match the remote element names, so changing their case or order
            ' changes the request.
            Me.InvokeAsync("GetInstalacion", New Object() {Producto, Version}, Me.GetInstalacionOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetInstalacionOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetInstalacionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetInstalacionCompleted(Me, New GetInstalacionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapHeaderAttribute("AuthSoapHdValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetHistorialVersiones", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetHistorialVersiones(ByVal Producto As String, ByVal OldVersion As String, ByVal NewVersion As String) As CLS_VersionBoletinInfo()
            ' Three positional arguments, Producto, OldVersion, NewVersion. Swapping the two
            ' version strings sends them under each other's element names.
            Dim results() As Object = Me.Invoke("GetHistorialVersiones", New Object() {Producto, OldVersion, NewVersion})
            Return CType(results(0),CLS_VersionBoletinInfo())
        End Function
        
        Public Overloads Sub GetHistorialVersionesAsync(ByVal Producto As String, ByVal OldVersion As String, ByVal NewVersion As String)
            Me.GetHistorialVersionesAsync(Producto, OldVersion, NewVersion, Nothing)
        End Sub
        
        Public Overloads Sub GetHistorialVersionesAsync(ByVal Producto As String, ByVal OldVersion As String, ByVal NewVersion As String, ByVal userState As Object)
            If (Me.GetHistorialVersionesOperationCompleted Is Nothing) Then
                Me.GetHistorialVersionesOperationCompleted = AddressOf Me.OnGetHistorialVersionesOperationCompleted
            End If
            ' Same three-element array and order as the blocking call above.
            Me.InvokeAsync("GetHistorialVersiones", New Object() {Producto, OldVersion, NewVersion}, Me.GetHistorialVersionesOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetHistorialVersionesOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetHistorialVersionesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetHistorialVersionesCompleted(Me, New GetHistorialVersionesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapHeaderAttribute("AuthSoapHdValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RegisterProductVersion", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub RegisterProductVersion(ByVal projectId As Integer, ByVal product As String, ByVal version As String)
            ' The operation returns nothing, so the Invoke result is discarded. A SOAP fault still
            ' surfaces as an exception thrown by Invoke.
            Me.Invoke("RegisterProductVersion", New Object() {projectId, product, version})
        End Sub
        
        Public Overloads Sub RegisterProductVersionAsync(ByVal projectId As Integer, ByVal product As String, ByVal version As String)
            Me.RegisterProductVersionAsync(projectId, product, version, Nothing)
        End Sub
        
        Public Overloads Sub RegisterProductVersionAsync(ByVal projectId As Integer, ByVal product As String, ByVal version As String, ByVal userState As Object)
            If (Me.RegisterProductVersionOperationCompleted Is Nothing) Then
                Me.RegisterProductVersionOperationCompleted = AddressOf Me.OnRegisterProductVersionOperationCompleted
            End If
            ' Argument order is projectId, product, version, matching the signature above.
            Me.InvokeAsync("RegisterProductVersion", New Object() {projectId, product, version}, Me.RegisterProductVersionOperationCompleted, userState)
        End Sub
        
        Private Sub OnRegisterProductVersionOperationCompleted(ByVal arg As Object)
            If (Not (Me.RegisterProductVersionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised with plain AsyncCompletedEventArgs because there is no return value;
                ' invokeArgs.Results is ignored.
                RaiseEvent RegisterProductVersionCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards to the base class. userState must be the same object passed to the Async
        ''' overload; calls started with Nothing cannot be singled out this way.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether a URL counts as a local development endpoint, which controls the
        ''' automatic default-credential handling in the constructor and the Url setter.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal serviceUrl As String) As Boolean
            If ((serviceUrl Is Nothing)  _
                        OrElse (serviceUrl Is String.Empty)) Then
                ' Nothing returns False before any parsing, so an unset URL never counts as local.
                Return false
            End If
            ' System.Uri throws UriFormatException for a relative or malformed string, so a bad
            ' URL makes the constructor or the Url setter fail here.
            Dim wsUri As System.Uri = New System.Uri(serviceUrl)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
