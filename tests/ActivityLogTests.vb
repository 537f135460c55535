Imports LORVAVEX.MINETRA.CoreFoundation.Corp.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.Classes

''' <summary>
''' Each test works inside its own TestDatabase, disposed by Using, and reads that database's
''' ConnectionString. The class fixture supplies a running VendorServicesHost, whose Url gives the
''' address the statistics are posted to.
''' </summary>
Public Class ActivityLogTests
    Implements IClassFixture(Of VendorServicesHost)

    Private Shared ReadOnly User As New CLS_USUARIO With {.ID = 5, .Login = "ana", .Iniciales = "AN"}

    Public Sub New(Services As VendorServicesHost)
        CLS_SupportServiceModel.Addresses("Support") = Services.Url & "/Statistics"
    End Sub

    ''' <summary>
    ''' Gives the ST column of every Bitacora row as a Boolean, in ID order, so the first entry
    ''' pushed comes first; {True, True} means both entries are marked.
    ''' </summary>
    Private Shared Function SentFlags(db As TestDatabase) As Boolean()
        Return SqlHelper.ExecuteDatatable("SELECT ST FROM Bitacora ORDER BY ID", db.ConnectionString).Rows.Cast(Of DataRow).Select(Function(r) CBool(r(0))).ToArray
    End Function

    <Fact>
    Public Sub StatisticsAreSentOnlyWhenAllowedAndNotAlreadyUnderway()
        Using db As New TestDatabase
            Dim log As New CLS_Bitacora
            log.PushBitacora(User, CLS_BitacoraInfo.eType.Agregar, "uno")
            log.PushBitacora(User, CLS_BitacoraInfo.eType.Agregar, "dos")
            Dim config As New CLS_ClientConfiguration
            Dim id = config.Save(New CLS_EstuderConfigurationInfo With {.SendStatistics = False})
            ' SendStatistics is saved as False here, so both ST flags must stay False.
            log.SendStatistics()
            Assert.Equal({False, False}, SentFlags(db))
            config.Save(New CLS_EstuderConfigurationInfo With {.Id = id, .SendStatistics = True})
            ' Sending is now allowed, but the underway flag is set by hand, so the next call must
            ' still leave both rows unsent.
            SqlHelper.ExecuteNonQuery("UPDATE CONFIG99 SET SendingStatistics = 1", db.ConnectionString)
            log.SendStatistics()
            Assert.Equal({False, False}, SentFlags(db))
            SqlHelper.ExecuteNonQuery("UPDATE CONFIG99 SET SendingStatistics = 0", db.ConnectionString)
            ' With the flag cleared, both entries go out and are marked. The underway flag must be
            ' back to False afterwards.
            log.SendStatistics()
            Assert.Equal({True, True}, SentFlags(db))
            Assert.Equal(False, SqlHelper.ExecuteScalar("SELECT SendingStatistics FROM CONFIG99", db.ConnectionString))
        End Using
    End Sub

    <Fact>
    Public Sub PushWritesTheEntryAndItsStatisticsRow()
        Using db As New TestDatabase
            ' These globals are set before pushing, because the statistics row is asserted to
            ' carry the project code and licence serial given here.
            [GLOBAL].SateliteProductName = "Producto"
            [GLOBAL].CONFIG.ProjectCode = "17"
            [GLOBAL].CONFIG.LicenseSerial = "SERIE"
            [GLOBAL].LoadFromDbMinetra = False
            [GLOBAL].CONFIG_CORP = New CLS_ConfigCorp("corp.xml")
            Dim log As New CLS_Bitacora
            Dim id = log.PushBitacora(User, CLS_BitacoraInfo.eType.Agregar, "Guardar", "Forma1", CLS_OptionTypeInfo.eMinetraElement.eBook_Document)
            Assert.True(id > 0)
            log.PushBitacora(User, CLS_BitacoraInfo.eType.VencimientoProductoSNA, "Vence")
#Disable Warning BC40000
            ' Warning BC40000 is muted for this call because it uses the obsolete overload that
            ' takes a number instead of a user.
            log.PushBitacora(9, CLS_BitacoraInfo.eType.Agregar, "Viejo")
#Enable Warning BC40000
            ' Row 0 is asserted to be the first push, with its product, form, element and login.
            ' StationName is compared to the machine name ignoring case.
            Dim row = log.GetSimpleReport(Today, Today.AddDays(1)).Rows(0)
            Assert.Equal(Environment.MachineName, row("StationName").ToString, StringComparer.OrdinalIgnoreCase)
            Assert.Equal({"Producto", "Forma1", "1", "ana"}, {row("ModuBita"), row("FormBita"), row("ElmtBita"), row("UsrNameBita")})
            Dim stats = SqlHelper.ExecuteDatatable("SELECT * FROM BitacoraEstadisticas ORDER BY Id", db.ConnectionString)
            ' Three pushes give only two statistics rows, so one of the pushes writes none.
            Assert.Equal(2, stats.Rows.Count)
            Assert.Equal({"17", "SERIE", "aox1960343707"}, {stats.Rows(0)("ProjectId").ToString, stats.Rows(0)("License"), stats.Rows(0)("Version")})
        End Using
    End Sub

    <Fact>
    Public Sub QueriesReadAndMaintainTheEntries()
        Using db As New TestDatabase
            Dim log As New CLS_Bitacora
            log.PushBitacora(User, CLS_BitacoraInfo.eType.Agregar, "uno")
            log.PushBitacora(New CLS_USUARIO With {.Login = "otro"}, CLS_BitacoraInfo.eType.VencimientoProductoSNA, "dos")
            ' Backdates "dos" by 40 days, so it falls only in windows that reach that far back.
            ' The 1-day window with "ana" finds one entry; the 50-day window finds both.
            SqlHelper.ExecuteNonQuery("UPDATE Bitacora SET CreationDate = @d WHERE Message = 'dos'", db.ConnectionString, New SqlClient.SqlParameter("@d", Today.AddDays(-40)))
            Assert.Equal(1, log.GetSimpleReport(Today.AddDays(-1), Today.AddDays(1), "ana").Rows.Count)
            Assert.Equal(2, log.GetSimpleReport(Today.AddDays(-50), Today.AddDays(1)).Rows.Count)
            Assert.True(log.ExisteEnBitacora(Today.AddDays(-50), Now, CLS_BitacoraInfo.eType.VencimientoProductoSNA))
            Assert.False(log.ExisteEnBitacora(Today.AddDays(-1), Today.AddDays(1), CLS_BitacoraInfo.eType.VencimientoProductoSNA))
            Dim found = log.GetBitacora(Today.AddDays(-1), Today.AddDays(1), CLS_BitacoraInfo.eType.Agregar, "uno").Single
            Assert.Equal("ana", found.UsrNameBita)
            ' As asserted, the 40-day-old entry counts for SpaceUsed(30), and nothing counts for
            ' SpaceUsed(60).
            Assert.True(log.SpaceUsed(30) > 0)
            Assert.Equal(0, log.SpaceUsed(60))
            Dim scc = log.GetSCCBitacora(db.ConnectionString)
            Assert.Equal(2, scc.Rows.Count)
            ' Updating one of the two SCC entries leaves one still listed.
            Assert.True(log.UpdateSCCBitacora(CInt(scc.Rows(0)("ID")), db.ConnectionString))
            Assert.Equal(1, log.GetSCCBitacora(db.ConnectionString).Rows.Count)
            ' CleanBitacora(30) removes the 40-day-old entry, so the 50-day report drops from two
            ' rows to one.
            Assert.True(log.CleanBitacora(30))
            Assert.Equal(1, log.GetSimpleReport(Today.AddDays(-50), Today.AddDays(1)).Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub CorporateUploadStopsAtItsHiddenSettings()
        ' No TestDatabase is opened here. The call must throw a plain Exception with that exact
        ' message, wrapping the underlying error as its inner exception.
        Dim ex = Assert.Throws(Of Exception)(Sub() Call New CLS_BitacoraEstadisticas_BAL().SendStatistics())
        Assert.Equal("aox1960343583", ex.Message)
        Assert.NotNull(ex.InnerException)
    End Sub

End Class
