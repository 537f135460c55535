Imports System.Web.Services.Protocols
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects

''' <summary>
''' The licence client against the licence stand-in (which refuses every licence call), the local
''' satellite registry and the product version record.
''' </summary>
Public Class LicensingTests
    Implements IClassFixture(Of VendorServicesHost)

    ''' <summary>
    ''' The shared host. It is kept so that a test can repoint the licence endpoint after the
    ''' constructor's default setup, as the endpoint-fallback test does.
    ''' </summary>
    Private ReadOnly mServices As VendorServicesHost

    ''' <summary>
    ''' xUnit builds a new instance of the test class for each test, so this constructor runs before
    ''' every test. Calling Use here puts the host back on its default endpoints, which undoes any
    ''' UseNone or repointed path left by an earlier test.
    ''' </summary>
    Public Sub New(Services As VendorServicesHost)
        mServices = Services
        Services.Use()
    End Sub

    ''' <summary>
    ''' Checks a refusal in two parts: the message must start with the wrapper's prefix, and the
    ''' service's "Operación X rechazada" text may appear anywhere after it. The prefix can repeat
    ''' the wrapper text when the refusal passes through two wrappers.
    ''' </summary>
    Private Shared Sub AssertRefused(Prefix As String, Operation As String, ex As Exception)
        Assert.StartsWith(Prefix, ex.Message)
        Assert.Contains(String.Format("Operación {0} rechazada", Operation), ex.Message)
    End Sub

    <Fact>
    Public Sub FindsTheFirstEndpointThatAnswers()
        ' With the default endpoints, the first endpoint answers HelloWorld, so the probe settles
        ' on Minetra_Com_Mx.
        Dim proxy As New CLS_LicenseServiceProxy
        Assert.Equal("Hello World", proxy.HelloWorld())
        Assert.Equal(CLS_LicenseServiceProxy.eActiveService.Minetra_Com_Mx, proxy.LicenseServiceActive())

        ' The licence path now points at "Missing", so the first endpoint no longer answers. The
        ' new proxy's probe falls through to Minetra_Mx, and ActiveService reports the same choice
        ' afterwards.
        mServices.Use(LicenseServicePath:="Missing")
        proxy = New CLS_LicenseServiceProxy
        Assert.Equal("Hello World", proxy.HelloWorld())
        Assert.Equal(CLS_LicenseServiceProxy.eActiveService.Minetra_Mx, proxy.LicenseServiceActive())
        Assert.Equal(CLS_LicenseServiceProxy.eActiveService.Minetra_Mx, proxy.ActiveService)
        ' The tax-id lookups exist on the first endpoint only.
        Assert.Equal(0, proxy.ExistsRFC("XAXX010101000"))
        ' On the second endpoint, the tax-id lookups give defaults without throwing: 0 from
        ' ExistsRFC and Nothing from ListasRFC.
        Assert.Null(proxy.ListasRFC("XAXX010101000"))
    End Sub

    <Fact>
    Public Sub EveryOtherCallIsRefusedAsTheCodeWrapsIt()
        Dim proxy As New CLS_LicenseServiceProxy
        ' The endpoints are probed before the calls below, as in every test here that expects the
        ' service to refuse.
        proxy.LicenseServiceActive()
        Dim project As New CLS_ProjectInfo With {.Id = 5, .ProjectKey = "P1"}
        Const Connection = "No es posible establecer una conexión con el servicio de licenciamiento: "
        Const Create = "No es posible crear un proyecto en el servidor de licencias: "
        Const Expiry = "No es posible verificar la experiación de licencia: "
        Const NewProject = "No es posible verificar si es posible crear un nuevo proyecto.: "
        Const Delete = "No es posible eliminar el proyecto seleccionado: "
        ' Each tuple holds three things: the prefix the proxy puts in front of the fault, the
        ' operation name the service reports, and the call itself. The operation name is the
        ' service's name, not the proxy method's. For example, GetProjectDatabaseUse is refused as
        ' GetDatabaseUse, and GetProject(serial, code) is refused as GetProjectByCode.
        ' CreateProject expects its prefix twice. GetLicense has its own literal because its
        ' prefix text differs from the Expiry constant.
        Dim wrapped As New List(Of Tuple(Of String, String, Action)) From {
            Tuple.Create(Of String, String, Action)(Connection, "GetLicenseOwner", Sub() proxy.GetLicenseOwner(1)),
            Tuple.Create(Of String, String, Action)(Create & Create, "CreateProject", Sub() proxy.CreateProject(project)),
            Tuple.Create(Of String, String, Action)(Create, "UpdateProjectVersion", Sub() proxy.UpdateProjectVersion(5, "1.0")),
            Tuple.Create(Of String, String, Action)(Create, "GetProjects", Sub() proxy.GetProjects("SERIAL")),
            Tuple.Create(Of String, String, Action)("No es posible verificar la expiración de licencia: ", "GetLicense", Sub() proxy.GetLicense("SERIAL")),
            Tuple.Create(Of String, String, Action)(NewProject, "CanCreateNewProject", Sub() proxy.CanCreateNewProject("SERIAL")),
            Tuple.Create(Of String, String, Action)(Expiry, "VerifyLicenseExpiration", Sub() proxy.VerifyLicenseExpiration("SERIAL")),
            Tuple.Create(Of String, String, Action)(Expiry, "VerifyLicenseExpiration", Sub() proxy.VerifyLicenseExpiration("SAT1", "SERIAL")),
            Tuple.Create(Of String, String, Action)("No es posible regisitar la información de seguridad: ", "SaveSecurityInfo", Sub() proxy.SaveSecurityInfo(1, "1234", "a@b.mx", "", "")),
            Tuple.Create(Of String, String, Action)("No es posible recuperar el código de seguridad: ", "RecoverSecurityCode", Sub() proxy.RecoverSecurityCode(1)),
            Tuple.Create(Of String, String, Action)("No es posible obtener la información de conexión: ", "GetMinetraConnectionInfo", Sub() proxy.GetMinetraConnectionInfo()),
            Tuple.Create(Of String, String, Action)("No es posible obtener el número de sub-proyectos activos: ", "GetDatabaseUse", Sub() proxy.GetProjectDatabaseUse(5)),
            Tuple.Create(Of String, String, Action)(Delete, "DeleteProject", Sub() proxy.DeleteProject(5)),
            Tuple.Create(Of String, String, Action)("No es posible obtener el proyecto seleccionado: ", "GetProject", Sub() proxy.GetProject(5)),
            Tuple.Create(Of String, String, Action)(Delete, "GetProjectByCode", Sub() proxy.GetProject("SERIAL", "P1")),
            Tuple.Create(Of String, String, Action)(Expiry, "SatelliteSerialIsValidForRegister", Sub() proxy.SatelliteSerialIsValidForRegister("SAT1", "SERIAL")),
            Tuple.Create(Of String, String, Action)(Expiry, "RegisterSatelliteSerialKey", Sub() proxy.RegisterSatelliteSerialKey(5, "SAT1", "SERIAL")),
            Tuple.Create(Of String, String, Action)(NewProject, "ExistsRFC", Sub() proxy.ExistsRFC("XAXX010101000")),
            Tuple.Create(Of String, String, Action)(NewProject, "ListasRFC", Sub() proxy.ListasRFC("XAXX010101000"))
        }
        ' Assert.Throws(Of Exception) demands exactly System.Exception, not a subclass. So each of
        ' these calls must turn the service's SoapException into a plain Exception that carries
        ' its own prefix.
        For Each c In wrapped
            AssertRefused(c.Item1, c.Item2, Assert.Throws(Of Exception)(c.Item3))
        Next

        ' The satellite and training calls have no Try: the service's fault reaches the caller as it is.
        Dim unwrapped As New Dictionary(Of String, Action) From {
            {"RegisterSatellite", Sub() proxy.RegisterSatellite(5D, "SAT1")},
            {"UnregisterSatellite", Sub() proxy.UnregisterSatellite(5D, "SAT1")},
            {"GetSatelliteSerialKey", Sub() proxy.GetSatelliteSerialKey("SAT1", "SERIAL")},
            {"GetProjectSerialKey", Sub() proxy.GetProjectSerialKey(5)},
            {"GetTrainingSatellites", Sub() proxy.GetTrainingSatellites()},
            {"CreateTrainingProject", Sub() proxy.CreateTrainingProject(1, "SERIAL")}
        }
        ' Here the exact type must be SoapException. The prefix "Operación" means the message
        ' begins with the service's own refusal text, with nothing put in front.
        For Each c In unwrapped
            AssertRefused("Operación", c.Key, Assert.Throws(Of SoapException)(c.Value))
        Next
    End Sub

    <Fact>
    Public Sub ValidateLicenseRefuses()
        Dim proxy As New CLS_LicenseServiceProxy
        proxy.LicenseServiceActive()
        ' ValidateLicense checks the argument itself before it asks the service anything. Nothing
        ' counts as an unrecognised licence, and Disabled status gets its own message.
        Assert.Equal("El número de serie o la clave de licencia no son reconocidos.", Assert.Throws(Of Exception)(Sub() proxy.ValidateLicense(Nothing)).Message)
        Assert.Equal("Licencia deshabilitada. Contacte con el fabricante para mayores informes.",
                     Assert.Throws(Of Exception)(Sub() proxy.ValidateLicense(New CLS_LicenseInfo With {.Status = CLS_LicenseInfo.eStatus.Disabled})).Message)
        ' A licence with a serial key and the default status passes the local checks. It goes on
        ' to VerifyLicenseExpiration, whose refusal comes back under that call's expiry prefix.
        AssertRefused("No es posible verificar la experiación de licencia: ", "VerifyLicenseExpiration",
                      Assert.Throws(Of Exception)(Sub() proxy.ValidateLicense(New CLS_LicenseInfo With {.SerialKey = "SERIAL"})))
    End Sub

    <Fact>
    Public Sub DeletingAProjectDropsItsDatabasesBeforeTheRefusedDelete()
        ' A unique temp folder keeps the catalogs of this run apart from those of any other run.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "lmc-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        ' The old folder is saved so that the Finally can restore it for the tests that follow.
        Dim previous As String = SqlHelper.CatalogFolder
        SqlHelper.CatalogFolder = folder
        Try
            Dim project As New CLS_ProjectInfo With {.Id = 5, .PasswordServer = "srv", .PasswordDatabase = "Password5", .EstuderServer = "srv", .EstuderDatabase = "Estuder5", .EbookServer = "srv", .EbookDatabase = "Ebook5"}
            For Each catalog In {"Password5", "Estuder5", "Ebook5"}
                ' One table is created in each catalog the project names, so all three databases
                ' exist before the delete.
                SqlHelper.ExecuteNonQuery("CREATE TABLE T (A int)", "Server=srv;Initial Catalog=" & catalog)
            Next
            Dim proxy As New CLS_LicenseServiceProxy
            proxy.LicenseServiceActive()
            ' A project with only default fields makes DeleteProject return False without
            ' throwing.
            Assert.False(proxy.DeleteProject(New CLS_ProjectInfo))
            Dim ex = Assert.Throws(Of Exception)(Sub() proxy.DeleteProject(project))
            ' The refusal is wrapped twice, so the delete prefix appears twice before the
            ' operation text.
            AssertRefused("No es posible eliminar el proyecto seleccionado: No es posible eliminar el proyecto seleccionado: ", "DeleteProject", ex)
            ' The folder is empty even though the service refused, so all three catalogs were
            ' dropped before the refused service call was made.
            Assert.Empty(Directory.GetFiles(folder))
        Finally
            SqlHelper.CatalogFolder = previous
            ' Recursive, so the folder goes even if a catalog file was left behind.
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub MapsAWireProjectBackUnderTheLocalNames()
        ' This is the service's own project type, whose field names differ from the local ones,
        ' such as EstuderDatabsase, LicenseId and ProductVersion.
        Dim wire As New MinetraLicenseService.CLS_ProjectInfo With {.Id = 3, .LicenseId = 4, .SerialKey = "SERIAL", .ProjectCode = "P1", .ProductVersion = "5.0", .EstuderDatabsase = "Estuder3"}
        Dim project As CLS_ProjectInfo = New CLS_LicenseServiceProxy().GetProject(wire)
        ' Turning every field into a string lets one array assertion cover both the numbers and
        ' the text. It traces the mapping LicenseId→IdSerial, SerialKey→LicenseSerial,
        ' ProjectCode→ProjectKey and ProductVersion→Exe_Version.
        Assert.Equal({"3", "4", "SERIAL", "P1", "5.0", "Estuder3"}, {CStr(project.Id), CStr(project.IdSerial), project.LicenseSerial, project.ProjectKey, project.Exe_Version, project.EstuderDatabase})
    End Sub

    <Fact>
    Public Sub WithNoServiceReachableNothingIsAskedAndDefaultsComeBack()
        ' No endpoint answers after UseNone, so the probe reports Ninguno and each call below
        ' returns its type's default instead of throwing.
        VendorServicesHost.UseNone()
        Dim proxy As New CLS_LicenseServiceProxy
        Dim project As New CLS_ProjectInfo With {.Id = 5}
        Assert.Equal("", proxy.HelloWorld())
        Assert.Equal(CLS_LicenseServiceProxy.eActiveService.Ninguno, proxy.LicenseServiceActive())
        Assert.Equal(CLS_LicenseServiceProxy.eActiveService.Ninguno, proxy.ActiveService)
        ' Assert.Equal(Of Object) compares element by element, so each of these twelve calls must
        ' return Nothing.
        Assert.Equal(Of Object)({Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing},
                     {proxy.GetLicenseOwner(1), proxy.GetProjects("SERIAL"), proxy.GetLicense("SERIAL"), proxy.VerifyLicenseExpiration("SERIAL"),
                      proxy.VerifyLicenseExpiration("SAT1", "SERIAL"), proxy.GetMinetraConnectionInfo(), proxy.GetProject(5), proxy.GetProject("SERIAL", "P1"),
                      proxy.GetSatelliteSerialKey("SAT1", "SERIAL"), proxy.SatelliteSerialIsValidForRegister("SAT1", "SERIAL"), proxy.GetProjectSerialKey(5), proxy.GetTrainingSatellites()})
        Assert.Null(proxy.ListasRFC("XAXX010101000"))
        ' The numeric calls are widened to Long so that they fit one array, and each must be 0.
        Assert.Equal(Of Long)({0, 0, 0, 0, 0}, {proxy.CreateProject(project), proxy.GetProjectDatabaseUse(5), proxy.RegisterSatellite(5D, "SAT1"), proxy.CreateTrainingProject(1, "SERIAL"), proxy.ExistsRFC("XAXX010101000")})
        ' Each of these seven Boolean calls must be False. This includes DeleteProject by id,
        ' which has no service to refuse it.
        Assert.Equal({False, False, False, False, False, False, False},
                     {proxy.UpdateProjectVersion(5, "1.0"), proxy.CanCreateNewProject("SERIAL"), proxy.SaveSecurityInfo(1, "1234", "a@b.mx", "", ""),
                      proxy.RecoverSecurityCode(1), proxy.DeleteProject(5), proxy.UnregisterSatellite(5D, "SAT1"), proxy.RegisterSatelliteSerialKey(5, "SAT1", "SERIAL")})
    End Sub

    <Fact>
    Public Sub SaveSecurityInfoChecksItsArgumentsBeforeAnyCall()
        ' No endpoint is reachable, so these messages can only come from the argument checks,
        ' which run before any call is attempted.
        VendorServicesHost.UseNone()
        Dim proxy As New CLS_LicenseServiceProxy
        Const Prefix = "No es posible regisitar la información de seguridad: "
        ' Each case breaks one argument at a time: licence id 0, then an empty code, then a
        ' Nothing address. Each message keeps the same prefix the proxy uses for a service
        ' refusal.
        Assert.Equal(Prefix & "Licencia de consutla inválida.", Assert.Throws(Of Exception)(Sub() proxy.SaveSecurityInfo(0, "1234", "a@b.mx", "", "")).Message)
        Assert.Equal(Prefix & "Requerido código de seguridad.", Assert.Throws(Of Exception)(Sub() proxy.SaveSecurityInfo(1, "", "a@b.mx", "", "")).Message)
        Assert.Equal(Prefix & "Requerido dirección de correo electrónico.", Assert.Throws(Of Exception)(Sub() proxy.SaveSecurityInfo(1, "1234", Nothing, "", "")).Message)
    End Sub

    <Fact>
    Public Sub SatelliteRegistryKeepsItsRows()
        Using db As New TestDatabase
            Dim satellites As New CLS_SatelliteBAL
            Assert.True(satellites.RegisterSatellite("SAT1", "1.0"))
            ' The optional third argument sets the expiry date. Without it, the next assertion
            ' shows the expiry defaults to today.
            Assert.True(satellites.RegisterSatellite("SAT2", "2.0", New Date(2030, 1, 31)))
            ' Without a date a satellite expires the day it is registered; codes compare case-insensitively.
            Assert.Equal(Today, satellites.GetSatellite("sat1").ExpirationDate.Date)
            Assert.Equal(New Date(2030, 1, 31), satellites.GetSatellite("SAT2").ExpirationDate)
            Assert.True(satellites.RegisterSatelliteSerialKey("SAT1", "KEY-1"))
            Assert.True(satellites.RegisterSatelliteSerialKey("SAT2", "KEY-2", New Date(2031, 1, 31)))
            Assert.Equal({"KEY-1", "KEY-2"}, {satellites.GetSatellite("SAT1").SerialKey, satellites.GetSatellite("SAT2").SerialKey})
            ' UpdateSatellite returns the number of rows it changed, which is 1 for SAT2 here.
            Assert.Equal(1, satellites.UpdateSatellite("SAT2", New Date(2032, 1, 31), Today, False))
            Assert.Equal(New Date(2032, 1, 31), satellites.GetSatellite("SAT2").ExpirationDate)
            ' After the update, GetSatellites lists only SAT1, while GetAllSatellites still lists
            ' both in code order.
            Assert.Equal({"SAT1"}, satellites.GetSatellites().Select(Function(s) s.ProgramCode))
            Assert.Equal({"SAT1", "SAT2"}, satellites.GetAllSatellites().Select(Function(s) s.ProgramCode))
            Assert.True(satellites.UnregisterSatellite("SAT1"))
            ' Once unregistered, SAT1 is not found. Registering a serial key for it then returns
            ' False rather than throwing.
            Assert.Null(satellites.GetSatellite("SAT1"))
            Assert.False(satellites.RegisterSatelliteSerialKey("SAT1", "KEY-1"))
            ' The business layer asks the licence service for the key. ThrowsAny accepts the
            ' refusal whatever its exception type, and only the operation text is checked.
            AssertRefused("", "GetSatelliteSerialKey", Assert.ThrowsAny(Of Exception)(Function() satellites.GetSatelliteSerialKey("SAT2", "KEY-2")))
        End Using
    End Sub

    <Fact>
    Public Sub ExpiredProductWarnsThreeTimesThenIsRefused()
        ' MessageBoxCloser closes and counts the message boxes that the expiry checks show.
        Using db As New TestDatabase, boxes As New MessageBoxCloser
            Dim satellites As New CLS_SatelliteBAL
            ' The expiry dates span the cases: VIGENTE is 5 days ahead, GRACIA 10 days past,
            ' VENCIDO 11 days past, and CONSERIE 30 days past but with a serial key.
            satellites.RegisterSatellite("VIGENTE", "1.0", Today.AddDays(5))
            satellites.RegisterSatellite("GRACIA", "1.0", Today.AddDays(-10))
            satellites.RegisterSatellite("CONSERIE", "1.0", Today.AddDays(-30))
            satellites.RegisterSatelliteSerialKey("CONSERIE", "KEY")
            satellites.RegisterSatellite("VENCIDO", "1.0", Today.AddDays(-11))
            ' GRACIA passes at 10 days past, while VENCIDO at 11 days past is only warned.
            ' CONSERIE passes despite 30 days past, because it has a key.
            Assert.True(satellites.VerifyProductExpiration("vigente") AndAlso satellites.VerifyProductExpiration("GRACIA") AndAlso satellites.VerifyProductExpiration("CONSERIE"))
            Dim log As New Estuder.BusinessLayer.CLS_Bitacora
            ' The first three checks on VENCIDO still return True.
            For i = 1 To 3
                Assert.True(satellites.VerifyProductExpiration("VENCIDO"))
            Next
            ' The fourth check on the same product refuses.
            Assert.False(satellites.VerifyProductExpiration("VENCIDO"))
            ' Four log entries are found for VENCIDO, one per check, counted from its expiry date
            ' up to now.
            Assert.Equal(4, log.GetBitacora(Today.AddDays(-11), Now, Estuder.EntityObjects.CLS_BitacoraInfo.eType.VencimientoProductoSNA, "Vencimiento del producto VENCIDO").Count)
            ' Only three boxes appear across the four checks.
            Assert.Equal(3, boxes.Count)
        End Using
    End Sub


    <Fact>
    Public Sub ProductVersionIsSavedAndTheRefusedLicenceUpdateSwallowed()
        Using db As New TestDatabase
            Dim product As New Estuder.BusinessLayer.CLS_ProductInfo
            ' With no product row yet, the entity that comes back has Id 0.
            Assert.Equal(0, product.GetEntityObject().Id)
            ' The console and the project code are saved first, so that the Finally can put both
            ' back.
            Dim output As New StringWriter, previous As TextWriter = Console.Out, projectCode As String = [GLOBAL].CONFIG.ProjectCode
            [GLOBAL].CONFIG.ProjectCode = "7"
            ' The console is captured because the refused licence update is written there rather
            ' than thrown.
            Console.SetOut(output)
            Try
                Dim info As New Estuder.EntityObjects.CLS_ProductInfo With {.EstuderVersion = "5.0"}
                ' The first save inserts a row and returns its new id.
                Dim id As Integer = product.Save(info)
                Assert.True(id > 0)
                info.EstuderVersion = "5.1"
                ' A second save of the same info returns 1, not the id, since it updates the
                ' existing row.
                Assert.Equal(1, product.Save(info))
                Assert.Equal("5.1", product.GetEntityObject().EstuderVersion)
                ' Save() stamps the built-in version, a hidden string.
                Assert.Equal(id, product.Save())
                ' The hidden strings are compared through the same ea.aox calls, never as
                ' literals.
                Assert.Equal(ea.aox(1960343707), product.GetEntityObject().EstuderVersion)
                Assert.Equal(ea.aox(1960342434), Assert.Throws(Of Exception)(Sub() product.Save(Nothing)).Message)
            Finally
                Console.SetOut(previous)
                [GLOBAL].CONFIG.ProjectCode = projectCode
            End Try
            ' Save still returned normally, so the UpdateProjectVersion refusal was only written
            ' out, with the create-project prefix, and never reached the caller.
            Assert.Contains("No es posible crear un proyecto en el servidor de licencias: Operación UpdateProjectVersion rechazada", output.ToString())
        End Using
    End Sub

End Class
