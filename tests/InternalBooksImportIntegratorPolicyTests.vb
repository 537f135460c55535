Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.BusinessLayer

''' <summary>
''' Internal books: header/detail imports, integrator configurations, journal policies and
''' process modules.
''' </summary>
Public Class InternalBooksImportIntegratorPolicyTests

    ''' <summary>Creates the book's tables through the engine, named after the book as for a fixed header table.</summary>
    Private Shared Function Install(Book As IInternalBook) As Integer
        ' Builds the template from the internal book's own fields, version and description.
        Dim template As New CLS_Template With {.Description = Book.BookName, .Version = Book.Version, .Fields = Book.GetTemplateFieldStruct}
        Dim changed As Boolean
        ' Internal books name their header table after the book and their detail table after the
        ' book plus "_HIS". Passing these names replaces the default HEADER<id> tables.
        Return New CLS_Book().VerifyBookStruct(New CLS_BookInfo With {.Name = Book.BookName, .Description = Book.BookDescription, .IsInternalBook = True,
            .HeaderTableName = Book.BookName, .DetailTableName = Book.BookName & "_HIS"}, template, changed)
    End Function

    ''' <summary>A plain book with text header fields; returns its Id.</summary>
    Private Shared Function NewBook(Name As String, ParamArray Fields() As String) As Integer
        ' Every field is a 50-character text header field. The book's table is HEADER<id>, and
        ' callers use that name in their raw SQL.
        Dim template As New CLS_Template With {.Description = Name}
        For Each field In Fields
            template.Fields.Add(New CLS_Template_Fields With {.FieldName = field, .FieldType = CLS_FIELD_TYPES.TEXTO, .SectionType = "E"c, .Length = 50})
        Next
        Dim changed As Boolean
        Return New CLS_Book().VerifyBookStruct(New CLS_BookInfo With {.Name = Name}, template, changed)
    End Function

    ''' <summary>
    ''' Reads through the global system connection string. The tests rely on it pointing at the same
    ''' database as db.ConnectionString.
    ''' </summary>
    Private Shared Function Rows(Sql As String) As DataTable
        Return SqlHelper.ExecuteDatatable(Sql, [GLOBAL].CONFIG.SystemConnectionString)
    End Function

    ''' <summary>
    ''' Maps one source field to one target field.
    ''' </summary>
    Private Shared Function Relation(Source As String, Target As String) As CLS_FIELDRELATION
        Return New CLS_FIELDRELATION With {.SourceField = Source, .TargetField = Target}
    End Function

    <Fact>
    Public Sub HeaderDetailImportIsSavedLoadedFoundRunAndDeleted()
        Using db As New TestDatabase
            Dim header = NewBook("Facturas", "Cliente")
            Dim detail = NewBook("Partidas", "Producto", "Cantidad")
            Dim source = NewBook("Importacion", "Cliente", "Producto", "Cantidad")
            ' Writes three source rows: two ACME lines and one Lumen line.
            For Each r In {({"ACME", "Tornillo", "5"}), ({"ACME", "Tuerca", "7"}), ({"Lumen", "Foco", "2"})}
                SqlHelper.ExecuteNonQuery("INSERT INTO HEADER" & source & " (Cliente, Producto, Cantidad) VALUES (@c, @p, @q)", db.ConnectionString,
                                          New SqlParameter("@c", r(0)), New SqlParameter("@p", r(1)), New SqlParameter("@q", r(2)))
            Next
            ' Header rows take Cliente, and detail lines take Producto and Cantidad. Source rows
            ' are grouped into headers by Cliente.
            Dim import As New CLS_HEADERDETAILBOOKIMPORT With {.HeaderBook = header, .DetailBook = detail, .ImportBook = source,
                .HeaderFieldRelations = New List(Of CLS_FIELDRELATION) From {Relation("Cliente", "Cliente")},
                .DetailFieldRelations = New List(Of CLS_FIELDRELATION) From {Relation("Producto", "Producto"), Relation("Cantidad", "Cantidad")},
                .SourceRelationships = New List(Of CLS_FIELDRELATION) From {Relation("Cliente", "Cliente")}}
            ' Save returns the new id. The second Save on the same object must not add another
            ' configuration, since FindBy later finds exactly one.
            Dim id = import.Save()
            Assert.True(id > 0)
            import.Save()

            ' Loading by id restores the three book ids and the relation lists in their saved
            ' order.
            Dim loaded As New CLS_HEADERDETAILBOOKIMPORT(id)
            Assert.Equal({header, detail, source}, {loaded.HeaderBook, loaded.DetailBook, loaded.ImportBook})
            Assert.Equal({"Producto", "Cantidad"}, loaded.DetailFieldRelations.Select(Function(f) f.TargetField))
            Assert.Equal("Cliente", loaded.SourceRelationships.Single.SourceField)
            Assert.Single(CLS_HEADERDETAILBOOKIMPORT.FindBy(New CLS_HEADERDETAILBOOKIMPORT With {.DetailBook = detail}))
            ' The report table shows the import book by its name, not its id.
            Assert.Equal("Importacion", CLS_HEADERDETAILBOOKIMPORT.GetSimpleReportTable().Rows(0)("ImportBook"))

            ' UpdateBook(True) returns 3, one per source row. It writes one header per distinct
            ' Cliente (ACME, Lumen) and three lines.
            Assert.Equal(3, loaded.UpdateBook(True))
            Dim headers = Rows("SELECT ID, Cliente FROM HEADER" & header & " ORDER BY ID")
            Assert.Equal({"ACME", "Lumen"}, headers.Rows.Cast(Of DataRow).Select(Function(r) r("Cliente").ToString))
            Dim lines = Rows("SELECT cve_doc, Producto FROM HEADER" & detail & " ORDER BY ID")
            Assert.Equal({"Tornillo", "Tuerca", "Foco"}, lines.Rows.Cast(Of DataRow).Select(Function(r) r("Producto").ToString))
            ' Each line's cve_doc is its header's ID: both ACME lines point at the first header
            ' and Foco points at the second.
            Assert.Equal({headers.Rows(0)("ID"), headers.Rows(0)("ID"), headers.Rows(1)("ID")}.Select(Function(v) CInt(v)), lines.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("cve_doc"))))

            ' Without truncating, the headers found by the source fields are reused.
            loaded.UpdateBook(False)
            ' Headers stay at 2 while lines grow from 3 to 6, so the new lines are appended to the
            ' existing headers.
            Assert.Equal(2, Rows("SELECT * FROM HEADER" & header).Rows.Count)
            Assert.Equal(6, Rows("SELECT * FROM HEADER" & detail).Rows.Count)
            ' With truncation, the previous lines are cleared before writing, bringing the count
            ' back to 3.
            loaded.UpdateBook(True)
            Assert.Equal(3, Rows("SELECT * FROM HEADER" & detail).Rows.Count)

            ' Delete returns 1. FindBy then returns Nothing rather than an empty result.
            Assert.Equal(1, loaded.Delete())
            Assert.Null(CLS_HEADERDETAILBOOKIMPORT.FindBy(New CLS_HEADERDETAILBOOKIMPORT With {.DetailBook = detail}))
            Assert.Equal(0, CLS_HEADERDETAILBOOKIMPORT.GetSimpleReportTable().Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub HeaderDetailImportNamesTheFirstMissingPart()
        ' The checks stop at the first missing part. The messages differ in language and in their
        ' trailing period, so they are compared exactly.
        Dim import As New CLS_HEADERDETAILBOOKIMPORT
        Assert.Equal("Header Book Id is required.", Assert.Throws(Of Exception)(Function() import.Save()).Message)
        import.HeaderBook = 1
        Assert.Equal("Detail Book Id is required", Assert.Throws(Of Exception)(Function() import.Save()).Message)
        import.DetailBook = 2
        ' The import book requirement is exercised through UpdateBook.
        Assert.Equal("Import Book Id is required", Assert.Throws(Of Exception)(Function() import.UpdateBook(False)).Message)
        import.ImportBook = 3
        ' After one header relation is added, Save next asks for source relations, even though no
        ' detail relations are set either.
        Assert.Equal("No hay relaciones definidas para el Encabezado.", Assert.Throws(Of Exception)(Function() import.Save()).Message)
        import.HeaderFieldRelations.Add(Relation("A", "A"))
        Assert.Equal("No hay relaciones definidas para la fuente de datos.", Assert.Throws(Of Exception)(Function() import.Save()).Message)
        ' Delete on a configuration that was never saved returns -1 instead of throwing.
        Assert.Equal(-1, import.Delete())
        ' Building from a Nothing data-layer object throws instead of giving an empty
        ' configuration.
        Assert.Equal("The configuration entered is not valid.", Assert.Throws(Of Exception)(Function() New CLS_HEADERDETAILBOOKIMPORT(CType(Nothing, eBOOK.DataLayer.CLS_HEADERDETAIL_IMPORT))).Message)
        Assert.Equal("No data entered", Assert.Throws(Of Exception)(Function() CLS_HEADERDETAILBOOKIMPORT.FindBy(Nothing)).Message)
    End Sub

    <Fact>
    Public Sub IntegratorConfigurationIsSavedReadAndDeleted()
        Using db As New TestDatabase
            Dim integrators As New CLS_IntegratorConfig_BAL
            Install(integrators)
            Dim info As New CLS_IntegratorConfig_Info With {.ConfigurationKey = "ERP", .IntegratorSchemeName = "erp", .MESTATUS = True, .IDXMAXCONNECTERR = 3, .LOG_PATH = "/tmp/erp"}
            Dim id = integrators.Save(info)
            Assert.True(id > 0)
            Assert.Equal("erp", integrators.GetIntegratorConfig(id).IntegratorSchemeName)
            ' The same configuration is read by its id and by its key.
            Assert.Equal(3, integrators.GetIntegratorConfig("ERP").IDXMAXCONNECTERR)
            Assert.True(integrators.GetIntegratorConfig("ERP").MESTATUS)
            Assert.Equal(id, integrators.GetId("erp"))
            Assert.True(integrators.IntegratorExists("ERP"))
            info.IntegratorViewName = "vw_erp"
            ' Saving an info that already has an id updates it and returns that id.
            Assert.Equal(id, integrators.Save(info))
            ' Saving with an unknown Id returns 0 and inserts nothing; the report below still
            ' holds a single row.
            Assert.Equal(0, integrators.Save(New CLS_IntegratorConfig_Info With {.Id = 99, .ConfigurationKey = "X"}))
            Assert.Equal("vw_erp", integrators.GetSimpleReport().Rows.Cast(Of DataRow).Single()("IntegratorViewName"))
            Assert.Equal("No pudo guardarse la configuración del integrador. Variables incorrectas.", Assert.Throws(Of Exception)(Function() integrators.Save(Nothing)).Message)
            ' Delete by key returns True the first time and False once the key is gone.
            Assert.True(integrators.Delete("ERP"))
            Assert.False(integrators.Delete("ERP"))
            Assert.False(integrators.IntegratorExists("ERP"))
        End Using
    End Sub

    <Fact>
    Public Sub IntegratorBookStructureLaysItsTwelveFieldsOut()
        Dim book = New CLS_IntegratorConfig_BAL().GetBookStructure("SAT.Integrador")
        Assert.Equal("eIntegratorConfig", book.Book.Name)
        Assert.Equal(CLS_BookInfo.eStatus.Active, book.Book.Status)
        Assert.Equal("Configuración de los integradores (libro eIntegratorConfig)", book.BookDocumentation)
        Dim fields = book.Template.Fields
        ' The last of the twelve fields is CLIENTES_DESACTIVAR, placed at Y 236 with TabIndex 44.
        Assert.Equal(12, fields.Count)
        Assert.Equal({"ConfigurationKey", "CLIENTES_DESACTIVAR"}, {fields(0).FieldName, fields(11).FieldName})
        Assert.Equal({236, 44}, {fields(11).Coord_Y, fields(11).TabIndex})
    End Sub

    <Fact>
    Public Sub IntegratorPermitsSeedTheSystemAndItsFivePermissionsOnce()
        Using db As New TestDatabase
            Dim integrators As New CLS_IntegratorConfig_BAL
            ' Both calls return True, and the second adds nothing: one system row and five
            ' permissions remain.
            Assert.True(integrators.VerifyIntegratorPermits())
            Assert.True(integrators.VerifyIntegratorPermits())
            Dim system = New CLS_System().GetEntityObject(CLS_IntegratorConfig_Info.m_SystemCode)
            Dim permissions = Rows("SELECT PermissionIndex, Description, DefaultValue FROM Permissions WHERE SystemId = " & system.Id & " ORDER BY PermissionIndex")
            Assert.Equal({"ADMINISTRAR", "INSERTAR", "ACTUALIZAR", "ELIMINAR", "REPORTES"}, permissions.Rows.Cast(Of DataRow).Select(Function(r) r("Description").ToString))
            ' Of the five permissions, only ELIMINAR defaults to False.
            Assert.Equal({True, True, True, False, True}, permissions.Rows.Cast(Of DataRow).Select(Function(r) CBool(r("DefaultValue"))))
            Assert.Equal(1, Rows("SELECT * FROM Systems").Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub IntegratorProcessButtonsBecomePermissionItems()
        Using db As New TestDatabase
            Dim integrators As New CLS_IntegratorConfig_BAL
            Install(integrators)
            Dim info As New CLS_IntegratorConfig_Info With {.ConfigurationKey = "ERP"}
            ' Saves the configuration first, so that the buttons have a configuration id to bind
            ' to.
            info.Id = integrators.Save(info)
            info.ProcessButtons.Add(New CLS_ButtonInfo With {.Code = "SYNC", .Prompt = "Sincronizar"})
            ' A button whose code is blank is saved but does not become a permission item.
            info.ProcessButtons.Add(New CLS_ButtonInfo With {.Code = " ", .Prompt = "Sin código"})
            info.ProcessButtons.Add(New CLS_ButtonInfo With {.Code = "IVA", .Prompt = "Agrupar IVA", .ProgramSectionName = CLS_ButtonInfo.eSectionProgramName.eImpuestos_Agrupaciones.ToString})
            ' Saving the same three buttons a second time still returns 3.
            Assert.Equal(3, integrators.SaveBindingProcessButtons(info))
            Assert.Equal(3, integrators.SaveBindingProcessButtons(info))
            Assert.Contains(integrators.GetAllProcessButtons(info.Id), Function(b) b.Code = "SYNC" AndAlso b.IdConfiguracion = info.Id)
            Dim items = integrators.GetItemPerms(info.Id).Items
            Assert.DoesNotContain(items, Function(i) i.Code = " ")
            ' Every item sits on the eIntegratorConfig page as a CommandButton, and its
            ' description is the button's prompt.
            Assert.All(items, Sub(i) Assert.Equal({"eIntegratorConfig", "CommandButton"}, {i.PageName, i.Type}))
            Assert.Equal("Sincronizar", items.First(Function(i) i.Code = "SYNC").Description)
            ' A button with a program section gets that section's text appended to its prompt.
            Assert.Equal("Agrupar IVA EN EL TAB AGRUPACIONES DE IMPUESTOS", items.Single(Function(i) i.Code = "IVA").Description)
            ' Configuration id 0 yields an empty list.
            Assert.Empty(integrators.GetAllProcessButtons(0))
        End Using
    End Sub

    ''' <summary>
    ''' A valid field set: Grupo is both the group field and the capture id, Cargo is the charge and
    ''' Abono is the credit. Each validation case clears one of these flags.
    ''' </summary>
    Private Shared Function PolicyFields() As List(Of CLS_PolicyFieldConfigInfo)
        Return New List(Of CLS_PolicyFieldConfigInfo) From {
            New CLS_PolicyFieldConfigInfo With {.Campo = "Grupo", .IsGroup = True, .IsIdCaptura = True},
            New CLS_PolicyFieldConfigInfo With {.Campo = "Cargo", .IsCharge = True},
            New CLS_PolicyFieldConfigInfo With {.Campo = "Abono", .IsCredit = True}}
    End Function

    <Fact>
    Public Sub PolicyIsSavedWithItsFieldsReadAndSoftDeleted()
        Using db As New TestDatabase
            Dim policies As New CLS_PolicyBAL
            Dim config As New CLS_PolicyConfigInfo With {.Code = "DIARIO", .Libro = "Diario", .Descripcion = "Pólizas de diario"}
            ' Save returns the new id and also writes it into config.Id.
            Dim id = policies.Save(config, PolicyFields())
            Assert.Equal(id, config.Id)
            Assert.Equal("Diario", policies.GetPolicyInfo(id).Libro)
            ' The code lookup ignores case.
            Assert.Equal(id, policies.GetPolicyInfo("diario").Id)
            ' GetFieldsConfiguration takes the id as a string and returns the fields in their
            ' saved order.
            Assert.Equal({"Grupo", "Cargo", "Abono"}, policies.GetFieldsConfiguration(CStr(id)).Select(Function(f) f.Campo))
            Assert.True(policies.GetFieldsConfiguration(CStr(id))(0).IsIdCaptura)

            ' Saving again replaces the field list.
            Dim fields = PolicyFields()
            fields.RemoveAt(2)
            fields(0).IsCredit = True
            ' Saving with the shortened list leaves 2 fields, so the old list is replaced rather
            ' than merged.
            Assert.Equal(id, policies.Save(config, fields))
            Assert.Equal(2, policies.GetFieldsConfiguration(CStr(id)).Count)
            Assert.Equal("DIARIO", policies.GetAllConfigurations().Single.Code)
            Assert.Equal(1, policies.GetSimpleHelpTable().Rows.Count)

            Dim bookId = NewBook("Diario", "Grupo", "Cargo", "Abono")
            ' Writes three rows in groups A, B and A.
            For Each g In {"A", "B", "A"}
                SqlHelper.ExecuteNonQuery("INSERT INTO HEADER" & bookId & " (Grupo) VALUES (@g)", db.ConnectionString, New SqlParameter("@g", g))
            Next
            ' Reads the book named by config.Libro and groups its rows by the group field. Each
            ' group gets a document count: A has 2 and B has 1.
            Dim groups = policies.GetGroupHelpDocuments(config, fields)
            Assert.Equal({"A", "B"}, groups.Rows.Cast(Of DataRow).Select(Function(r) r("Grupo").ToString))
            Assert.Equal(2, CInt(groups.Rows(0)("Documentos")))

            ' The delete is soft. Id becomes negative (-id) in both the object and the table, and
            ' every lookup then skips the row.
            Assert.True(policies.Delete(config))
            Assert.Equal(-id, config.Id)
            Assert.Null(policies.GetPolicyInfo(id))
            Assert.Null(policies.GetPolicyInfo("DIARIO"))
            Assert.Empty(policies.GetAllConfigurations())
            Assert.Equal(-id, CInt(Rows("SELECT Id FROM PolicyConfig").Rows(0)(0)))
            ' A configuration with no Id cannot be deleted.
            Assert.Equal("No se pudo eliminar la configuración. No se definió un objeto para eliminar", Assert.Throws(Of Exception)(Function() policies.Delete(New CLS_PolicyConfigInfo)).Message)
        End Using
    End Sub

    <Fact>
    Public Sub PolicyConfigurationNamesTheFirstMissingPart()
        Dim policies As New CLS_PolicyBAL
        Dim config As New CLS_PolicyConfigInfo With {.Code = "DIARIO"}
        ' Wraps ConfigurationIsValid and returns the message of the exception it throws.
        Dim message = Function(c As CLS_PolicyConfigInfo, f As List(Of CLS_PolicyFieldConfigInfo)) Assert.Throws(Of Exception)(Function() policies.ConfigurationIsValid(c, f)).Message
        ' The checks run in order: a missing config, then a missing code, then an empty field
        ' list, then the group, charge, credit and capture-id flags.
        Assert.Equal("No se definió la configuración del libro de pólizas", message(Nothing, PolicyFields()))
        Assert.Equal("Es necesario definir un identificador de configuración", message(New CLS_PolicyConfigInfo, PolicyFields()))
        Assert.Equal("No se definieron campos liga para el libro de pólizas", message(config, New List(Of CLS_PolicyFieldConfigInfo)))
        Dim fields = PolicyFields()
        fields(0).IsGroup = False
        Assert.Equal("Es necesario definir un campo de grupo para el libro de pólizas", message(config, fields))
        fields = PolicyFields() : fields(1).IsCharge = False
        Assert.Equal("Es necesario definir un campo liga de cargos", message(config, fields))
        fields = PolicyFields() : fields(2).IsCredit = False
        Assert.Equal("Es necesario definir un campo liga de créditos", message(config, fields))
        fields = PolicyFields() : fields(0).IsIdCaptura = False
        Assert.Equal("Es necesario definir un campo liga de Identificador de captura", message(config, fields))
        ' A complete configuration returns True instead of throwing.
        Assert.True(policies.ConfigurationIsValid(config, PolicyFields()))
        ' Save adds its own prefix to the validation message.
        Assert.Equal("Ocurrió un error al guardar la configuración del libro de pólizas. Es necesario definir un campo liga de Identificador de captura",
                     Assert.Throws(Of Exception)(Function() policies.Save(config, fields)).Message)
    End Sub

    <Fact>
    Public Sub PolicyFoliosComeFromTheirYearMonthSeries()
        Using db As New TestDatabase
            Dim policies As New CLS_PolicyBAL
            ' No series yet: the capture's series is made, starting at folio 1.
            Assert.Equal(120200001, policies.GetNextFolio_Serie_AnioMesProceso(2012, 2, 3))
            Assert.Equal(120200002, policies.GetNextFolio_Serie_AnioMesProceso(2012, 2, 3))
            ' The series made for process 3 is coded "3" followed by the YYMM. After two folios
            ' its NextFol is 3.
            Dim serie = New CLS_MatriculaBAL().GetMatriculas("31202")
            Assert.Equal({"Palzo 3 del 1202", "3"}, {serie.Descripcion, CStr(serie.NextFol)})
            ' A year-month series takes precedence over the capture's.
            Call New CLS_MatriculaBAL().Insert(New CLS_MatriculaInfo With {.Serie = "1211", .Descripcion = "Noviembre", .NextFol = 7})
            ' Series 1211 starts at NextFol 7, giving 1211 × 100000 + 7 = 121100007, and advances
            ' to 8. No process series "31211" is created.
            Assert.Equal(121100007, policies.GetNextFolio_Serie_AnioMesProceso(2012, 11, 3))
            Assert.Equal(8, New CLS_MatriculaBAL().GetFolio("1211"))
            Assert.Null(New CLS_MatriculaBAL().GetMatriculas("31211"))
        End Using
    End Sub

    <Fact>
    Public Sub PolicyBooksGetTheirLayoutsThroughTheEngine()
        Using db As New TestDatabase
            ' Installs each policy-related internal book, so each table is named after its book.
            Install(New CLS_PolicyBAL)
            Install(New CLS_PolicyFieldConfigBAL)
            Install(New CLS_Position)
            ' Selects all rows from a possibly empty table, which still yields its column names.
            Dim columns = Function(table As String) Rows("SELECT * FROM [" & table & "]").Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToList
            ' Superset is used because the engine's own columns appear beside the book's fields.
            Assert.Superset(New HashSet(Of String) From {"Libro", "Descripcion", "CR", "Fecha", "FolioPoliza", "Serie", "Folio"}, New HashSet(Of String)(columns("Libro Interno Gestión de Pólizas")))
            Assert.Superset(New HashSet(Of String) From {"Configuracion", "Campo", "SeccionTienda", "GrupoUsuarios", "TipoMoneda", "GrupoConsolidacion", "TipoConverxion", "Activo"},
                            New HashSet(Of String)(columns("Libro Interno de Configuración de Pólizas (Campos)")))
            Assert.Superset(New HashSet(Of String) From {"CONTEXTO", "POSICION", "FECHAEFECTO", "FOLIO"}, New HashSet(Of String)(columns("Libro Interno de Posiciones")))
        End Using
    End Sub

    <Fact>
    Public Sub ProcessModulesAreSavedAndFoundInEachForm()
        Using db As New TestDatabase
            Dim processes As New CLS_ProcesoModulo_BAL
            Install(processes)
            ' A typed Nothing transaction selects the transaction overloads of Save, GetId and
            ' Exists, as opposed to the connection-string and no-argument forms.
            Dim noTransaction As SqlTransaction = Nothing
            Dim first = processes.Save(New CLS_ProcesoModulo_Info With {.Nombre = "Ventas", .Codigo = "100", .Responsable = 4})
            ' ProcesoPadre holds the parent process's id.
            Dim second = processes.Save(New CLS_ProcesoModulo_Info With {.Nombre = "Facturación", .Codigo = "110", .ProcesoPadre = first}, db.ConnectionString)
            Dim third = processes.Save(New CLS_ProcesoModulo_Info With {.Nombre = "Cobranza", .Codigo = "120", .ProcesoPadre = first}, noTransaction)
            Assert.Equal({first, second, third}, {processes.GetId("100"), processes.GetId("110", db.ConnectionString), processes.GetId("120", noTransaction)})
            Assert.True(processes.ProcesoModuloExists("110") AndAlso processes.ProcesoModuloExists("120", db.ConnectionString) AndAlso processes.ProcesoModuloExists("100", noTransaction))
            Assert.False(processes.ProcesoModuloExists("999"))

            Dim sales = processes.GetEntityObject(first)
            Assert.Equal({"Ventas", "100"}, {sales.Nombre, sales.Codigo})
            Assert.Equal(4, sales.Responsable)
            Assert.Equal(first, processes.GetEntityObject(second, db.ConnectionString).ProcesoPadre)
            sales.Nombre = "Ventas nacionales"
            Assert.Equal(first, processes.Save(sales, noTransaction))
            Assert.Equal("Ventas nacionales", processes.GetEntityObject(first).Nombre)
            ' Saving with an unknown Id returns 0, and the table stays at three rows.
            Assert.Equal(0, processes.Save(New CLS_ProcesoModulo_Info With {.Id = 99, .Codigo = "990"}, db.ConnectionString))
            Assert.Equal(3, processes.GetProcesosModulo().Rows.Count)

            ' The explicit connection form reads only while the corporate database is reached.
            [GLOBAL].ConnectionExistsDbMinetra = LORVAVEX.CLS_ENUMERATORS.eBoolean.No
            ' While the flag is No, the connection-string form returns Nothing instead of reading.
            Assert.Null(processes.GetProcesosModulo(db.ConnectionString))
            [GLOBAL].ConnectionExistsDbMinetra = LORVAVEX.CLS_ENUMERATORS.eBoolean.Ok
            Assert.Equal(3, processes.GetProcesosModulo(db.ConnectionString).Rows.Count)
            ' The flag is shared global state; this test leaves it at No.
            [GLOBAL].ConnectionExistsDbMinetra = LORVAVEX.CLS_ENUMERATORS.eBoolean.No

            Assert.Equal("No se pudo guardar el registro. No se ha definido el objeto de la entidad ProcesoModulo", Assert.Throws(Of Exception)(Function() processes.Save(Nothing, noTransaction)).Message)
        End Using
    End Sub

    <Fact>
    Public Sub ProcessCodeHelpIsCreatedOnceForTheProcessBook()
        Using db As New TestDatabase
            ' Before the process book exists, the help cannot be made and 0 is returned.
            Assert.Equal(0, CLS_ProcesoModulo_BAL.GetorCreateHelpProcessCode())
            Dim bookId = Install(New CLS_ProcesoModulo_BAL)
            Dim helpId = CLS_ProcesoModulo_BAL.GetorCreateHelpProcessCode()
            Assert.True(helpId > 0)
            ' A second call returns the same help id instead of creating another help.
            Assert.Equal(helpId, CLS_ProcesoModulo_BAL.GetorCreateHelpProcessCode())
            Dim help = New CLS_HELP().GetHelp(helpId)
            ' The help code is HELP_Proceso_ plus the book id. TableName is the book's name,
            ' because Install names the header table after the book.
            Assert.Equal({"HELP_Proceso_" & bookId, "Administración de Procesos", "Códigos de Proceso"}, {help.Code, help.TableName, help.Description})
            Assert.Equal({"Nombre", "Codigo", "ProcesoPadre"}, {help.Field1, help.Field2, help.Field3})
        End Using
    End Sub

End Class
