Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports system.io
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net

Namespace Chk_Net.BusinessLayer
''' <summary>
''' Client for the licensing web service, with two generated SOAP clients of the same shape:
''' MinetraLicenseService and MinetraMxLicenseService. Every public call builds a new client for
''' the endpoint in ActiveService, attaches the auth header and the optional proxy, makes one
''' request and disposes the client. Nothing is cached between calls, so changing Proxy or
''' ActiveService takes effect on the next call.
''' </summary>
Public Class CLS_LicenseServiceProxy

    ''' <summary>
    ''' The stored value is decrypted with AES256_Decrypt and the plain text is re-encrypted with
    ''' Encrypt. The SOAP header therefore carries the Encrypt form, which the service must accept.
    ''' This runs once per instance, when the instance is constructed.
    ''' </summary>
    Dim m_UserName As String = PROCNASA.BusinessLayer.CLS_Encryption.Encrypt(PROCNASA.BusinessLayer.CLS_Encryption.AES256_Decrypt("ENCRYPTED_SERVICE_USERNAME"))
    ''' <summary>
    ''' Derived exactly like m_UserName, from its own stored value. Both fields are set only by
    ''' their initializers and never reassigned, and both are copied into a fresh AuthSoapHd on
    ''' every request to either endpoint. A change to the stored values therefore reaches only
    ''' instances created afterwards, and an instance made before the change keeps sending the old
    ''' pair for its whole life.
    ''' </summary>
    Dim m_Password As String = PROCNASA.BusinessLayer.CLS_Encryption.Encrypt(PROCNASA.BusinessLayer.CLS_Encryption.AES256_Decrypt("ENCRYPTED_SERVICE_PASSWORD"))

    ''' <summary>
    ''' Ninguno is 0, the default of ActiveService. A new instance therefore starts with no endpoint
    ''' selected until LicenseServiceActive runs or the caller assigns one.
    ''' </summary>
    Public Enum eActiveService
        Ninguno = 0
        ''' <summary>
        ''' Routes every call to the MinetraLicenseService client and its AuthSoapHd type.
        ''' LicenseServiceActive stores this value when this endpoint answers HelloWorld with
        ''' non-empty text. The public HelloWorld also tries this endpoint first, so it is the
        ''' preferred endpoint in both probes.
        ''' </summary>
        Minetra_Com_Mx = 1
        ''' <summary>
        ''' Routes every call to the MinetraMxLicenseService client and its own AuthSoapHd type.
        ''' LicenseServiceActive stores this value only after the first endpoint threw or answered
        ''' empty and this one answered with text, so it is reached only as the second choice.
        ''' </summary>
        Minetra_Mx = 2
    End Enum

    ''' <summary>
    ''' Every method that selects on this value makes no request while it is Ninguno. Each one then
    ''' returns its type's default: Nothing, 0 or False.
    ''' </summary>
    Public Property ActiveService As eActiveService
    ''' <summary>
    ''' When Nothing, the client keeps its own default proxy settings. When set, the same WebProxy
    ''' is applied to every client this class creates.
    ''' </summary>
    Public Property Proxy As Net.WebProxy

#Region "Pruebas"

    ''' <summary>
    ''' Probes the first endpoint and then the second, without touching ActiveService. Any exception
    ''' from either endpoint is swallowed. If both fail, the result is String.Empty.
    ''' </summary>
    Public Function HelloWorld() As String

        ' Starts as String.Empty and is overwritten only by a probe whose HelloWorld call returns.
        ' When both probes throw before assigning it, the Return at the end of the method yields
        ' String.Empty. When the first probe throws and the second returns Nothing, Nothing is
        ' returned.
        Dim _Result As String = String.Empty

        'Intenta consultar el nuevo servicio.
        '-----------------------------------------------------------------------------------------------------------------------------------------
        Try

            ' Each probe builds its own client. Using disposes it on both the Return path and the
            ' exception path, so no client outlives this method and no connection state passes
            ' from the first probe to the second.
            Using service As New MinetraLicenseService.Service

                With service
                    ' The header is built from the per-instance credentials before any request is
                    ' sent. The two generated namespaces each define their own AuthSoapHd, so a
                    ' header built for one client cannot be attached to the other. That is why the
                    ' second block below repeats this step with the other type.
                    .AuthSoapHdValue = New MinetraLicenseService.AuthSoapHd With _
                                       {
                                           .UserName = m_UserName,
                                           .Password = m_Password
                                       }

                    If Not Proxy Is Nothing Then
                        .Proxy = Proxy
                    End If

                    ' Any exception raised here, whether a network error, a SOAP fault or a
                    ' timeout, jumps to the empty Catch below. Control then falls through to the
                    ' second endpoint, and the failure is neither logged nor rethrown.
                    _Result = .HelloWorld()
                End With

                ' The first endpoint's answer is returned as is, even when it is empty or Nothing.
                ' The second endpoint is tried only when the first one throws.
                Return _Result

            End Using

        Catch

        End Try

        '-----------------------------------------------------------------------------------------------------------------------------------------

        'Intenta consultar el servicio original.
        '-----------------------------------------------------------------------------------------------------------------------------------------
        Try

            ' Reached only when the first block threw, because a reply from the first endpoint,
            ' even an empty one, has already returned. Unlike LicenseServiceActive, this method
            ' does not fall back when the reply is empty, and it leaves ActiveService unchanged.
            Using service As New MinetraMxLicenseService.Service

                With service
                    .AuthSoapHdValue = New MinetraMxLicenseService.AuthSoapHd With _
                                       {
                                           .UserName = m_UserName,
                                           .Password = m_Password
                                       }

                    If Not Proxy Is Nothing Then
                        .Proxy = Proxy
                    End If

                    ' If this call also throws, _Result still holds the String.Empty set at the
                    ' start, because the first probe threw before its assignment ran. The empty
                    ' Catch then lets control reach the Return at the end of the method.
                    _Result = .HelloWorld()
                End With

                Return _Result

            End Using

        Catch

        End Try

        '-----------------------------------------------------------------------------------------------------------------------------------------

        Return _Result

    End Function

#End Region

#Region "Consultas"

    ''' <summary>
    ''' Returns the service's reply untyped, exactly as the generated client gives it. Callers must
    ''' know the wire type of the active endpoint.
    ''' </summary>
    Public Function GetLicenseOwner(LicenseId As Integer) As Object

        ' Stays Nothing with Ninguno, because neither Case assigns it. A caller therefore cannot
        ' tell "no endpoint selected" from a service that answered Nothing.
        Dim _Result As Object = Nothing

        Try

            ' ActiveService is read once per call. The branch taken decides both the client type
            ' and the header type, and these must belong to the same generated namespace, because
            ' each client accepts only its own AuthSoapHd.
            Select Case ActiveService

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Com_Mx

                    ' The client is created only after the endpoint has been chosen. Using
                    ' disposes it when the branch ends, whether the call returned or threw, so the
                    ' Catch below always runs after the client has been released.
                    Using service As New MinetraLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            ' The raw reply is stored as Object with no mapping, unlike GetProject
                            ' or GetLicense. The caller receives whatever the generated
                            ' GetLicenseOwner method returned for this endpoint, which may be a
                            ' type from this namespace.
                            _Result = .GetLicenseOwner(LicenseId)
                        End With

                    End Using

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Mx

                    Using service As New MinetraMxLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraMxLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            _Result = .GetLicenseOwner(LicenseId)
                        End With

                    End Using

                ' With Ninguno no request is made and Nothing is returned. Every other method that
                ' selects on ActiveService behaves the same way, returning 0 or False according to
                ' its type.
                Case Else

            End Select

        Catch ex As Exception
            ' Callers always receive a plain Exception, with this prefix placed before the
            ' service's message. The original exception is not attached, so a SoapException or
            ' WebException cannot be caught by type above this point.
            Dim erStr = String.Format("No es posible establecer una conexión con el servicio de licenciamiento: {0}", ex.Message)

            ' The wrapped message goes to the console before the new Exception is thrown. The same
            ' write-then-rethrow pattern appears in every Catch of this class that wraps errors,
            ' so a caller that also logs the exception records the same text twice.
            Console.WriteLine(erStr)
            Throw New Exception(erStr)
        End Try

        Return _Result

    End Function

    ''' <summary>
    ''' Converts the local project record into the wire type of the active endpoint and sends it
    ''' through the Object overload. Several fields change name on the way out: IdSerial becomes
    ''' LicenseId, Exe_Version becomes ProductVersion, ProjectKey becomes ProjectCode and
    ''' LicenseSerial becomes SerialKey. CreationDate and the Library fields are not sent.
    ''' </summary>
    Public Function CreateProject(ProjectInfo As CLS_ProjectInfo) As Integer

        ' Defaults to 0. With Ninguno neither Case calls the Object overload, so 0 is returned
        ' without any request, the same value a caller would see if the service itself returned 0.
        Dim _Result As Integer

        Try

            ' A Nothing argument throws inside the Try, so it reaches the caller wrapped with the
            ' same prefix as a service failure.
            If ProjectInfo IsNot Nothing Then

                ' The selector is read here and read again inside CreateProject(Object). Both
                ' reads return the same property value, so the wire object built in each branch is
                ' the type that the inner call's client expects for that endpoint.
                Select Case ActiveService
                    Case CLS_LicenseServiceProxy.eActiveService.Minetra_Com_Mx

                        ' EstuderDatabsase is spelled exactly as the generated wire type spells
                        ' it. Renaming it here breaks the build, not the call.
                        Dim o As New MinetraLicenseService.CLS_ProjectInfo With _
                        {
                            .ClientId = ProjectInfo.ClientId,
                            .Comment = ProjectInfo.Comment,
                            .ConfigurationName = ProjectInfo.ConfigurationName,
                            .EbookDatabase = ProjectInfo.EbookDatabase,
                            .EbookPassword = ProjectInfo.EbookPassword,
                            .EbookServer = ProjectInfo.EbookServer,
                            .EbookUser = ProjectInfo.EbookUser,
                            .EstuderDatabsase = ProjectInfo.EstuderDatabase,
                            .EstuderPassword = ProjectInfo.EstuderPassword,
                            .EstuderServer = ProjectInfo.EstuderServer,
                            .EstuderUser = ProjectInfo.EstuderUser,
                            .Id = ProjectInfo.Id,
                            .LicenseId = ProjectInfo.IdSerial,
                            .LicenseObjectId = ProjectInfo.LicenseObjectId,
                            .PasswordDatabase = ProjectInfo.PasswordDatabase,
                            .PasswordPassword = ProjectInfo.PasswordPassword,
                            .PasswordServer = ProjectInfo.PasswordServer,
                            .PasswordUser = ProjectInfo.PasswordUser,
                            .ProductVersion = ProjectInfo.Exe_Version,
                            .ProjectCode = ProjectInfo.ProjectKey,
                            .SerialKey = ProjectInfo.LicenseSerial
                        }

                        ' The wire object is not a CLS_ProjectInfo, so this resolves to the Object
                        ' overload. A service failure is therefore wrapped twice, and the prefix
                        ' appears twice in the final message.
                        _Result = CreateProject(o)

                    Case CLS_LicenseServiceProxy.eActiveService.Minetra_Mx

                        Dim o As New MinetraMxLicenseService.CLS_ProjectInfo With _
                        {
                            .ClientId = ProjectInfo.ClientId,
                            .Comment = ProjectInfo.Comment,
                            .ConfigurationName = ProjectInfo.ConfigurationName,
                            .EbookDatabase = ProjectInfo.EbookDatabase,
                            .EbookPassword = ProjectInfo.EbookPassword,
                            .EbookServer = ProjectInfo.EbookServer,
                            .EbookUser = ProjectInfo.EbookUser,
                            .EstuderDatabsase = ProjectInfo.EstuderDatabase,
                            .EstuderPassword = ProjectInfo.EstuderPassword,
                            .EstuderServer = ProjectInfo.EstuderServer,
                            .EstuderUser = ProjectInfo.EstuderUser,
                            .Id = ProjectInfo.Id,
                            .LicenseId = ProjectInfo.IdSerial,
                            .LicenseObjectId = ProjectInfo.LicenseObjectId,
                            .PasswordDatabase = ProjectInfo.PasswordDatabase,
                            .PasswordPassword = ProjectInfo.PasswordPassword,
                            .PasswordServer = ProjectInfo.PasswordServer,
                            .PasswordUser = ProjectInfo.PasswordUser,
                            .ProductVersion = ProjectInfo.Exe_Version,
                            .ProjectCode = ProjectInfo.ProjectKey,
                            .SerialKey = ProjectInfo.LicenseSerial
                        }

                        ' Same call to the Object overload as in the first branch. Here the wire
                        ' object is the MinetraMxLicenseService type, matching the client that
                        ' CreateProject(Object) builds for Minetra_Mx, so the run-time conversion
                        ' to the parameter type succeeds.
                        _Result = CreateProject(o)

                    Case Else

                End Select

            Else
                ' This exception is caught by the Catch below and thrown again with the creation
                ' prefix. The caller sees the prefix followed by "El proyecto no existe.", not
                ' this text alone.
                Throw New Exception("El proyecto no existe.")
            End If

        Catch ex As Exception

            Dim erStr = String.Format("No es posible crear un proyecto en el servidor de licencias: {0}", ex.Message)

            Console.WriteLine(erStr)
            Throw New Exception(erStr)

        End Try

       ' Returns the Integer the service produced through the Object overload, or 0 when no
       ' endpoint is selected. This method does not interpret the value.
       Return _Result

    End Function

    ''' <summary>
    ''' The argument must be the CLS_ProjectInfo wire type of the endpoint in ActiveService. It is
    ''' converted to the service parameter type at run time, so passing the local type or the other
    ''' endpoint's type throws InvalidCastException, which arrives here wrapped.
    ''' </summary>
    Public Function CreateProject(ProjectInfo As Object) As Integer

        Dim _Result As Integer

        Try

            Select Case ActiveService

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Com_Mx

                    Using service As New MinetraLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            ' ProjectInfo is typed Object, so this call is late bound. The
                            ' argument's run-time type is matched against the generated method's
                            ' parameter here, and any conversion failure is raised inside the Try
                            ' and wrapped by the Catch below.
                            _Result = .CreateProject(ProjectInfo)
                        End With

                    End Using

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Mx

                    Using service As New MinetraMxLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraMxLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            _Result = .CreateProject(ProjectInfo)
                        End With

                    End Using

                Case Else

            End Select

        Catch ex As Exception
            Dim erStr = String.Format("No es posible crear un proyecto en el servidor de licencias: {0}", ex.Message)

            Console.WriteLine(erStr)
            Throw New Exception(erStr)
        End Try

        Return _Result

    End Function

    ''' <summary>
    ''' Forwards the new product version string for one project and returns the service's Boolean.
    ''' The endpoint's return value is passed through unchanged.
    ''' </summary>
    Public Function UpdateProjectVersion(ProjectId As Integer, ProductVersion As String) As Boolean

        ' False until a Case assigns it. Ninguno therefore returns False without contacting the
        ' service, and the caller cannot tell that from a refusal by the endpoint.
        Dim _Result As Boolean

        Try

            Select Case ActiveService

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Com_Mx

                    Using service As New MinetraLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            ' ProjectId and ProductVersion are forwarded unchanged. This side
                            ' makes no check on the version string's format and does not reject an
                            ' empty one, so validation is left entirely to the service.
                            _Result = .UpdateProjectVersion(ProjectId, ProductVersion)
                        End With

                    End Using

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Mx

                    Using service As New MinetraMxLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraMxLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            _Result = .UpdateProjectVersion(ProjectId, ProductVersion)
                        End With

                    End Using

                Case Else

            End Select

        Catch ex As Exception
            Dim erStr = String.Format("No es posible crear un proyecto en el servidor de licencias: {0}", ex.Message)

            Console.WriteLine(erStr)
            Throw New Exception(erStr)
        End Try

        Return _Result

    End Function

    ''' <summary>
    ''' Returns Nothing, not an empty list, when the serial has no projects or no endpoint is
    ''' selected. Callers must check for Nothing before iterating.
    ''' </summary>
    Public Function GetProjects(SerialKey As String) As List(Of CLS_ProjectInfo)

        ' Nothing covers two cases, no projects and no endpoint selected. A list is created only
        ' when the reply holds at least one project, and every element is then added to it, so a
        ' list returned by this method always has at least one entry.
        Dim _Result As List(Of CLS_ProjectInfo) = Nothing

        Try

            Select Case ActiveService

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Com_Mx

                    Using service As New MinetraLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            ' The generated reply is copied into a List so that it can be tested
                            ' with Count and enumerated. Type inference gives the local a List of
                            ' this endpoint's wire type, which is why the For Each below names
                            ' MinetraLicenseService.CLS_ProjectInfo.
                            Dim _Projects = .GetProjects(SerialKey).ToList

                            If _Projects IsNot Nothing AndAlso _Projects.Count > 0 Then
                                _Result = New List(Of CLS_ProjectInfo)

                                For Each _Project As MinetraLicenseService.CLS_ProjectInfo In _Projects
                                    ' _Project is a wire type, so this call binds to
                                    ' GetProject(Object), the mapping overload, and not to the
                                    ' Integer overload that makes a remote call.
                                    _Result.Add(GetProject(_Project))
                                Next

                                ' Returning from inside With and Using still disposes the client
                                ' before the caller receives the list. The Return at the end of
                                ' the method is therefore never reached on this path.
                                Return _Result
                            End If
                        End With

                    End Using

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Mx

                    Using service As New MinetraMxLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraMxLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            ' Same copy as in the first branch, here of the second client's reply.
                            ' Each element is then mapped by the shared late-bound
                            ' GetProject(Object), so a single mapper serves both wire types.
                            Dim _Projects = .GetProjects(SerialKey).ToList

                            If _Projects IsNot Nothing AndAlso _Projects.Count > 0 Then
                                _Result = New List(Of CLS_ProjectInfo)

                                For Each _Project As MinetraMxLicenseService.CLS_ProjectInfo In _Projects
                                    ' Binds to GetProject(Object) here as well. An element of
                                    ' Nothing in the reply would add a Nothing entry to the list,
                                    ' because the mapper returns Nothing for a Nothing argument.
                                    _Result.Add(GetProject(_Project))
                                Next

                                Return _Result
                            End If
                        End With

                    End Using

                Case Else

            End Select

        Catch ex As Exception
            Dim erStr = String.Format("No es posible crear un proyecto en el servidor de licencias: {0}", ex.Message)

            Console.WriteLine(erStr)
            Throw New Exception(erStr)
        End Try

        ' Reached only when no branch returned early, that is with Ninguno or with a reply that
        ' held no projects. _Result is always Nothing at this point.
        Return _Result

    End Function

    ''' <summary>
    ''' Maps either endpoint's project wire type back to the local CLS_ProjectInfo through late
    ''' binding. The same code therefore serves both generated types. A Nothing argument yields
    ''' Nothing.
    ''' </summary>
    Public Function GetProject(sProject As Object) As CLS_ProjectInfo

        Dim _Result As CLS_ProjectInfo = Nothing

        If sProject IsNot Nothing Then

            ' Members are resolved by name at run time. A wire type without any of these members
            ' throws MissingMemberException here, not at compile time. The field renames mirror
            ' those in CreateProject, in the opposite direction.
            _Result = New CLS_ProjectInfo With
            {
                .ClientId = sProject.ClientId,
                .Comment = sProject.Comment,
                .ConfigurationName = sProject.ConfigurationName,
                .CreationDate = sProject.CreationDate,
                .EbookDatabase = sProject.EbookDatabase,
                .EbookPassword = sProject.EbookPassword,
                .EbookServer = sProject.EbookServer,
                .EbookUser = sProject.EbookUser,
                .EstuderDatabase = sProject.EstuderDatabsase,
                .EstuderPassword = sProject.EstuderPassword,
                .EstuderServer = sProject.EstuderServer,
                .EstuderUser = sProject.EstuderUser,
                .Exe_Version = sProject.ProductVersion,
                .Id = sProject.Id,
                .IdSerial = sProject.LicenseId,
                .LibraryCategory = sProject.LibraryCategory,
                .LibraryName = sProject.LibraryName,
                .LibraryPrice = sProject.LibraryPrice,
                .LicenseObjectId = sProject.LicenseObjectId,
                .LicenseSerial = sProject.SerialKey,
                .PasswordDatabase = sProject.PasswordDatabase,
                .PasswordPassword = sProject.PasswordPassword,
                .PasswordServer = sProject.PasswordServer,
                .PasswordUser = sProject.PasswordUser,
                .ProjectKey = sProject.ProjectCode
        }

        End If

        ' CreationDate and the three Library fields are filled here, although CreateProject never
        ' sends them. A project read back can therefore carry values that come only from the
        ' service's copy of the record.
        Return _Result

    End Function

    ''' <summary>
    ''' Late-bound mapper from either endpoint's license wire type to CLS_LicenseInfo. A Nothing
    ''' argument yields Nothing, so an unknown serial surfaces to callers as Nothing and not as an
    ''' exception.
    ''' </summary>
    Private Function GetLicense(license As Object) As CLS_LicenseInfo

        Dim _Result As CLS_LicenseInfo = Nothing

        If license IsNot Nothing Then

            ' Every member is read by name through late binding from either endpoint's license
            ' type. A member missing on a wire type throws MissingMemberException at this point,
            ' and the public GetLicense then wraps it with its own prefix. Values such as Status
            ' and the dates are converted to the local property types at run time.
            _Result = New CLS_LicenseInfo With _
            {
                .ClientId = license.ClientId,
                .Comment = license.Comment,
                .CreationDate = license.CreationDate,
                .Email = license.Email,
                .ExpirationDate = license.ExpirationDate,
                .Id = license.Id,
                .Initial = license.Initial,
                .IsLibrary = license.IsLibrary,
                .IsMaster = license.IsMaster,
                .LibraryName = license.LibraryName,
                .LicenseKey = license.LicenseKey,
                .LicenseType = license.LicenseType,
                .MaximumProjects = license.MaximumProjects,
                .MaximumUsers = license.MaximumUsers,
                .SecretAnswer = license.SecretAnswer,
                .SecretQuestion = license.SecretQuestion,
                .SecurityCode = license.SecurityCode,
                .SerialKey = license.SerialKey,
                .Status = license.Status,
                .VerificationDate = license.VerificationDate,
                .ClientType = license.ClientType
                }
          
        End If

        Return _Result

    End Function

    ''' <summary>
    ''' Fetches a license by serial key. The result is Nothing when the service returns no license
    ''' or when no endpoint is selected. ValidateLicense turns a Nothing result into an
    ''' "unrecognised" error.
    ''' </summary>
    Public Function GetLicense(SerialKey As String) As CLS_LicenseInfo

        ' Nothing when ActiveService is Ninguno, and also when the remote call returns Nothing,
        ' because the private mapper passes Nothing through. The two cases look the same to the
        ' caller.
        Dim _Result As CLS_LicenseInfo = Nothing

        Try
            Select Case ActiveService

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Com_Mx

                    Using service As New MinetraLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            ' The dotted .GetLicense is the remote method. The outer, unqualified
                            ' GetLicense is the private mapper, chosen because its argument is the
                            ' wire object.
                            _Result = GetLicense(.GetLicense(SerialKey))
                        End With

                    End Using

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Mx

                    Using service As New MinetraMxLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraMxLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            ' Same nested call through the second client. The mapper is shared, so
                            ' both endpoints produce CLS_LicenseInfo objects filled from the same
                            ' member names.
                            _Result = GetLicense(.GetLicense(SerialKey))
                        End With

                    End Using

                Case Else

            End Select


        Catch ex As Exception
            Dim erStr = String.Format("No es posible verificar la expiración de licencia: {0}", ex.Message)

            Console.WriteLine(erStr)
            Throw New Exception(erStr)
        End Try

        Return _Result

    End Function

    ''' <summary>
    ''' Asks the service whether the serial may create another project. The answer is False when no
    ''' endpoint is selected, exactly as if the service had refused.
    ''' </summary>
    Public Function CanCreateNewProject(SerialKey As String) As Boolean

        Dim _Result As Boolean

        Try
            Select Case ActiveService

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Com_Mx

                    Using service As New MinetraLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            ' The Boolean reply is returned as is. The local code never compares a
                            ' project count with MaximumProjects or any other license field, so
                            ' the limit is decided entirely by the service.
                            _Result = .CanCreateNewProject(SerialKey)
                        End With

                    End Using

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Mx

                    Using service As New MinetraMxLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraMxLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            _Result = .CanCreateNewProject(SerialKey)
                        End With

                    End Using

                Case Else

            End Select
        Catch ex As Exception
            Dim erStr = String.Format("No es posible verificar si es posible crear un nuevo proyecto.: {0}", ex.Message)

            Console.WriteLine(erStr)
            Throw New Exception(erStr)
        End Try

        Return _Result

    End Function

    ''' <summary>
    ''' Returns the service's message for the serial. ValidateLicense treats Nothing or an empty
    ''' string as "no problem" and any other text as the error message to raise.
    ''' </summary>
    Public Function VerifyLicenseExpiration(SerialKey As String) As String

        ' Starts as Nothing and stays Nothing with Ninguno. Otherwise the reply text is passed
        ' through unchanged, and this method does not interpret it.
        Dim _Result As String = Nothing

        Try
            Select Case ActiveService

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Com_Mx

                    Using service As New MinetraLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            ' The serial is sent on its own. The two-argument overload below calls
                            ' the same remote method but sends a combined key instead, so the
                            ' service receives two different key shapes depending on which
                            ' overload the caller picked.
                            _Result = .VerifyLicenseExpiration(SerialKey)
                        End With

                    End Using

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Mx

                    Using service As New MinetraMxLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraMxLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            _Result = .VerifyLicenseExpiration(SerialKey)
                        End With

                    End Using

                Case Else

            End Select
        Catch ex As Exception

            Dim erStr = String.Format("No es posible verificar la experiación de licencia: {0}", ex.Message)

            Console.WriteLine(erStr)
            Throw New Exception(erStr)
        End Try

        Return _Result

    End Function

    ''' <summary>
    ''' The serial and program code are combined into one key before it is sent. SerialKey "ABC"
    ''' with ProgramCode "X1" is sent as "ABC@X1". The order is serial first, then program.
    ''' </summary>
    Public Function VerifyLicenseExpiration(ProgramCode As String, SerialKey As String) As String

        Dim _Result As String = Nothing

        Try
            Select Case ActiveService

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Com_Mx

                    Using service As New MinetraLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            ' This overload takes ProgramCode first, but the key puts SerialKey
                            ' first. String.Format writes a Nothing argument as an empty string,
                            ' so SerialKey Nothing with ProgramCode "X1" is sent as "@X1", and
                            ' SerialKey "ABC" with ProgramCode Nothing is sent as "ABC@".
                            _Result = .VerifyLicenseExpiration(String.Format("{0}@{1}", SerialKey, ProgramCode))

                        End With

                    End Using

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Mx

                    Using service As New MinetraMxLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraMxLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            _Result = .VerifyLicenseExpiration(String.Format("{0}@{1}", SerialKey, ProgramCode))

                        End With

                    End Using

                Case Else

            End Select
        Catch ex As Exception

            Dim erStr = String.Format("No es posible verificar la experiación de licencia: {0}", ex.Message)

            Console.WriteLine(erStr)
            Throw New Exception(erStr)
        End Try

        Return _Result

    End Function

    ''' <summary>
    ''' Chooses the endpoint to use and stores it in ActiveService. The first endpoint is preferred,
    ''' and the second is tried only when the first throws or answers empty.
    ''' </summary>
    Public Function LicenseServiceActive() As eActiveService

        ' Each probe creates its own client with the current credentials and Proxy. Calling this
        ' method again after changing Proxy can therefore select a different endpoint, and every
        ' public method that selects on ActiveService then follows the new choice.
        Try

            Using _Service As New MinetraLicenseService.Service()

                With _Service
                    .AuthSoapHdValue = New MinetraLicenseService.AuthSoapHd With _
                       {
                           .UserName = m_UserName,
                           .Password = m_Password
                       }

                    If Not Proxy Is Nothing Then
                        .Proxy = Proxy
                    End If

                    ' An empty or Nothing HelloWorld reply counts as unavailable, just like an
                    ' exception.
                    If Not String.IsNullOrEmpty(.HelloWorld) Then
                        ' ActiveService is written only when a probe succeeds. The Return that
                        ' follows leaves the method at once, so the second endpoint is never
                        ' probed once the first has answered with text.
                        ActiveService = CLS_LicenseServiceProxy.eActiveService.Minetra_Com_Mx
                        Return ActiveService
                    End If


                End With

            End Using

        Catch

        End Try


        ' If neither endpoint answers, the function reaches its end without a Return and yields
        ' the default value, Ninguno. ActiveService keeps whatever value it had before the call.
        Try

            ' Reached when the first probe threw or answered empty. On an empty answer the first
            ' client leaves its With and Using normally and is disposed before this one is
            ' created, so only one client exists at a time.
            Using _Service As New MinetraMxLicenseService.Service()

                With _Service
                    .AuthSoapHdValue = New MinetraMxLicenseService.AuthSoapHd With _
                       {
                           .UserName = m_UserName,
                           .Password = m_Password
                       }

                    If Not Proxy Is Nothing Then
                        .Proxy = Proxy
                    End If

                    ' The same non-empty test applies to the second endpoint. An empty reply here,
                    ' or an exception swallowed by the Catch below, sends control to the end of
                    ' the function and its implicit Ninguno result.
                    If Not String.IsNullOrEmpty(.HelloWorld) Then
                        ActiveService = CLS_LicenseServiceProxy.eActiveService.Minetra_Mx
                        Return ActiveService
                    End If


                End With

            End Using

        Catch

        End Try

    End Function

    ''' <summary>
    ''' Sends the security code, e-mail and secret question and answer for one license.
    ''' SecretQuestion and SecretAnswer are not checked and may be empty.
    ''' </summary>
    Public Function SaveSecurityInfo(LicenseId As Integer,
                                     SecurityCode As String,
                                     Email As String,
                                     SecretQuestion As String,
                                     SecretAnswer As String) As Boolean

        Dim _Result As Boolean

        Try

            ' These checks run before the endpoint is selected, so they throw even with Ninguno.
            ' Because they are inside the Try, they reach the caller wrapped with the same prefix.
            If LicenseId <= 0 Then
                ' Zero and negative ids are both rejected. The check does not confirm that the
                ' license exists, so an unknown positive id is sent to the service.
                Throw New Exception("Licencia de consutla inválida.")
            End If

            ' String.IsNullOrEmpty treats Nothing and "" alike, but a value made only of spaces
            ' passes. The same holds for the e-mail check below.
            If String.IsNullOrEmpty(SecurityCode) Then
                Throw New Exception("Requerido código de seguridad.")
            End If

            If String.IsNullOrEmpty(Email) Then
                Throw New Exception("Requerido dirección de correo electrónico.")
            End If

            ' Reached only when all three checks pass, so no client is created for rejected input.
            ' With Ninguno the checks still run first, and valid input then returns False without
            ' any request.
            Select Case ActiveService

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Com_Mx

                    Using service As New MinetraLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            ' The five values are forwarded in this order to the generated method.
                            ' SecretQuestion and SecretAnswer may be Nothing or empty here, and
                            ' the service's Boolean reply is returned unchanged.
                            _Result = .SaveSecurityInfo(LicenseId, SecurityCode, Email, SecretQuestion, SecretAnswer)
                        End With

                    End Using

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Mx

                    Using service As New MinetraMxLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraMxLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            _Result = .SaveSecurityInfo(LicenseId, SecurityCode, Email, SecretQuestion, SecretAnswer)
                        End With

                    End Using

                Case Else

            End Select

        Catch ex As Exception
            Dim erStr = String.Format("No es posible regisitar la información de seguridad: {0}", ex.Message)

            Console.WriteLine(erStr)
            Throw New Exception(erStr)
        End Try

        Return _Result

    End Function

    ''' <summary>
    ''' Asks the service to start security-code recovery for one license and returns its Boolean.
    ''' The result is False when no endpoint is selected.
    ''' </summary>
    Public Function RecoverSecurityCode(LicenseId As Integer) As Boolean

        Dim _Result As Boolean

        Try
            Select Case ActiveService

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Com_Mx

                    Using service As New MinetraLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            ' Only the license id is sent. No e-mail, question or answer goes from
                            ' this side, so the recovery depends on data already stored by the
                            ' service, such as that sent earlier by SaveSecurityInfo.
                            _Result = .RecoverSecurityCode(LicenseId)
                        End With

                    End Using

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Mx

                    Using service As New MinetraMxLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraMxLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            _Result = .RecoverSecurityCode(LicenseId)
                        End With

                    End Using

                Case Else

            End Select


        Catch ex As Exception
            Dim erStr = String.Format("No es posible recuperar el código de seguridad: {0}", ex.Message)

            Console.WriteLine(erStr)
            Throw New Exception(erStr)
        End Try

        Return _Result

    End Function

    ''' <summary>
    ''' Builds a SQL Server connection description from the service's reply. The server, user and
    ''' password arrive encrypted and are decrypted with Decrypt.
    ''' </summary>
    Public Function GetMinetraConnectionInfo() As CLS_DatabaseConnectionInfo

        ' Stays Nothing only with Ninguno. A selected endpoint either fills it or throws, since a
        ' Nothing reply fails on the first member read and the failure is wrapped by the Catch.
        Dim _Result As CLS_DatabaseConnectionInfo = Nothing

        Try
            Select Case ActiveService

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Com_Mx

                    ' A new client is made for this single request. Its reply carries the server,
                    ' user and password fields that are passed through Decrypt below, and the
                    ' database type and program names come from this method, not from the service.
                    Using service As New MinetraLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            ' If the service returns Nothing, the member access below throws
                            ' NullReferenceException, which is wrapped by the Catch.
                            Dim _ServerInfo = .GetMinetraConnectionInfo()

                            ' The database type and the program and section names are fixed here
                            ' and are not taken from the service.
                            _Result = New CLS_DatabaseConnectionInfo With
                            {
                                .Server = PROCNASA.BusinessLayer.CLS_Encryption.Decrypt(_ServerInfo.Server),
                                .UserName = PROCNASA.BusinessLayer.CLS_Encryption.Decrypt(_ServerInfo.UserName),
                                .Password = PROCNASA.BusinessLayer.CLS_Encryption.Decrypt(_ServerInfo.Password),
                                .DatabaseType = CLS_DatabaseConnectionInfo.eDatabaseType.SQLServer,
                                .ProgramName = "Chk_Net",
                                .ProgramSectionName = "Minetra"
                            }

                        End With

                    End Using

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Mx

                    Using service As New MinetraMxLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraMxLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            ' Read the same way as in the first branch. A Nothing reply again
                            ' throws on the first member access, and a Decrypt failure on any of
                            ' the three fields is wrapped with the connection prefix.
                            Dim _ServerInfo = .GetMinetraConnectionInfo()

                            _Result = New CLS_DatabaseConnectionInfo With
                            {
                                .Server = PROCNASA.BusinessLayer.CLS_Encryption.Decrypt(_ServerInfo.Server),
                                .UserName = PROCNASA.BusinessLayer.CLS_Encryption.Decrypt(_ServerInfo.UserName),
                                .Password = PROCNASA.BusinessLayer.CLS_Encryption.Decrypt(_ServerInfo.Password),
                                .DatabaseType = CLS_DatabaseConnectionInfo.eDatabaseType.SQLServer,
                                .ProgramName = "Chk_Net",
                                .ProgramSectionName = "Minetra"
                            }

                        End With

                    End Using

                Case Else

            End Select
        Catch ex As Exception
            Dim erStr = String.Format("No es posible obtener la información de conexión: {0}", ex.Message)

            Console.WriteLine(erStr)
            Throw New Exception(erStr)
        End Try

        Return _Result

    End Function

    ''' <summary>
    ''' Wraps the service's GetDatabaseUse. DeleteProject(CLS_ProjectInfo) drops a project's
    ''' databases only when this value is 0 or less.
    ''' </summary>
    Public Function GetProjectDatabaseUse(ProjectId As Integer) As Integer

        ' Defaults to 0 when no endpoint is selected, because neither Case assigns it. Otherwise
        ' it holds the Integer returned by the remote GetDatabaseUse.
        Dim _Result As Integer

        Try
            Select Case ActiveService

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Com_Mx

                    Using service As New MinetraLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            ' The remote method is named GetDatabaseUse, not
                            ' GetProjectDatabaseUse. Its reply is returned unchanged, so a
                            ' negative value also passes the "0 or less" test in
                            ' DeleteProject(CLS_ProjectInfo) and counts as no use.
                            _Result = .GetDatabaseUse(ProjectId)
                        End With

                    End Using

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Mx

                    Using service As New MinetraMxLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraMxLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            _Result = .GetDatabaseUse(ProjectId)
                        End With

                    End Using

                Case Else

            End Select
        Catch ex As Exception
            Dim erStr = String.Format("No es posible obtener el número de sub-proyectos activos: {0}", ex.Message)

            Console.WriteLine(erStr)
            Throw New Exception(erStr)
        End Try

        Return _Result

    End Function

    ''' <summary>
    ''' Removes only the project record on the service. The project's databases are dropped by the
    ''' CLS_ProjectInfo overload.
    ''' </summary>
    Public Function DeleteProject(ProjectId As Integer) As Boolean

        Dim _Result As Boolean

        Try
            Select Case ActiveService

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Com_Mx

                    Using service As New MinetraLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            ' Only the id is sent. The service's Boolean is returned unchanged,
                            ' and False also stands for Ninguno, so a caller cannot tell a refused
                            ' deletion from one that was never requested.
                            _Result = .DeleteProject(ProjectId)
                        End With

                    End Using

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Mx

                    Using service As New MinetraMxLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraMxLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            _Result = .DeleteProject(ProjectId)
                        End With

                    End Using

                Case Else

            End Select
        Catch ex As Exception
            Dim erStr = String.Format("No es posible eliminar el proyecto seleccionado: {0}", ex.Message)

            Console.WriteLine(erStr)
            Throw New Exception(erStr)
        End Try

        Return _Result

    End Function

    ''' <summary>
    ''' Fetches one project by id and maps it with GetProject(Object). An unknown id yields Nothing.
    ''' </summary>
    Public Function GetProject(ProjectId As Integer) As CLS_ProjectInfo

        Dim _Result As CLS_ProjectInfo = Nothing

        Try

            Select Case ActiveService

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Com_Mx

                    Using service As New MinetraLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            ' Timeout is in milliseconds, so this request is abandoned after 300
                            ' ms. This is the only call in the class that changes the client's
                            ' default of 100,000 ms.
                            .Timeout = 300

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            ' The inner, dotted GetProject is the remote call. The outer one binds
                            ' to the mapping overload because its argument is the wire object, so
                            ' a Nothing reply becomes Nothing and never reaches a member access.
                            _Result = GetProject(.GetProject(ProjectId))

                        End With

                    End Using

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Mx

                    Using service As New MinetraMxLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraMxLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            ' The same 300 ms limit applies on this endpoint. A slower reply
                            ' throws inside the Try and is thrown again with this method's prefix,
                            ' so a slow service looks to the caller like any other failure.
                            .Timeout = 300

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            _Result = GetProject(.GetProject(ProjectId))

                        End With

                    End Using

                Case Else

            End Select
        Catch ex As Exception
            Dim erStr = String.Format("No es posible obtener el proyecto seleccionado: {0}", ex.Message)

            Console.WriteLine(erStr)
            Throw New Exception(erStr)
        End Try

        Return _Result

    End Function

    ''' <summary>
    ''' Looks up a project by serial key and project code through the service's GetProjectByCode.
    ''' The result is Nothing when the service returns none.
    ''' </summary>
    Public Function GetProject(SerialKey As String, ProjectCode As String) As CLS_ProjectInfo

        Dim _Result As CLS_ProjectInfo = Nothing

        Try
            Select Case ActiveService

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Com_Mx

                    Using service As New MinetraLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            ' The remote method is GetProjectByCode. Its reply goes through the
                            ' same late-bound mapper as GetProject(Integer), but Timeout is not
                            ' changed here, so the client's default wait applies.
                            _Result = GetProject(.GetProjectByCode(SerialKey, ProjectCode))
                        End With

                    End Using

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Mx

                    Using service As New MinetraMxLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraMxLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            _Result = GetProject(.GetProjectByCode(SerialKey, ProjectCode))
                        End With

                    End Using

                Case Else

            End Select
        Catch ex As Exception
            Dim erStr = String.Format("No es posible eliminar el proyecto seleccionado: {0}", ex.Message)

            Console.WriteLine(erStr)
            Throw New Exception(erStr)
        End Try

        Return _Result

    End Function

#End Region

#Region "Validación de acceso al sistema"

    ''' <summary>
    ''' Throws for a missing license, a disabled license or any expiration message, and otherwise
    ''' returns True. It never returns False. It makes a remote call, so ActiveService must be set
    ''' beforehand.
    ''' </summary>
    Public Function ValidateLicense(LicenseInfo As CLS_LicenseInfo) As Boolean

        If LicenseInfo IsNot Nothing Then

            ' Status is checked locally before any remote call, so a disabled license throws
            ' without contacting the service. Only Disabled is tested here, and any other status
            ' value continues to the expiration check.
            If LicenseInfo.Status = CLS_LicenseInfo.eStatus.Disabled Then
                Throw New Exception("Licencia deshabilitada. Contacte con el fabricante para mayores informes.")
            End If

            ' A non-empty message means the service reported a problem, and its text becomes the
            ' exception message unchanged.
            Dim _Mensaje As String = VerifyLicenseExpiration(LicenseInfo.SerialKey)
            If Not String.IsNullOrEmpty(_Mensaje) Then Throw New Exception(_Mensaje)

            Return True

        Else
            Throw New Exception("El número de serie o la clave de licencia no son reconocidos.")
        End If

    End Function

    ''' <summary>
    ''' Drops the project's three databases and then deletes its record on the service. The result
    ''' is False, with no calls made, when the argument is Nothing or its Id is 0 or less.
    ''' </summary>
    Public Function DeleteProject(ProjectInfo As CLS_ProjectInfo) As Boolean

        Try


            ' Id must be positive. The same local Id is passed to GetProjectDatabaseUse and to
            ' DeleteProject(Integer), so a project whose Id does not match the service's record
            ' affects whichever record has that id.
            If ProjectInfo IsNot Nothing AndAlso ProjectInfo.Id > 0 Then

                Dim _PasswordServer As String = ProjectInfo.PasswordDatabase
                Dim _EstuderServer As String = ProjectInfo.EstuderDatabase
                Dim _EbookServer As String = ProjectInfo.EbookDatabase

                Dim _ProyectoPadre As Integer = 0

                ' If this lookup throws, _ProyectoPadre stays 0, and the databases are dropped as
                ' if no other use existed.
                Try
                    _ProyectoPadre = GetProjectDatabaseUse(ProjectInfo.Id)
                Catch

                End Try

                ' A positive use count leaves all three databases in place. The service record is
                ' deleted in either case.
                If _ProyectoPadre <= 0 Then

                    Try
                        ' Each drop has its own swallowed Try. A failure on one server does not
                        ' stop the other drops or the record deletion, and it is never reported.
                        PROCNASA.DataAccess.SqlHelper.DropDatabase(ProjectInfo.PasswordServer,
                                                                   ProjectInfo.PasswordUser,
                                                                   ProjectInfo.PasswordPassword,
                                                                   ProjectInfo.PasswordDatabase)
                    Catch

                    End Try

                    ' Uses the Estuder connection fields. Each DropDatabase call receives the
                    ' server, user, password and database name in that order, taken from the same
                    ' CLS_ProjectInfo that GetProject filled.
                    Try
                        PROCNASA.DataAccess.SqlHelper.DropDatabase(ProjectInfo.EstuderServer,
                                                                   ProjectInfo.EstuderUser,
                                                                   ProjectInfo.EstuderPassword,
                                                                   ProjectInfo.EstuderDatabase)
                    Catch

                    End Try


                    Try
                        PROCNASA.DataAccess.SqlHelper.DropDatabase(ProjectInfo.EbookServer,
                                                                   ProjectInfo.EbookUser,
                                                                   ProjectInfo.EbookPassword,
                                                                   ProjectInfo.EbookDatabase)
                    Catch

                    End Try

                End If

                ' Its Boolean result is not checked. True is returned whenever this call does not
                ' throw, and a throw is wrapped by the outer Catch.
                DeleteProject(ProjectInfo.Id)

                Return True

            Else
                Return False
            End If

        Catch ex As Exception

            Dim erStr = String.Format("No es posible eliminar el proyecto seleccionado: {0}", ex.Message)

            Console.WriteLine(erStr)
            Throw New Exception(erStr)

        End Try

    End Function

    'Métodos de satelite SQL
    '------------------------------------------------------------------------------


    Public Function RegisterSatellite(ProjectId As Decimal, ProgramName As String) As Int64

        ' RegisterSatellite has no Try, so service and network exceptions reach the caller
        ' unwrapped, unlike the methods above. The result is 0 when no endpoint is selected.
        Dim _Result As Int64

        ' ProjectId is a Decimal here, while most other methods take an Integer project id. It is
        ' passed to the generated client as given.
        Select Case ActiveService

            Case CLS_LicenseServiceProxy.eActiveService.Minetra_Com_Mx

                ' Created outside any Try, so a failure in the constructor or in the request
                ' reaches the caller as its original exception type, with no prefix and no console
                ' output.
                Using service As New MinetraLicenseService.Service()
                    With service
                        .AuthSoapHdValue = New MinetraLicenseService.AuthSoapHd With _
                                           {
                                               .UserName = m_UserName,
                                               .Password = m_Password
                                           }

                        If Not Proxy Is Nothing Then
                            .Proxy = Proxy
                        End If

                        ' The Int64 reply is returned unchanged. This side does not interpret its
                        ' meaning.
                        _Result = .RegisterSatellite(ProjectId, ProgramName)
                    End With
                End Using

            Case CLS_LicenseServiceProxy.eActiveService.Minetra_Mx

                Using service As New MinetraMxLicenseService.Service()
                    With service
                        .AuthSoapHdValue = New MinetraMxLicenseService.AuthSoapHd With _
                                           {
                                               .UserName = m_UserName,
                                               .Password = m_Password
                                           }

                        If Not Proxy Is Nothing Then
                            .Proxy = Proxy
                        End If

                        _Result = .RegisterSatellite(ProjectId, ProgramName)
                    End With
                End Using

        End Select

        Return _Result

    End Function

    ''' <summary>
    ''' No Try here either: failures propagate unwrapped. The result is False when no endpoint is
    ''' selected.
    ''' </summary>
    Public Function UnregisterSatellite(ProjectId As Decimal, ProgramName As String) As Boolean

        Dim _Result As Boolean

        Select Case ActiveService

            Case CLS_LicenseServiceProxy.eActiveService.Minetra_Com_Mx

                Using service As New MinetraLicenseService.Service()
                    With service
                        .AuthSoapHdValue = New MinetraLicenseService.AuthSoapHd With _
                                           {
                                               .UserName = m_UserName,
                                               .Password = m_Password
                                           }

                        If Not Proxy Is Nothing Then
                            .Proxy = Proxy
                        End If

                        ' Sends the same ProjectId and ProgramName pair that RegisterSatellite
                        ' takes. The service's Boolean is returned as is.
                        _Result = .UnregisterSatellite(ProjectId, ProgramName)
                    End With
                End Using

            Case CLS_LicenseServiceProxy.eActiveService.Minetra_Mx

                Using service As New MinetraMxLicenseService.Service()
                    With service
                        .AuthSoapHdValue = New MinetraMxLicenseService.AuthSoapHd With _
                                           {
                                               .UserName = m_UserName,
                                               .Password = m_Password
                                           }

                        If Not Proxy Is Nothing Then
                            .Proxy = Proxy
                        End If

                        _Result = .UnregisterSatellite(ProjectId, ProgramName)
                    End With
                End Using

        End Select

        Return _Result

    End Function

    ''' <summary>
    ''' No Try: failures propagate unwrapped. The result is Nothing when no endpoint is selected.
    ''' </summary>
    Public Function GetSatelliteSerialKey(ProgramCode As String, SerialKey As String) As CLS_SatelliteSerialKeyInfo

        Dim _Result As CLS_SatelliteSerialKeyInfo = Nothing

        Select Case ActiveService

            Case CLS_LicenseServiceProxy.eActiveService.Minetra_Com_Mx

                Using service As New MinetraLicenseService.Service()
                    With service
                        .AuthSoapHdValue = New MinetraLicenseService.AuthSoapHd With _
                                           {
                                               .UserName = m_UserName,
                                               .Password = m_Password
                                           }

                        If Not Proxy Is Nothing Then
                            .Proxy = Proxy
                        End If

                        ' A Nothing reply throws NullReferenceException on the first member access
                        ' below. SaleCode and SaleQuantity are not copied here, although
                        ' GetProjectSerialKey copies them.
                        Dim _Key As MinetraLicenseService.CLS_SatelliteSerialKeyInfo = .GetSatelliteSerialKey(ProgramCode, SerialKey)

                        ' Five fields are copied from a typed local, so renaming a member in the
                        ' generated type breaks the build. This differs from the late-bound
                        ' project and license mappers, which fail only at run time.
                        _Result = New CLS_SatelliteSerialKeyInfo With
                        {
                            .CreationDate = _Key.CreationDate,
                            .ExpirationDate = _Key.ExpirationDate,
                            .IsActive = _Key.IsActive,
                            .ProgramCode = _Key.ProgramCode,
                            .SerialKey = _Key.SerialKey
                        }
                    End With
                End Using

            Case CLS_LicenseServiceProxy.eActiveService.Minetra_Mx

                Using service As New MinetraMxLicenseService.Service()
                    With service
                        .AuthSoapHdValue = New MinetraMxLicenseService.AuthSoapHd With _
                                           {
                                               .UserName = m_UserName,
                                               .Password = m_Password
                                           }

                        If Not Proxy Is Nothing Then
                            .Proxy = Proxy
                        End If

                        ' Typed with the second namespace's class. The mapping that follows copies
                        ' the first branch field for field, and a Nothing reply throws in the same
                        ' way.
                        Dim _Key As MinetraMxLicenseService.CLS_SatelliteSerialKeyInfo = .GetSatelliteSerialKey(ProgramCode, SerialKey)

                        _Result = New CLS_SatelliteSerialKeyInfo With
                        {
                            .CreationDate = _Key.CreationDate,
                            .ExpirationDate = _Key.ExpirationDate,
                            .IsActive = _Key.IsActive,
                            .ProgramCode = _Key.ProgramCode,
                            .SerialKey = _Key.SerialKey
                        }
                    End With
                End Using

        End Select

        Return _Result

    End Function

    ''' <summary>
    ''' Passes the service's answer through unchanged, and the result is Nothing when no endpoint is
    ''' selected. Failures are wrapped with the same prefix as the expiration checks.
    ''' </summary>
    Public Function SatelliteSerialIsValidForRegister(ProgramName As String, SerialKey As String) As String

        Dim _Result As String = Nothing

        Try
            Select Case ActiveService

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Com_Mx

                    Using service As New MinetraLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            ' ProgramName and SerialKey are sent as separate arguments. They are
                            ' not joined into one key as VerifyLicenseExpiration(ProgramCode,
                            ' SerialKey) does, so the two methods are not interchangeable even
                            ' though their failures share a prefix.
                            _Result = .SatelliteSerialIsValidForRegister(ProgramName, SerialKey)
                        End With

                    End Using

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Mx

                    Using service As New MinetraMxLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraMxLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            _Result = .SatelliteSerialIsValidForRegister(ProgramName, SerialKey)
                        End With

                    End Using

                Case Else

            End Select
        Catch ex As Exception

            Dim erStr = String.Format("No es posible verificar la experiación de licencia: {0}", ex.Message)

            Console.WriteLine(erStr)
            Throw New Exception(erStr)
        End Try

        Return _Result

    End Function

    ''' <summary>
    ''' Registers a satellite serial against a project and returns the service's Boolean. The result
    ''' is False when no endpoint is selected.
    ''' </summary>
    Public Function RegisterSatelliteSerialKey(ProjectId As Integer, ProgramName As String, SerialKey As String) As Boolean

        ' Set to False explicitly, which is the value returned with Ninguno. ProjectId here is an
        ' Integer, while RegisterSatellite takes a Decimal.
        Dim _Result As Boolean = False

        Try
            Select Case ActiveService

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Com_Mx

                    Using service As New MinetraLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            _Result = .RegisterSatelliteSerialKey(ProjectId, ProgramName, SerialKey)
                        End With

                    End Using

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Mx

                    Using service As New MinetraMxLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraMxLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            _Result = .RegisterSatelliteSerialKey(ProjectId, ProgramName, SerialKey)
                        End With

                    End Using

                Case Else

            End Select
        Catch ex As Exception

            Dim erStr = String.Format("No es posible verificar la experiación de licencia: {0}", ex.Message)

            Console.WriteLine(erStr)
            Throw New Exception(erStr)
        End Try

        Return _Result

    End Function

    ''' <summary>
    ''' Returns an empty list, not Nothing, when a selected endpoint has no keys for the project.
    ''' Nothing is returned only when no endpoint is selected. There is no Try, so failures
    ''' propagate unwrapped.
    ''' </summary>
    Public Function GetProjectSerialKey(ProjectId As Integer) As List(Of CLS_SatelliteSerialKeyInfo)

        ' Stays Nothing only when no Case matches. Each endpoint branch replaces it with a new
        ' list before the reply is checked, so a selected endpoint never returns Nothing.
        Dim _Result As List(Of CLS_SatelliteSerialKeyInfo) = Nothing

        Select Case ActiveService

            Case CLS_LicenseServiceProxy.eActiveService.Minetra_Com_Mx

                Using service As New MinetraLicenseService.Service()
                    With service
                        .AuthSoapHdValue = New MinetraLicenseService.AuthSoapHd With _
                                           {
                                               .UserName = m_UserName,
                                               .Password = m_Password
                                           }

                        If Not Proxy Is Nothing Then
                            .Proxy = Proxy
                        End If

                        ' A Nothing reply and a zero-length array both leave the new list empty.
                        ' Each element is copied field by field, including SaleCode and
                        ' SaleQuantity, which GetSatelliteSerialKey does not copy.
                        Dim _Proyectos As MinetraLicenseService.CLS_SatelliteSerialKeyInfo() = .GetProjectSerialKey(ProjectId)

                        ' Declared outside the loop, so the For Each below reuses this variable as
                        ' its loop variable instead of declaring a new one.
                        Dim _Proyecto As MinetraLicenseService.CLS_SatelliteSerialKeyInfo

                        _Result = New List(Of CLS_SatelliteSerialKeyInfo)

                        ' AndAlso reads Length only after the IsNot Nothing test has passed, so a
                        ' Nothing reply does not throw here and simply leaves the list empty.
                        If _Proyectos IsNot Nothing AndAlso _Proyectos.Length > 0 Then

                            For Each _Proyecto In _Proyectos
                                ' An element of Nothing inside the array throws
                                ' NullReferenceException on the first member read. With no Try in
                                ' this method, the exception reaches the caller unwrapped.
                                _Result.Add(New CLS_SatelliteSerialKeyInfo With
                                {
                                    .CreationDate = _Proyecto.CreationDate,
                                    .ExpirationDate = _Proyecto.ExpirationDate,
                                    .IsActive = _Proyecto.IsActive,
                                    .ProgramCode = _Proyecto.ProgramCode,
                                    .SerialKey = _Proyecto.SerialKey,
                                    .SaleCode = _Proyecto.SaleCode,
                                    .SaleQuantity = _Proyecto.SaleQuantity
                                    }
                                )
                            Next

                        End If

                    End With
                End Using

            Case CLS_LicenseServiceProxy.eActiveService.Minetra_Mx

                Using service As New MinetraMxLicenseService.Service()

                    With service
                        .AuthSoapHdValue = New MinetraMxLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                        If Not Proxy Is Nothing Then
                            .Proxy = Proxy
                        End If

                        Dim _Proyectos As MinetraMxLicenseService.CLS_SatelliteSerialKeyInfo() = .GetProjectSerialKey(ProjectId)

                        Dim _Proyecto As MinetraMxLicenseService.CLS_SatelliteSerialKeyInfo

                        _Result = New List(Of CLS_SatelliteSerialKeyInfo)

                        If _Proyectos IsNot Nothing AndAlso _Proyectos.Length > 0 Then

                            For Each _Proyecto In _Proyectos
                                _Result.Add(New CLS_SatelliteSerialKeyInfo With
                               {
                                   .CreationDate = _Proyecto.CreationDate,
                                   .ExpirationDate = _Proyecto.ExpirationDate,
                                   .IsActive = _Proyecto.IsActive,
                                   .ProgramCode = _Proyecto.ProgramCode,
                                   .SerialKey = _Proyecto.SerialKey,
                                   .SaleCode = _Proyecto.SaleCode,
                                   .SaleQuantity = _Proyecto.SaleQuantity
                               }
                               )
                            Next

                        End If

                    End With

                End Using

        End Select

        Return _Result

    End Function

    ''' <summary>
    ''' Same contract as GetProjectSerialKey: an empty list when the selected endpoint returns none,
    ''' Nothing with Ninguno, and failures unwrapped.
    ''' </summary>
    Public Function GetTrainingSatellites() As List(Of CLS_TrainingSatelliteInfo)

        Dim _Result As List(Of CLS_TrainingSatelliteInfo) = Nothing

        Select Case ActiveService

            Case CLS_LicenseServiceProxy.eActiveService.Minetra_Com_Mx

                Using service As New MinetraLicenseService.Service()
                    With service
                        .AuthSoapHdValue = New MinetraLicenseService.AuthSoapHd With _
                                           {
                                               .UserName = m_UserName,
                                               .Password = m_Password
                                           }

                        If Not Proxy Is Nothing Then
                            .Proxy = Proxy
                        End If

                        ' The wire element type is CLS_SatelliteInfo, mapped into the local
                        ' CLS_TrainingSatelliteInfo. All six fields are copied under their own
                        ' names, none are renamed, and the typed local makes any member change a
                        ' build error.
                        Dim _Proyectos As MinetraLicenseService.CLS_SatelliteInfo() = .GetTrainingSatellites()

                        Dim _Proyecto As MinetraLicenseService.CLS_SatelliteInfo

                        ' Created before the reply is tested, so a selected endpoint always
                        ' returns a list. That list is empty when the reply is Nothing or has no
                        ' elements.
                        _Result = New List(Of CLS_TrainingSatelliteInfo)

                        If _Proyectos IsNot Nothing AndAlso _Proyectos.Length > 0 Then

                            For Each _Proyecto In _Proyectos
                                _Result.Add(New CLS_TrainingSatelliteInfo With
                                {
                                    .CreationDate = _Proyecto.CreationDate,
                                    .Description = _Proyecto.Description,
                                    .ProgramCode = _Proyecto.ProgramCode,
                                    .TrainingProject = _Proyecto.TrainingProject,
                                    .TrainingProjectVersion = _Proyecto.TrainingProjectVersion,
                                    .UrlTrainingVideo = _Proyecto.UrlTrainingVideo
                                    }
                                )
                            Next

                        End If

                    End With
                End Using

            Case CLS_LicenseServiceProxy.eActiveService.Minetra_Mx

                Using service As New MinetraMxLicenseService.Service()

                    With service
                        .AuthSoapHdValue = New MinetraMxLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                        If Not Proxy Is Nothing Then
                            .Proxy = Proxy
                        End If

                        Dim _Proyectos As MinetraMxLicenseService.CLS_SatelliteInfo() = .GetTrainingSatellites()

                        Dim _Proyecto As MinetraMxLicenseService.CLS_SatelliteInfo

                        _Result = New List(Of CLS_TrainingSatelliteInfo)

                        If _Proyectos IsNot Nothing AndAlso _Proyectos.Length > 0 Then

                            For Each _Proyecto In _Proyectos
                                _Result.Add(New CLS_TrainingSatelliteInfo With
                                {
                                    .CreationDate = _Proyecto.CreationDate,
                                    .Description = _Proyecto.Description,
                                    .ProgramCode = _Proyecto.ProgramCode,
                                    .TrainingProject = _Proyecto.TrainingProject,
                                    .TrainingProjectVersion = _Proyecto.TrainingProjectVersion,
                                    .UrlTrainingVideo = _Proyecto.UrlTrainingVideo
                                    }
                                )
                            Next

                        End If

                    End With

                End Using

        End Select

        Return _Result

    End Function

    ''' <summary>
    ''' Returns the service's Integer result and 0 when no endpoint is selected. There is no Try, so
    ''' failures propagate unwrapped.
    ''' </summary>
    Public Function CreateTrainingProject(TrainingProjectId As Integer, SerialKey As String) As Integer

        Dim _Result As Integer

        Select Case ActiveService

            Case CLS_LicenseServiceProxy.eActiveService.Minetra_Com_Mx

                Using service As New MinetraLicenseService.Service()
                    With service
                        .AuthSoapHdValue = New MinetraLicenseService.AuthSoapHd With _
                                           {
                                               .UserName = m_UserName,
                                               .Password = m_Password
                                           }

                        If Not Proxy Is Nothing Then
                            .Proxy = Proxy
                        End If

                        ' TrainingProjectId and SerialKey are forwarded unchanged, and the Integer
                        ' reply becomes the result. Failures are not wrapped, because this method
                        ' has no Try.
                        _Result = .CreateTrainingProject(TrainingProjectId, SerialKey)

                    End With
                End Using

            Case CLS_LicenseServiceProxy.eActiveService.Minetra_Mx

                Using service As New MinetraMxLicenseService.Service()

                    With service
                        .AuthSoapHdValue = New MinetraMxLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                        If Not Proxy Is Nothing Then
                            .Proxy = Proxy
                        End If

                        _Result = .CreateTrainingProject(TrainingProjectId, SerialKey)


                    End With

                End Using

        End Select

        Return _Result

    End Function

#End Region

#Region "Nuevo proxy 2023"

    ''' <summary>
    ''' Asks the service whether the given RFC exists and returns its Integer reply. The result is 0
    ''' when no endpoint is selected, and failures are wrapped with a prefix in the same way as in
    ''' the other checked methods.
    ''' </summary>
    Public Function ExistsRFC(ByVal RFC As String) As Integer

        Dim _Result As Integer

        Try
            Select Case ActiveService

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Com_Mx

                    Using service As New MinetraLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            ' The RFC is forwarded exactly as given, without trimming or any
                            ' format check on this side.
                            _Result = .ExistsRFC(RFC)
                        End With

                    End Using

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Mx

                    Using service As New MinetraMxLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraMxLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If


                            Return 0

                        End With

                    End Using

                Case Else

            End Select
        Catch ex As Exception
            Dim erStr = String.Format("No es posible verificar si es posible crear un nuevo proyecto.: {0}", ex.Message)

            Console.WriteLine(erStr)
            Throw New Exception(erStr)
        End Try

        Return _Result

    End Function

    ''' <summary>
    ''' Returns the reply as a new List(Of String) when the first endpoint is active. With Ninguno
    ''' the method falls through to the Return Nothing at its end.
    ''' </summary>
    Public Function ListasRFC(ByVal RFC As String) As List(Of String)

        Try
            Select Case ActiveService

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Com_Mx

                    Using service As New MinetraLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If

                            ' ToList copies the generated array, so the caller can change the
                            ' returned list without affecting the array the client returned.
                            ' Because this Return sits inside Using, the client is disposed after
                            ' the list is built and before the caller receives it.
                            Return .ListasRFC(RFC).ToList

                        End With

                    End Using

                Case CLS_LicenseServiceProxy.eActiveService.Minetra_Mx

                    Using service As New MinetraMxLicenseService.Service()

                        With service
                            .AuthSoapHdValue = New MinetraMxLicenseService.AuthSoapHd With _
                                               {
                                                   .UserName = m_UserName,
                                                   .Password = m_Password
                                               }

                            If Not Proxy Is Nothing Then
                                .Proxy = Proxy
                            End If


                            Return Nothing


                        End With

                    End Using

                Case Else

            End Select
        Catch ex As Exception
            Dim erStr = String.Format("No es posible verificar si es posible crear un nuevo proyecto.: {0}", ex.Message)

            Console.WriteLine(erStr)
            Throw New Exception(erStr)
        End Try

        ' Reached only with Ninguno, because each Case returns from inside its Using.
        Return Nothing

    End Function




#End Region


End Class
End Namespace
