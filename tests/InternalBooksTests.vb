Imports System.Data.SqlClient
Imports System.Drawing
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.Data.GeneralTables
Imports DAL = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

''' <summary>
''' The internal books: their installation and update, the agenda, senders and the signature cycle.
''' </summary>
Public Class InternalBooksTests

    ''' <summary>
    ''' Runs the structure verification for every internal book against the current test database
    ''' and returns the verifier, so callers can read its ProgressTable after the run; calling it a
    ''' second time exercises the update path instead of the first install.
    ''' </summary>
    Private Shared Function Install() As CLS_InternalBook_StructVerification
        Dim verification As New CLS_InternalBook_StructVerification
        verification.ExecuteBookVerification()
        Return verification
    End Function

    ''' <summary>
    ''' Runs one scalar query on the given test database. COUNT(*) results are compared with Long
    ''' literals such as 0L, because a boxed Integer and a boxed Long are never equal.
    ''' </summary>
    Private Shared Function Scalar(db As TestDatabase, sql As String) As Object
        Return SqlHelper.ExecuteScalar(sql, db.ConnectionString)
    End Function

    ''' <summary>
    ''' Looks up the physical header table behind a book name and reads every row ordered by ID. The
    ''' fixed order makes positional checks stable; for example, index 11 of the Meses rows is the
    ''' twelfth month inserted.
    ''' </summary>
    Private Shared Function Rows(db As TestDatabase, bookName As String) As DataTable
        Return SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}] ORDER BY ID", New DAL.CLS_MAESTRA().GetHeaderTableName(bookName)), db.ConnectionString)
    End Function

    ''' <summary>
    ''' Converts one column of every row with CStr, in row order. A DBNull cell makes CStr throw, so
    ''' it is only used on columns the default data always fills.
    ''' </summary>
    Private Shared Function Column(table As DataTable, name As String) As String()
        Return table.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(name))).ToArray
    End Function

    ''' <summary>
    ''' Every exported class in the book assembly that implements IInternalBook. It drives the
    ''' per-book loop below and the progress arithmetic, so a new internal book class is picked up
    ''' without changing the test.
    ''' </summary>
    Private Shared ReadOnly BookTypes As Type() = GetType(CLS_InternalBook).Assembly.GetExportedTypes.Where(Function(t) t.IsClass AndAlso GetType(IInternalBook).IsAssignableFrom(t)).ToArray

    <Fact>
    Public Sub InstallAndUpdateTheInternalBooks()
        ' Each test runs on its own TestDatabase, disposed at the end of its Using block.
        Using db As New TestDatabase
            Dim verification = Install()
            Dim books As New CLS_Book
            For Each t In BookTypes
                ' A fresh instance of each book type gives the declared name, version and fields
                ' that the installed book is compared against.
                Dim declared = CType(Activator.CreateInstance(t), IInternalBook)
                Dim book = books.GetBook(declared.BookName)
                Assert.True(book IsNot Nothing AndAlso book.IsInternalBook, declared.BookName)
                Assert.Equal(declared.Version, New CLS_Template(book.TemplateId).Version)
                ' The first declared template field, trimmed, must exist as a physical column of
                ' the book's header table. This proves the table was built from the template and
                ' not only registered.
                Assert.True(DAL.Functions.getTableSchema(book.HeaderTableName).Columns.Contains(declared.GetTemplateFieldStruct()(0).FieldName.Trim), declared.BookName)
                ' A SectionType plus FieldName key that appears twice would collide in the
                ' template. Comparing the count with the distinct count catches any duplicate key
                ' within a book.
                Dim keys = declared.GetTemplateFieldStruct().Cast(Of CLS_Template_Fields).Select(Function(f) f.SectionType & f.FieldName).ToList
                Assert.True(keys.Count = keys.Distinct.Count, declared.BookName)
            Next
            Assert.Equal("iDigitalizador_Doctos_HIS", books.GetBook("iDigitalizador_Doctos").DetailTableName)
            ' The verifier reports a single progress row. Its Value grows by CInt(100 / N) for
            ' each of the N books. With 8 books, 100 / 8 = 12.5, which CInt rounds to even (12),
            ' so Value is 96 while Maximum stays 100.
            Dim progress = CType(verification.ProgressTable.Rows(0), ProgressTableRow)
            Assert.Equal({100, CInt(100 / BookTypes.Length) * BookTypes.Length}, {progress.Maximum, progress.Value})
            Assert.StartsWith("Actualizando estructura del libro ", progress.Message)

            ' The update path: rows stay, and a template is saved again only when the book's version is newer.
            Dim months = books.GetBook(CLS_MesesBAL.m_BookName), years = books.GetBook(CLS_AniosBAL.m_BookName)
            ' Strips every template field except 'Mes' from both books. Afterwards it is visible
            ' whether a reinstall rebuilt the template or left it alone.
            For Each book In {months, years}
                SqlHelper.ExecuteNonQuery("DELETE FROM DOC_GRL01 WHERE Cve_Doc = @Id AND Nombre <> 'Mes'", db.ConnectionString, New SqlParameter("@Id", book.TemplateId))
            Next
            ' Months is set below its declared version, so the reinstall must save its template
            ' again. Years is set above its declared version, so the reinstall must leave it
            ' untouched.
            SqlHelper.ExecuteNonQuery("UPDATE TEMPLATES SET Version = '0.9' WHERE Id = @Id", db.ConnectionString, New SqlParameter("@Id", months.TemplateId))
            SqlHelper.ExecuteNonQuery("UPDATE TEMPLATES SET Version = '9.0' WHERE Id = @Id", db.ConnectionString, New SqlParameter("@Id", years.TemplateId))
            ' Snapshot of blocks, templates and the default rows of two books, taken before the
            ' second install. The equality check after Install proves the update creates no new
            ' book, template or duplicate default row.
            Dim counts = {Scalar(db, "SELECT COUNT(*) FROM CONF_BLOQ"), Scalar(db, "SELECT COUNT(*) FROM TEMPLATES"), Rows(db, "Sender").Rows.Count, Rows(db, "TiposAct_Sistema").Rows.Count}
            Install()
            Assert.Equal(counts, {Scalar(db, "SELECT COUNT(*) FROM CONF_BLOQ"), Scalar(db, "SELECT COUNT(*) FROM TEMPLATES"), Rows(db, "Sender").Rows.Count, Rows(db, "TiposAct_Sistema").Rows.Count})
            ' The twelve month rows survive the update. Data is never dropped when a template is
            ' refreshed.
            Assert.Equal(12, Rows(db, CLS_MesesBAL.m_BookName).Rows.Count)
            Dim monthTemplate As New CLS_Template(months.TemplateId), yearTemplate As New CLS_Template(years.TemplateId)
            Assert.Equal({"1.0", "9.0"}, {monthTemplate.Version, yearTemplate.Version})
            ' Months gets its full field list back. Years keeps the zero fields left by the
            ' deletion, because its stored version is newer than the declared one.
            Assert.Equal({2, 0}, {monthTemplate.Fields.Count, yearTemplate.Fields.Count})
        End Using
    End Sub

    <Fact>
    Public Sub VerifyBookStructCreatesOneBookOnlyWithANameAndFields()
        Using db As New TestDatabase
            Dim created As Boolean = True
            Dim fields As New CLS_Template_Field_Collection
            ' A blank book name, an empty field collection and a Nothing collection are each
            ' rejected with 0 and leave created False. CONF_BLOQ stays empty, so nothing partial
            ' is registered.
            Assert.Equal(0, CLS_InternalBook_StructVerification.VerifyBookStruct(" ", "Vacio", New CLS_ScheduleResptasReportesBAL().GetTemplateFieldStruct, "1", True, created))
            Assert.Equal(0, CLS_InternalBook_StructVerification.VerifyBookStruct("SinCampos", "Vacio", fields, "1", True, created))
            Assert.Equal(0, CLS_InternalBook_StructVerification.VerifyBookStruct("SinCampos", "Vacio", Nothing, "1", True, created))
            Assert.False(created)
            Assert.Equal(0L, Scalar(db, "SELECT COUNT(*) FROM CONF_BLOQ"))

            Dim answers As New CLS_ScheduleResptasReportesBAL
            ' A real book returns 2 and sets created on the first call. The same call then returns
            ' 0 with created False, and only one CONF_BLOQ row exists.
            Assert.Equal(2, CLS_InternalBook_StructVerification.VerifyBookStruct(answers.BookName, answers.BookDescription, answers.GetTemplateFieldStruct, answers.Version, True, created))
            Assert.True(created)
            Dim book = New CLS_Book().GetBook(answers.BookName)
            ' The header table takes the book name, and the detail table is that name plus "_HIS".
            Assert.Equal({"AgendaResptasReporte", "AgendaResptasReporte_HIS", "Config. Respuestas Reportes Agenda", "eBook"}, {book.HeaderTableName, book.DetailTableName, book.Description, book.ModuleName})
            Assert.True({"Code_Resp", "Code_Report", "Code_Sch", "IdInstancia", "IdDetInstancia"}.All(Function(c) DAL.Functions.getTableSchema(book.HeaderTableName).Columns.Contains(c)))
            Assert.Equal(0, CLS_InternalBook_StructVerification.VerifyBookStruct(answers.BookName, answers.BookDescription, answers.GetTemplateFieldStruct, answers.Version, True, created))
            Assert.False(created)
            Assert.Equal(1L, Scalar(db, "SELECT COUNT(*) FROM CONF_BLOQ"))
            ' Versions compare by numeric components, not as text. As strings, "1.0.10" sorts
            ' before "1.0.9", yet here the stored 1.0.9 is replaced by 1.0.10.
            SqlHelper.ExecuteNonQuery("UPDATE TEMPLATES SET Version = '1.0.9' WHERE Id = @Id", db.ConnectionString, New SqlParameter("@Id", book.TemplateId))
            CLS_InternalBook_StructVerification.VerifyBookStruct(answers.BookName, answers.BookDescription, answers.GetTemplateFieldStruct, "1.0.10", True, created)
            Assert.Equal("1.0.10", New CLS_Template(book.TemplateId).Version)

            Dim loose As New CLS_TiposDeCuentaBAL
            ' With the final flag False and an empty version, the book gets no fixed table name.
            ' Its header table is named "HEADER" followed by its own book id.
            CLS_InternalBook_StructVerification.VerifyBookStruct("Suelto", "Sin tablas fijas", loose.GetTemplateFieldStruct, "", False, created)
            Dim id = New CLS_Book().GetId("Suelto")
            Assert.Equal("HEADER" & id, New CLS_Book().GetBook(id).HeaderTableName)
        End Using
    End Sub

    <Fact>
    Public Sub TheNewBooksHoldTheirDefaultData()
        Using db As New TestDatabase
            ' The user is saved before Install, so the passwords book's default data is copied
            ' from the existing users when it is created.
            Call New CLS_User().Save(New CLS_UserInfo With {.Initials = "ANA", .Login = "ana", .Name = "Ana López"})
            Install()
            Assert.Equal({"ANA", "Ana López", "ana"}, {CStr(Rows(db, "PasswordsTable").Rows(0)("Initials")), CStr(Rows(db, "PasswordsTable").Rows(0)("Name")), CStr(Rows(db, "PasswordsTable").Rows(0)("Login"))})
            Assert.Equal({CLS_ContactDirectoryConfigBAL.m_DefaultDirectoryCode}, Column(Rows(db, "ContactDirectoryConfig"), "Code"))
            Assert.Equal({"General", "Sugerencias", "Soporte"}, Column(Rows(db, "ForumTopic"), "Title"))
            Assert.Equal({"ACTIVO", "PASIVO", "CAPITAL", "INGRESOS", "EGRESOS"}, Column(Rows(db, "TiposDeCuenta"), "Descripcion"))
            Assert.Equal("DICIEMBRE", Column(Rows(db, "Meses"), "Nombre")(11))
            ' If the current year is Y, the range holds Y - 1998 values, from 2000 through Y + 1.
            ' The stored years are normalised through CInt before the comparison.
            Assert.Equal(Enumerable.Range(2000, Now.Year - 1998).Select(Function(y) CStr(y)), Column(Rows(db, "Anios"), "Anio").Select(Function(y) CStr(CInt(y))))
            Assert.Equal({"CODIGO", "NOMBRE", "DESCRIPCION"}, Column(Rows(db, "AYUDA DE BUSQUEDA"), "Clave"))
            Assert.Equal({"CARGO", "ABONO"}, Column(Rows(db, "TipoMovimientos"), "Descripcion"))
            Assert.Equal({"RPT_Sinf_AuxiliarDeCuentasAnio07", "Class/Reports/RPT_Sinf_AuxiliarDeCuentasAnio07.rpt"}, {CStr(Rows(db, "AyudaTablerosCrystal").Rows(0)("Reporte")), CStr(Rows(db, "AyudaTablerosCrystal").Rows(0)("Recurso"))})
            Dim helps As New CLS_HELP
            ' Two search helps over the Meses table are installed with the same two fields in
            ' swapped order: one keyed by Mes, the other by Nombre.
            Dim months = helps.GetHelp(helps.GetHelpId("Meses")), months2 = helps.GetHelp(helps.GetHelpId("Meses2"))
            Assert.Equal({"Meses", "Mes", "Nombre"}, {months.TableName, months.Field1, months.Field2})
            Assert.Equal({"Meses", "Nombre", "Mes"}, {months2.TableName, months2.Field1, months2.Field2})
        End Using
    End Sub

    <Fact>
    Public Sub DefaultStepsAddOnlyWhatIsMissing()
        Using db As New TestDatabase
            Install()
            ' This user is added after install, so the first sync copies exactly one missing user.
            ' The second sync finds nothing new and returns 0.
            Call New CLS_User().Save(New CLS_UserInfo With {.Initials = "LUI", .Login = "luis", .Name = "Luis"})
            Dim users As New CLS_PasswordsTable
            Assert.Equal(1, users.UpdateFromTabPass())
            Assert.Equal(0, users.UpdateFromTabPass())
            ' The help lookup is idempotent. The second call returns the existing help id instead
            ' of creating another help.
            Dim byInitials = users.GetOrCreateHelpByInitials()
            Assert.Equal(byInitials, users.GetOrCreateHelpByInitials())
            Assert.Equal({"PasswordsTable", "Initials", "Name"}, {New CLS_HELP().GetHelp(byInitials).TableName, New CLS_HELP().GetHelp(byInitials).Field1, New CLS_HELP().GetHelp(byInitials).Field2})
            Assert.Equal("Name", New CLS_HELP().GetHelp(users.GetOrCreateHelpByName()).Field1)
            ' Removing one month makes the default step add back exactly that one row. It does not
            ' reinsert all twelve.
            SqlHelper.ExecuteNonQuery("DELETE FROM [Meses] WHERE Mes = 5", db.ConnectionString)
            Assert.Equal(1, New CLS_MesesBAL().InsertaRegistrosDefault())
            Dim directory = New CLS_ContactDirectoryConfigBAL().GetOrInstallDefaultDirectory()
            Assert.Equal(directory, New CLS_ContactDirectoryConfigBAL().GetOrInstallDefaultDirectory())
            Assert.Equal(1, Rows(db, "ContactDirectoryConfig").Rows.Count)
            Dim helps As New CLS_HELP
            Dim help = helps.GetHelp(helps.GetHelpId("Meses"))
            ' The Meses help is pointed at another table. CreateOrUpdateHelperMonths must repair
            ' that same help in place, keeping its id and restoring the table name.
            help.TableName = "OTRA"
            helps.Save(help)
            Assert.Equal(help.Id, New CLS_MesesBAL().CreateOrUpdateHelperMonths())
            Assert.Equal("Meses", helps.GetHelp(help.Id).TableName)
            ' DeleteLogic is expected to return 1. After the Anios book is logically deleted,
            ' inserting its defaults adds nothing and returns 0.
            Assert.Equal(0, New CLS_Book().DeleteLogic(New CLS_Book().GetId("Anios")) - 1)
            Assert.Equal(0, New CLS_AniosBAL().InsertaRegistrosDefault())
        End Using
    End Sub

    <Fact>
    Public Sub ActivityTypes()
        Using db As New TestDatabase
            Install()
            Dim types As New CLS_ScheduleActivityTypes
            ' Install seeds five activity types. CreateInitialCatalog later adds none of them
            ' again, so with the one custom type the table holds six rows.
            Assert.Equal({"Otro", "Pendiente", "Reunion", "Seguimiento", "Visita"}, Column(types.GetSimpleHelpTable, "Name"))
            Dim call_ As New CLS_ScheduleActivityTypeInfo With {.Name = "Llamada"}
            ' Save returns the new id for an unsaved item. It returns the same id when the item
            ' already carries that id, which turns the call into an update.
            Dim id = types.Save(call_)
            Assert.Equal("Llamada", types.GetActivityType(id).Name)
            call_.Id = id
            call_.Name = "Llamada telefónica"
            Assert.Equal(id, types.Save(call_))
            ' FindBy matches the name regardless of case, since the lowercase search finds the
            ' renamed type.
            Assert.Equal(id, types.FindBy(New CLS_ScheduleActivityTypeInfo With {.Name = "llamada telefónica"}).Single.Id)
            Assert.Equal("No se encontró el objeto [ActivityTypeInfo]", Assert.Throws(Of Exception)(Sub() types.Save(Nothing)).Message)
            Assert.Equal("No se ingresó el nombre del Tipo de Actividad", Assert.Throws(Of Exception)(Sub() types.Save(New CLS_ScheduleActivityTypeInfo)).Message)
            types.CreateInitialCatalog()
            Assert.Equal(6, types.GetSimpleHelpTable.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ScheduleConfigurations()
        ' MessageBoxCloser counts the message boxes the business layer shows, so warnings can be
        ' asserted without a person dismissing them.
        Using db As New TestDatabase, boxes As New MessageBoxCloser
            Install()
            Dim schedules As New CLS_ScheduleConfigBAL
            ' The default schedule is installed on the first call. The second call returns the
            ' same id instead of installing it again.
            Dim systemId = schedules.GetOrInstallDefaultSchedule()
            Assert.Equal(systemId, schedules.GetOrInstallDefaultSchedule())
            Dim system = schedules.GetScheduleConfig(CLS_ScheduleConfigBAL.m_DefaultAgendaCode)
            Assert.Equal({CStr(systemId), "Agendario Sistema", "N", CStr(New CLS_Book().GetId("iAgendaSistema"))}, {CStr(system.Id), system.Name, system.EsAvanzada, CStr(system.BookId)})

            Dim crm As New CLS_ScheduleConfigInfo With {.Code = "eAgendaCRM", .Name = "AgendaCRM", .Description = "Agenda CRM", .BookId = system.BookId, .EsAvanzada = "1"}
            Dim id = schedules.Save(crm)
            Assert.True(id > systemId)
            ' Saving a new schedule config creates a view named VW_ plus its code. The view is
            ' queryable and starts empty.
            Assert.Equal(0L, Scalar(db, "SELECT COUNT(*) FROM VW_eAgendaCRM"))
            crm.Id = id
            crm.Name = "Agenda del CRM"
            Assert.Equal(id, schedules.Save(crm))
            Assert.Equal("Agenda del CRM", schedules.GetScheduleConfig(id).Name)
            Assert.Equal(id, schedules.FindBy(New CLS_ScheduleConfigInfo With {.BookId = system.BookId, .Code = "eAgendaCRM"}).Single.Id)
            Assert.Equal(2, schedules.GetSimpleHelpTable.Rows.Count)
            Assert.Equal(2, schedules.GetSchedulesConfig.Rows.Count)
            Assert.Equal(0, boxes.Count)

            ' Invalid configurations are refused with a warning; a failing save shows its error and gives 0.
            Assert.Equal(-1, schedules.Save(New CLS_ScheduleConfigInfo With {.Code = "X", .Name = "X"}))
            ' Missing book id, missing code, missing name, a Nothing entity and an unknown Id each
            ' give -1. A book id with no book behind it gives 0 instead.
            Assert.Equal(-1, schedules.Save(New CLS_ScheduleConfigInfo With {.BookId = system.BookId, .Name = "X"}))
            Assert.Equal(-1, schedules.Save(New CLS_ScheduleConfigInfo With {.BookId = system.BookId, .Code = "X"}))
            Assert.Equal(-1, schedules.Save(Nothing))
            Assert.Equal(0, schedules.Save(New CLS_ScheduleConfigInfo With {.BookId = 999, .Code = "X", .Name = "X"}))
            Assert.Equal(-1, schedules.Save(New CLS_ScheduleConfigInfo With {.Id = 999, .BookId = system.BookId, .Code = "X", .Name = "X"}))
            ' The pause gives the message boxes time to appear before they are counted. The test
            ' expects five boxes from the six calls above.
            Threading.Thread.Sleep(300)
            Assert.Equal(5, boxes.Count)

            Assert.Equal(1, schedules.Delete(id))
            Assert.Null(schedules.GetScheduleConfig(id))
            ' Without the system agenda book the default schedule cannot be installed.
            schedules.Delete(systemId)
            ' Once the agenda book is logically deleted, installing the default schedule throws
            ' instead of returning an id.
            Call New CLS_Book().DeleteLogic(system.BookId)
            Assert.Equal("No se Pudo Instalar Libro : iAgendaSistema", Assert.Throws(Of Exception)(Sub() schedules.GetOrInstallDefaultSchedule()).Message)
        End Using
    End Sub

    <Fact>
    Public Sub ReportAnswersBook()
        Using db As New TestDatabase
            Install()
            Dim answers As New CLS_ScheduleResptasReportesBAL
            Dim book = New CLS_Book().GetBook(answers.BookName)
            ' The installed template must hold exactly the declared field names. Both sides are
            ' sorted, so the order in which fields were saved does not matter.
            Assert.Equal(answers.GetTemplateFieldStruct.Cast(Of CLS_Template_Fields).Select(Function(f) f.FieldName).OrderBy(Function(n) n),
                         New CLS_Template(book.TemplateId).Fields.Cast(Of CLS_Template_Fields).Select(Function(f) f.FieldName).OrderBy(Function(n) n))
        End Using
    End Sub

    <Fact>
    Public Sub PerUserBookConfiguration()
        Using db As New TestDatabase, boxes As New MessageBoxCloser
            Install()
            ' Per-user settings are read from the iScheduleUserConfig book. After install they
            ' hold the default hours, interval, anticipation days and colours, with colours
            ' compared as ARGB integers.
            Dim settings = CLS_ScheduleUserBookConfigurationBAL.GetEntityObject()
            Assert.Equal({"8", "19"}, {settings.InitialHour, settings.FinalHour})
            Assert.Equal({15, 3}, {settings.Interval, settings.AnticipationDays})
            Assert.Equal({-16777077, Color.White.ToArgb, -65536}, {settings.DurationColor.ToArgb, settings.TextColor.ToArgb, settings.DurationCancelledColor.ToArgb})
            settings.Interval = 30
            settings.ViewExpiredActivities = True
            settings.TextCancelledColor = Color.Red
            ' Save updates the single existing row rather than adding one. CreateInitialCatalog
            ' then returns 0 because a row is already present.
            CLS_ScheduleUserBookConfigurationBAL.Save(settings)
            Dim saved = CLS_ScheduleUserBookConfigurationBAL.GetEntityObject()
            Assert.Equal({30, 1}, {saved.Interval, Rows(db, "iScheduleUserConfig").Rows.Count})
            Assert.True(saved.ViewExpiredActivities)
            Assert.Equal(Color.Red.ToArgb, saved.TextCancelledColor.ToArgb)
            Assert.Equal(0, New CLS_ScheduleUserBookConfigurationBAL().CreateInitialCatalog())
            Assert.Equal(1, Rows(db, "iScheduleUserConfig").Rows.Count)

            ' An empty table is filled by Save; a missing book is reported in a message box.
            SqlHelper.ExecuteNonQuery("DELETE FROM iScheduleUserConfig", db.ConnectionString)
            ' With the table emptied, reading returns Nothing. Save on a table with no row inserts
            ' one instead of failing.
            Assert.Null(CLS_ScheduleUserBookConfigurationBAL.GetEntityObject())
            CLS_ScheduleUserBookConfigurationBAL.Save(saved)
            Assert.Equal(30, CLS_ScheduleUserBookConfigurationBAL.GetEntityObject().Interval)
            ' When the book itself is gone, Save returns 0 and reports the problem in one message
            ' box.
            Call New CLS_Book().DeleteLogic(New CLS_Book().GetId("iScheduleUserConfig"))
            Assert.Equal(0, CLS_ScheduleUserBookConfigurationBAL.Save(saved))
            Threading.Thread.Sleep(300)
            Assert.Equal(1, boxes.Count)
        End Using
    End Sub

    <Fact>
    Public Sub PerUserSettingsFile()
        ' A unique temporary folder becomes the working directory, because the settings file is
        ' resolved relative to it. The previous directory is restored in Finally.
        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "lmc-" & Guid.NewGuid.ToString("N"))).FullName
        Dim previous = Environment.CurrentDirectory
        ' The class names its file with a Windows path (folder\Config_Schedule.xml). Under Mono without MONO_IOMAP
        ' (which .ci/run sets) the backslash is part of a file name for the file checks and writes, while
        ' DataSet.ReadXml takes it as a separator: that name is then linked to the file in the folder.
        Dim linked = Path.DirectorySeparatorChar <> "\"c AndAlso Environment.GetEnvironmentVariable("MONO_IOMAP") Is Nothing
        Try
            Environment.CurrentDirectory = folder
            Dim settings As New CLS_ScheduleUserConfiguration
            ' With no file present, reading returns Nothing. Saving an empty info returns False,
            ' and saving Nothing throws.
            Assert.Null(CLS_ScheduleUserConfiguration.GetEntityObject())
            Assert.False(settings.Save(New CLS_ScheduleUserConfigurationInfo))
            Assert.Equal("No Existen Datos a Guardar", Assert.Throws(Of Exception)(Sub() settings.Save(Nothing)).Message)

            Dim file As New DataSet("Config")
            ' The file is a DataSet named Config holding a Schedule table whose columns are the
            ' property names prefixed with "m_", one row per file.
            Dim table = file.Tables.Add("Schedule")
            For Each name In {"InitialHour", "FinalHour", "Interval", "AnticipationDays", "ViewExpiredActivities", "DurationColor", "TextColor", "BackgroundColor", "DurationInProcessColor", "TextInProcessColor",
                              "BackgroundInProcessColor", "DurationFinishedColor", "TextFinishedColor", "BackgroundFinishedColor", "DurationCancelledColor", "TextCancelledColor", "BackgroundCancelledColor"}
                table.Columns.Add("m_" & name)
            Next
            ' Each colour is written as "-1", the ARGB integer of opaque white. That is why
            ' TextColor reads back as Color.White.
            table.Rows.Add("8", "19", "15", "3", "False", "-1", "-1", "-1", "-1", "-1", "-1", "-1", "-1", "-1", "-1", "-1", "-1")
            file.WriteXml(Path.Combine(folder, "Config_Schedule.xml"))
            ' Creates a symlink whose name is the folder path plus a backslash and the file name,
            ' pointing at the real file. The class then finds the file under either reading of the
            ' name.
            If linked Then Diagnostics.Process.Start("ln", String.Format("-s ""{0}"" ""{1}""", Path.Combine(folder, "Config_Schedule.xml"), folder & "\Config_Schedule.xml")).WaitForExit()
            Assert.Equal({"8", "15", Color.White.ToArgb.ToString}, {CLS_ScheduleUserConfiguration.GetEntityObject().InitialHour, CLS_ScheduleUserConfiguration.GetEntityObject().Interval.ToString, CLS_ScheduleUserConfiguration.GetEntityObject().TextColor.ToArgb.ToString})

            Dim info As New CLS_ScheduleUserConfigurationInfo With {.InitialHour = "9", .FinalHour = "18", .Interval = 20, .AnticipationDays = 2, .DurationColor = Color.Blue, .TextColor = Color.Black,
                .BackgroundColor = Color.White, .DurationInProcessColor = Color.Yellow, .TextInProcessColor = Color.Gray, .BackgroundInProcessColor = Color.Gray, .DurationFinishedColor = Color.Green,
                .TextFinishedColor = Color.Gray, .BackgroundFinishedColor = Color.Black, .DurationCancelledColor = Color.Red, .TextCancelledColor = Color.Red, .BackgroundCancelledColor = Color.Pink,
                .DurationFinalizadoColor = Color.Navy, .ViewExpiredActivities = True}
            ' Saving a full info returns True, and the values round-trip through the file when it
            ' is read back.
            Assert.True(settings.Save(info))
            Dim read = CLS_ScheduleUserConfiguration.GetEntityObject()
            Assert.Equal({"9", "18"}, {read.InitialHour, read.FinalHour})
            Assert.Equal({20, 2}, {read.Interval, read.AnticipationDays})
            Assert.True(read.ViewExpiredActivities)
            Assert.Equal({Color.Blue.ToArgb, Color.Pink.ToArgb, 0}, {read.DurationColor.ToArgb, read.BackgroundCancelledColor.ToArgb, read.DurationFinalizadoColor.ToArgb})
        Finally
            Environment.CurrentDirectory = previous
            Directory.Delete(folder, True)
            ' The linked name sits in the parent temporary directory, not inside the folder, so it
            ' must be deleted separately.
            If linked Then IO.File.Delete(folder & "\Config_Schedule.xml")
        End Try
    End Sub

    <Fact>
    Public Sub SemaphoreConfigurations()
        Using db As New TestDatabase
            Install()
            Dim semaphores As New CLS_SemaphoreConfigBAL
            ' Save returns the new id. GetId finds it by code regardless of case.
            Dim info As New CLS_SemaphoreConfigInfo With {.Code = "VENTAS", .Name = "Ventas", .VerdePorcentaje = 80, .RojoPorcentaje = 20.5D, .CorreoResponsable = "jefe@example.com"}
            Dim id = semaphores.Save(info)
            Assert.Equal(id, semaphores.GetId("ventas"))
            info.Id = id
            info.Name = "Ventas del mes"
            Assert.Equal(id, semaphores.Save(info))
            ' A config with only a code is accepted, so name and percentages are optional.
            semaphores.Save(New CLS_SemaphoreConfigInfo With {.Code = "COBRANZA"})
            Dim read = semaphores.GetEntityObject(id)
            Assert.Equal({"Ventas del mes", "jefe@example.com"}, {read.Name, read.CorreoResponsable})
            Assert.Equal({80D, 20.5D}, {read.VerdePorcentaje, read.RojoPorcentaje})
            Assert.Equal(id, semaphores.GetEntityObject("VENTAS").Id)
            Assert.Equal("COBRANZA", semaphores.FindBy(New CLS_SemaphoreConfigInfo With {.Name = Nothing, .Code = "COBRANZA"}).Single.Code)
            ' GetSimpleReport lists configs by code, which is why COBRANZA precedes VENTAS.
            Assert.Equal({"COBRANZA", "VENTAS"}, Column(semaphores.GetSimpleReport, "Code"))
            Assert.Equal(1, semaphores.Delete(id))
            Assert.Null(semaphores.GetEntityObject(id))
            ' After deletion, GetId returns 0 for the missing code rather than throwing.
            Assert.Equal(0, semaphores.GetId("VENTAS"))
            Assert.Equal("Se genero la siguiente excepcion. No se puede guardar un objeto vacío.", Assert.Throws(Of Exception)(Sub() semaphores.Save(Nothing)).Message)
        End Using
    End Sub

    <Fact>
    Public Sub Senders()
        Using db As New TestDatabase
            Install()
            Dim senders As New CLS_Sender_BAL
            ' Install seeds one default sender. Its lookup and existence check ignore case.
            Dim fovissste = senders.GetId("FOVISSSTE")
            Assert.True(fovissste > 0)
            Assert.True(senders.SenderExists("fovissste"))
            ' Running the default step again keeps a single sender row.
            senders.InsertaRegistrosDefault()
            Assert.Equal(1, senders.GetSenders.Rows.Count)

            Dim info As New CLS_Sender_Info With {.Sender_Code = "IMSS", .Sender_Name = "INSTITUTO MEXICANO DEL SEGURO SOCIAL"}
            Dim id = senders.Save(info)
            ' Each operation has overloads for no transaction (passed as Nothing) and for an
            ' explicit connection string. All of them must reach the same row.
            Assert.Equal(id, senders.GetId("IMSS", CType(Nothing, SqlTransaction)))
            Assert.True(senders.SenderExists("IMSS", db.ConnectionString))
            info.Address = "Reforma 476"
            Assert.Equal(id, senders.Save(info, CType(Nothing, SqlTransaction)))
            Assert.Equal(id, senders.Save(info, db.ConnectionString))
            Assert.Equal("Reforma 476", senders.GetEntityObject(id).Address)
            Dim other As New CLS_Sender_Info With {.Sender_Code = "SAT"}
            ' Saving a new sender also writes the new id back into the info object.
            Dim otherId = senders.Save(other, CType(Nothing, SqlTransaction))
            Assert.Equal(otherId, other.Id)
            Assert.True(senders.SenderExists("SAT", CType(Nothing, SqlTransaction)))
            Assert.Equal(3, senders.GetSenders(db.ConnectionString).Rows.Count)

            ' A save whose Id matches no row returns 0 and creates nothing, so the code does not
            ' become visible afterwards.
            Assert.Equal(0, senders.Save(New CLS_Sender_Info With {.Id = 999, .Sender_Code = "X"}))
            Assert.False(senders.SenderExists("X"))
            Assert.Equal("No se pudo guardar el registro. La entidad a guardar está vacía", Assert.Throws(Of Exception)(Sub() senders.Save(Nothing)).Message)
            ' The help over the Sender table is created once. Later calls return its existing id.
            Dim helpId = CLS_Sender_BAL.GetorCreateHelpSendersCode()
            Assert.Equal(helpId, CLS_Sender_BAL.GetorCreateHelpSendersCode())
            Assert.Equal("Sender", New CLS_HELP().GetHelp(helpId).TableName)
        End Using
    End Sub

    <Fact>
    Public Sub SignatureCycleNotes()
        Using db As New TestDatabase
            Install()
            Dim notes As New CLS_iCicloFirmaDocNotasBAL
            Dim first As New CLS_iCicloFirmaDocNotasInfo With {.idCiclo = 4, .IdDocOriginal = 10, .idGpoFirmante = 2, .Usuario = "Revisar montos", .FechaHora = New Date(2024, 3, 1, 9, 30, 0)}
            ' Three notes are saved: two for cycle 4 and document 10, and one for document 11.
            ' getNotasByIdDoc must filter on both values.
            Dim firstId = notes.Save(first)
            Dim secondId = notes.Save(New CLS_iCicloFirmaDocNotasInfo With {.idCiclo = 4, .IdDocOriginal = 10, .Usuario = "Aprobado", .FechaHora = New Date(2024, 3, 2)})
            notes.Save(New CLS_iCicloFirmaDocNotasInfo With {.idCiclo = 4, .IdDocOriginal = 11, .Usuario = "Otro documento", .FechaHora = Now})
            Dim read = notes.GetEntityObject(firstId)
            Assert.Equal({"Revisar montos", "2"}, {read.Usuario, CStr(read.idGpoFirmante)})
            Assert.Equal(New Date(2024, 3, 1, 9, 30, 0), read.FechaHora)
            read.Usuario = "Revisar montos y fechas"
            Assert.Equal(firstId, notes.Save(read))
            ' Notes come back in save order, and the first shows its edited text because Save with
            ' an existing id updates it in place.
            Assert.Equal({"Revisar montos y fechas", "Aprobado"}, Column(notes.getNotasByIdDoc(4, 10), "Usuario"))
            ' A cancelled note drops out of getNotasByIdDoc, while Delete removes the row
            ' entirely.
            Assert.Equal(1, notes.CancelarNota(firstId))
            Assert.Equal({"Aprobado"}, Column(notes.getNotasByIdDoc(4, 10), "Usuario"))
            Assert.Equal(1, notes.Delete(secondId))
            Assert.Equal(0, notes.getNotasByIdDoc(4, 10).Rows.Count)
            Assert.Null(notes.GetEntityObject(secondId))
            Assert.Equal("Error trying to get Save=Saving null instance", Assert.Throws(Of Exception)(Sub() notes.Save(Nothing)).Message)
        End Using
    End Sub

    <Fact>
    Public Sub ScannedDocuments()
        Using db As New TestDatabase
            Install()
            Dim scans As New CLS_iDigitalizador_DoctosBAL
            Dim file = New Byte() {0, 1, 2, 255, 0, 37}
            Dim scan As New CLS_iDigitalizador_DoctosInfo With {.Folio = "7", .IdCiclo = 4, .DocumentosId = 12, .idDocOriginal = 10, .idGpoFirmante = 2, .Nombre_del_documento = "factura.pdf", .DOCUMENTO = file}
            ' Save writes the new id into the info object and returns it. Saving again with that
            ' id updates the name.
            Dim id = scans.Save(scan)
            Assert.Equal(id, scan.Id)
            scan.Nombre_del_documento = "factura firmada.pdf"
            Assert.Equal(id, scans.Save(scan))
            Assert.Equal("factura firmada.pdf", scans.GetEntityObject(id).Nombre_del_documento)
            ' The stored bytes are fetched by folio and must match the original array byte for
            ' byte. No document exists yet with folio 8, so that lookup returns Nothing.
            Assert.Equal(file, scans.GetDocumentFileFromDb(7))
            Assert.Null(scans.GetDocumentFileFromDb(8))
            Dim other = scans.Save(New CLS_iDigitalizador_DoctosInfo With {.Folio = "8", .IdCiclo = 4, .DocumentosId = 12, .idDocOriginal = 10, .idGpoFirmante = 3})
            ' Both scans share cycle 4, DocumentosId 12 and document 10 and differ only by signer
            ' group. Each query returns only the scan of the requested group.
            Assert.Equal({CStr(id)}, Column(scans.GetDigitalDocumentsByDocId(4, 10, 2), "ID"))
            Assert.Equal({CStr(other)}, Column(scans.GetDigitalDocuments69ByDocId(12, 10, 3), "ID"))
            ' Deletion is allowed for cycle 4 with group 2 but refused for cycle 5 with group 2.
            Assert.True(scans.GetDeleteRule(4, 2))
            Assert.False(scans.GetDeleteRule(5, 2))

            ' Delete needs the scan's own group. Group 3 removes nothing and returns 0, while
            ' group 2 removes it.
            Assert.Equal(0, scans.Delete(id, 4, 3))
            Assert.Equal(1, scans.Delete(id, 4, 2))
            ' Marking the remaining scan of document 10 as deleted hides it from the group query
            ' before DeleteByNumDoc removes the row.
            Assert.Equal(1, scans.DeletedIndicatorByNumDoc(10))
            Assert.Equal(0, scans.GetDigitalDocuments69ByDocId(12, 10, 3).Rows.Count)
            Assert.Equal(1, scans.DeleteByNumDoc(10))
            Assert.Null(scans.GetEntityObject(other))
            Assert.Equal("Error trying to get Save=Saving null instance", Assert.Throws(Of Exception)(Sub() scans.Save(Nothing)).Message)
            ' The columns are added once, when the book is created; adding them again fails as on SQL Server.
            Assert.Contains("duplicate column", Assert.ThrowsAny(Of Exception)(Sub() scans.AlterTable_iDigitalizador()).Message)
            ' This scan belongs to document 11, so the deletions by document 10 leave it in place
            ' for the read below.
            Dim kept = scans.Save(New CLS_iDigitalizador_DoctosInfo With {.Folio = "9", .IdCiclo = 4, .DocumentosId = 12, .idDocOriginal = 11, .idGpoFirmante = 2, .Nombre_del_documento = "recibo.pdf"})
            Using elsewhere As New TestDatabase
                ' A second test database exists while this read runs. The assertion checks that
                ' the record saved earlier is read through the connection string assigned here.
                scans.ConnectionString = db.ConnectionString
                Assert.Equal("recibo.pdf", scans.GetEntityObject(kept).Nombre_del_documento)
            End Using
        End Using
    End Sub

End Class
