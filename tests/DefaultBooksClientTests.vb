Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.Sinf
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.Classes
Imports DAL = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

''' <summary>
''' Default books: the client and supplier books with their helps and default screens, and the Sinf
''' permissions.
''' </summary>
Public Class DefaultBooksClientTests

    Public Sub New()
        ' Every test runs as this user. LastUser assertions expect its login, and the Sinf test
        ' relies on its Id 5, position 2 and group 3.
        [GLOBAL].gUsuario = New CLS_USUARIO With {.ID = 5, .Login = "ana", .Iniciales = "AN", .Puesto = 2, .GroupId = 3}
    End Sub

    Private Shared Function CreateBook(declared As CLS_BookStructure) As CLS_BookInfo
        Dim changed As Boolean
        ' Creates the book as the library does: VerifyBookStruct stores the declared structure,
        ' and its result is passed to GetBook to read the book back. The changed flag is not
        ' checked.
        Return New CLS_Book().GetBook(New CLS_Book().VerifyBookStruct(declared, changed))
    End Function

    Private Shared Function CreateBook(name As String, ParamArray fields() As String) As CLS_BookInfo
        Dim template As New CLS_Template With {.Description = name}
        For Each f In fields
            ' Each name becomes a text header field of length 50, in a template described by the
            ' book name.
            template.Fields.Add(New CLS_Template_Fields With {.FieldName = f, .FieldType = CLS_FIELD_TYPES.TEXTO, .SectionType = "E"c, .Length = 50})
        Next
        Return CreateBook(New CLS_BookStructure("TEST", New CLS_BookInfo With {.Name = name}, name, template))
    End Function

    ''' <summary>Installs an internal book as the internal-book verification does.</summary>
    Private Shared Sub Install(book As InternalBooks.IInternalBook)
        Dim created As Boolean
        ' Passes the book's own name, description, fields, version and fixed header table. The
        ' created flag is not checked.
        CLS_InternalBook_StructVerification.VerifyBookStruct(book.BookName, book.BookDescription, book.GetTemplateFieldStruct(), book.Version, book.FixedHeaderTable, created)
    End Sub

    Private Shared Function Field(book As CLS_BookInfo, name As String) As CLS_Template_Fields
        ' Returns the first stored header field of the book's template with that name.
        Return CLS_Template_Fields.FindBy(New CLS_Template_Fields With {.TemplateId = book.TemplateId, .FieldName = name, .SectionType = "E"c})(0)
    End Function

    Private Shared Function Column(table As DataTable, name As String) As String()
        ' CStr throws on DBNull, so only read columns that have no nulls in the rows returned.
        Return table.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(name))).ToArray
    End Function

    <Fact>
    Public Sub ClientBookIsCreatedAndItsClientsSavedAndFound()
        Using db As New TestDatabase
            Dim clients As New Client
            ' Before the client book exists, asking for the next client code throws with this
            ' message prefix.
            Assert.StartsWith("Error al Obtener consecutivo de programaciones.", Assert.Throws(Of Exception)(Function() Client.GetNextClientCode()).Message)
            Dim declared = clients.GetClientsBookStructure("MINETRA")
            ' The declared template has one field per entry of the client field collection.
            Assert.Equal(Client.ClientsFieldCollection().Count, declared.Template.Fields.Count)
            Dim book = CreateBook(declared)
            ' Name and header table are both eClient, and LastUser comes from the global user set
            ' in the constructor.
            Assert.Equal({"eClient", "eClient", "PR_TRA_InsertAvion", "ana"}, {book.Name, book.HeaderTableName, book.MandatoryProcess, book.LastUser})
            ' With the table empty, the first code is 1.
            Assert.Equal("1", Client.GetNextClientCode())

            Dim acme As New CLS_ClientInfo With {.CtaCliente = "0041", .RFC = "ACM010101AB1", .CteDes = "ACME Viajes"}
            Dim id = clients.Save(acme)
            Assert.True(id > 0)
            acme.Email = "ventas@acme.mx"
            Assert.Equal(1, clients.Save(acme))
            clients.Save(New CLS_ClientInfo With {.CtaCliente = "0042", .RFC = "BET020202CD2", .CteDes = "Beta Tours"})
            ' Saving Nothing throws with this exact message rather than returning 0.
            Assert.Equal("Error al Guardar. No se ha definido el objeto a guardar", Assert.Throws(Of Exception)(Function() clients.Save(Nothing)).Message)

            Assert.Equal("ventas@acme.mx", clients.GetClient(CLng(id)).Email)
            Assert.Equal(id, clients.GetClient("ACM010101AB1").Id)
            ' The overload taking an Id still finds the row when that Id is the row's own.
            Assert.Equal(id, clients.GetClient("ACM010101AB1", id).Id)
            Assert.Null(clients.GetClient("XXX010101XX1"))
            Assert.Equal(2, clients.GetClients().Count)
            Assert.True(clients.ClientExists("BET020202CD2"))
            Assert.False(clients.ClientExists("XXX010101XX1"))
            Assert.Equal(1, clients.UpdateObservacion(id, "Cliente frecuente"))
            Assert.Equal("Cliente frecuente", clients.GetClient(CLng(id)).Observacion)
            Assert.Equal({"0042"}, clients.FindBy(New CLS_ClientInfo With {.CteDes = "Beta Tours"}).Select(Function(c) c.CtaCliente))
            Assert.Equal(2, clients.FindBy(New CLS_ClientInfo, Nothing).Count)
            ' The help table lists both codes, 0041 first.
            Assert.Equal({"0041", "0042"}, Column(clients.GetSimpleHelpTable(), "CtaCliente"))
            Assert.Equal({"ACME Viajes"}, Column(clients.GetClientsByClave("0041"), "CteDes"))
            ' Neither saved client has an account yet, so both come back as clients without one,
            ' and 0042 is second. The next code after 0041 and 0042 is 0043.
            Assert.Equal({"0043", "0042"}, {Client.GetNextClientCode(), Column(Client.cxc_ObtenClientesSinCuenta(), "CtaCliente")(1)})
            ' Past four digits no code is handed out.
            clients.Save(New CLS_ClientInfo With {.CtaCliente = "9999", .RFC = "GAM030303EF3", .CteDes = "Gamma"})
            Assert.Throws(Of Exception)(Function() Client.GetNextClientCode())
        End Using
    End Sub

    <Fact>
    Public Sub ClientSearchTreeAndStatistics()
        Using db As New TestDatabase
            Dim clients As New Client
            CreateBook(clients.GetClientsBookStructure("MINETRA"))
            ' Rows go straight into the header table, bypassing Save. Only 0041 has an account in
            ' CTADtoSBGA, so the no-account query below returns 0042 alone.
            SqlHelper.ExecuteNonQuery("INSERT INTO eClient (CtaCliente, RFC, CteDes, CteCont, Pais, CteCiu, CveCveCta, CTADtoSBGA) VALUES " &
                "('0041', 'ACM010101AB1', 'ACME Viajes', 'Rosa Pérez', 'México', 'Guadalajara', '1', '1105'), ('0042', 'BET020202CD2', 'Beta Tours', 'Luis Gómez', 'México', 'Guadalajara', '2', NULL)", db.ConnectionString)
            ' Lower-case acme still finds the 0041 client, and the zero and empty arguments add no
            ' filter.
            Assert.Equal({"0041"}, Column(clients.GetSimpleSearchTable("acme", "", "", 0, 0, 0, 0, "", 0, 0, "", 0), "CtaCliente"))
            ' Found through the contact's surname; the other values passed here do not exclude the
            ' row.
            Assert.Equal({"0042"}, Column(clients.GetSimpleSearchTable("", "", "", 0, 0, 0, 0, "Gómez", 2, 0, "555", 9), "CtaCliente"))
            ' Nothing for every text argument applies no filter, so both rows return.
            Assert.Equal(2, clients.GetSimpleSearchTable(Nothing, Nothing, Nothing, 0, 0, 0, 0, Nothing, 0, 0, Nothing, 0).Rows.Count)
            Assert.Equal({"0042"}, Column(Client.cxc_ObtenClientesSinCuenta(), "CtaCliente"))

            Dim tree = clients.GetSimpleTreeReport()
            ' An empty row array changes nothing and returns False.
            Assert.False(clients.UpdateClientTree(New DataRow() {}))
            tree.Rows(1)("CteCiu") = "Monterrey"
            Assert.True(clients.UpdateClientTree(tree.Select("CtaCliente = '0042'")))
            ' Only the rows selected for 0042 are written back, and the next report shows the
            ' changed city in that row.
            Assert.Equal({"Guadalajara", "Monterrey"}, Column(clients.GetSimpleTreeReport(), "CteCiu"))

            For Each s In {({"0041", "HAB", "2024-03-01", "1500"}), ({"0041", "HAB", "2024-03-20", "500"}), ({"0041", "ALI", "2024-03-05", "80"}), ({"0042", "HAB", "2024-04-02", "900"})}
                SqlHelper.ExecuteNonQuery("INSERT INTO ClientStatistics (HotelId, CtaCliente, StatCode, StatDate, Amount) VALUES (7, @c, @s, @d, @a)", db.ConnectionString,
                    New SqlParameter("@c", s(0)), New SqlParameter("@s", s(1)), New SqlParameter("@d", Date.Parse(s(2))), New SqlParameter("@a", CDec(s(3))))
            Next
            ' Production sums every amount of hotel 7 in the range, whatever the stat code: 1500 +
            ' 500 + 80 = 2080 for 0041. The only 0042 amount lies after the range, so 0042 is
            ' absent.
            Dim production = clients.GetClientTreeProduction(7, #3/1/2024#, #3/31/2024#)
            Assert.Equal({"0041"}, Column(production, "CtaCliente"))
            Assert.Equal(2080D, CDec(production.Rows(0)("Produccion")))
            ' Hotel 8 has no statistics, so there are no rows.
            Assert.Equal(0, clients.GetClientTreeProduction(8, #3/1/2024#, #3/31/2024#).Rows.Count)
            ' Each requested stat code becomes its own column. Here HAB gives 1500 + 500 = 2000
            ' and ALI gives 80 for 0041, while 0042's only entry lies after the given date and
            ' leaves it out.
            Dim stats = clients.GetStatisticReport(#3/31/2024#, 7, "HAB", "ALI")
            Assert.Equal({"0041"}, Column(stats, "CtaCliente"))
            Assert.Equal({2000D, 80D}, {CDec(stats.Rows(0)("Estadistica1")), CDec(stats.Rows(0)("Estadistica2"))})
        End Using
    End Sub

    <Fact>
    Public Sub ClientHelpsAreFoundOrCreatedAndBound()
        Using db As New TestDatabase
            Dim clients As New Client
            ' Before the client and bank books exist, all three help lookups return 0.
            Assert.Equal({0, 0, 0}, {Client.GetOrCreateHelp(), Client.GetOrCreateRFCHelp(), Client.GetHelpCatalogoBancosSAT()})
            Dim bancos = CreateBook("eBancosSAT", "ClaveInterna", "Descripcion")
            Dim ejecutivos = CreateBook(CLS_EjecutivoVentasBAL.BookName, "CveEjecutivoVenta", "Nombre")
            Dim paises = CreateBook(Country.BookName, "IdPais", "Nombre")
            Dim estados = CreateBook(State.BookName, "IdEstado", "IdPais", "Nombre")
            ' The helper books are made before the client book, and the bank and sales-executive
            ' fields checked below carry helps pointing at them.
            Dim book = CreateBook(clients.GetClientsBookStructure("MINETRA"))

            Dim helps As New CLS_HELP
            Dim helpId = Client.GetOrCreateHelp()
            Dim help = helps.GetHelp(helpId)
            ' The help's Code filters by the client book's Id, and its table is the client header
            ' table.
            Assert.Equal({"AyudaBusquedaClientes", "CtaCliente", "BookId = " & book.Id, "eClient"}, {help.Description, help.Field1, help.Code, help.TableName})
            ' A second call finds the existing help rather than creating another.
            Assert.Equal(helpId, Client.GetOrCreateHelp())
            Dim rfcHelpId = Client.GetOrCreateRFCHelp()
            Assert.Equal({"RFC", "CtaCliente"}, {helps.GetHelp(rfcHelpId).Field1, helps.GetHelp(rfcHelpId).Field2})
            Assert.Equal(rfcHelpId, Client.GetOrCreateRFCHelp())
            Dim bankHelpId = Field(book, "CodigoBanco_SAT").HelpId
            ' The bank help uses a different Code form: LIBRO= followed by the bank book's Id.
            Assert.Equal("LIBRO=" & bancos.Id, helps.GetHelp(bankHelpId).Code)
            Assert.Equal(bankHelpId, Client.GetHelpCatalogoBancosSAT())
            Assert.Equal(helps.GetHelpId("AyudaEjecutivosVentas"), Field(book, "CveEjecutivoVenta").HelpId)
            Assert.Equal("BookId = " & ejecutivos.Id, helps.GetHelp(Field(book, "CveEjecutivoVenta").HelpId).Code)

            ' VerifyHelpinFields attaches country and state helps to client fields. The state help
            ' on Moneda depends on CveCveCta through its parent and filter fields.
            clients.VerifyHelpinFields()
            Assert.Equal(Country.GetOrCreateHelp(), Field(book, "CveCveCta").HelpId)
            Dim moneda = Field(book, "Moneda")
            Assert.Equal({CStr(State.GetOrCreateHelp()), "CveCveCta", "IdPais"}, {CStr(moneda.HelpId), moneda.ParentField, moneda.FilterField})
            Assert.Equal(estados.HeaderTableName, helps.GetHelp(moneda.HelpId).TableName)

            ' While no help described as AyudaCatalogoCuentaContable exists, the account field
            ' CTADtoSBGA is hidden.
            Client.cxcCampo_CveCtaContable()
            Assert.True(Field(book, "CTADtoSBGA").Hide)
            Dim accountHelp = helps.Save(New CLS_TabEstInfo With {.Description = "AyudaCatalogoCuentaContable", .Field1 = "Cuenta", .TableName = paises.HeaderTableName})
            Client.cxcCampo_CveCtaContable()
            ' Once that help exists, running the call again binds the help and unhides the field.
            ' Hide is mapped to 1 or 0 so both values fit one Integer array.
            Assert.Equal({accountHelp, 0}, {Field(book, "CTADtoSBGA").HelpId, If(Field(book, "CTADtoSBGA").Hide, 1, 0)})
            Dim executive = Field(book, "CveEjecutivoVenta")
            executive.BindingTable = accountHelp
            executive.Save()
            ' GetBindingTable reads the stored BindingTable of the named field, and a field with
            ' none gives 0.
            Assert.Equal(accountHelp, clients.GetBindingTable("CveEjecutivoVenta"))
            Assert.Equal(0, clients.GetBindingTable("Email"))
        End Using
    End Sub

    <Fact>
    Public Sub ClientDefaultScreenScheduleAndSubsetAreMadeOnce()
        Using db As New TestDatabase
            Install(New InternalBooks.CLS_SubConjuntosIntegradorBAL)
            ' The subset and schedule internal books are installed, yet all three calls below
            ' return Nothing until the client book exists.
            Install(New InternalBooks.CLS_ScheduleConfigBAL)
            Dim clients As New Client
            Assert.Null(clients.GetOrCreateDefaultSubset())
            Assert.Null(clients.GetOrCreateDefaultSchedule())
            Assert.Null(clients.GetOrCreateDefaultIntegrador())
            Dim book = CreateBook(clients.GetClientsBookStructure("MINETRA"))
            ' The books named by Cat_Sch_CRM and Cat_Sch_Progs must exist: the schedule points at
            ' the first, and the screen's tab at the second.
            Dim agenda = CreateBook(Cat_Sch_CRM.BookName, "Asunto")
            Dim programaciones = CreateBook(Cat_Sch_Progs.BookName, "CtaReferencia")

            Dim screen = clients.GetOrCreateDefaultIntegrador()
            Assert.Equal({"eIntegradorClientes", "Integrador Clientes", CStr(book.Id)}, {screen.Clave, screen.Nombre, CStr(screen.BookId)})
            Dim schedule = clients.GetOrCreateDefaultSchedule()
            ' The screen refers to the schedule, and the schedule refers to the book made for
            ' Cat_Sch_CRM.
            Assert.Equal({schedule.Id, agenda.Id}, {screen.ScheduleId, schedule.BookId})
            Dim subset = clients.GetOrCreateDefaultSubset()
            Assert.Equal({"Subconjunto Clientes", CStr(book.Id)}, {subset.Title, CStr(subset.SourceId)})
            Dim tabs As New InternalBooks.CLS_IntegradorPestanasBAL
            Dim tab = tabs.FindBy(New CLS_IntegradorPestanasInfo With {.IdConfiguracion = screen.Id}).Single
            Assert.Equal({"eProgramaciones", "CtaReferencia", CStr(programaciones.Id)}, {tab.PageName, tab.RelationFieldName, CStr(tab.BookId)})
            ' The tab links by the CtaReferencia field value, unlike the supplier screen's Child
            ' relation.
            Assert.Equal(CLS_IntegradorPestanasInfo.eRelationType.Campo, tab.RelationType)

            Assert.Equal(screen.Id, clients.GetOrCreateDefaultIntegrador().Id)
            Assert.Equal(subset.Id, clients.GetOrCreateDefaultSubset().Id)
            ' Repeated calls return the same screen and subset, and the whole tab table still has
            ' one row, so no tab is added twice.
            Assert.Single(tabs.FindBy(New CLS_IntegradorPestanasInfo))
        End Using
    End Sub

    <Fact>
    Public Sub SupplierBookAndItsSuppliers()
        Using db As New TestDatabase
            Dim bal As New CLS_SupplierBAL
            Assert.Throws(Of NullReferenceException)(Function() CLS_SupplierBAL.GetSupplierHelpConfiguration())
            Dim book = CreateBook(bal.GetBookStructure("MINETRA"))
            ' The template version must equal CLS_SupplierBAL.TemplateVersion, and LastUser comes
            ' from the global user.
            Assert.Equal({"eSupplier", "ana", CLS_SupplierBAL.TemplateVersion}, {book.Name, book.LastUser, New CLS_Template(book.TemplateId).Version})
            ' The supplier template has as many fields as the client field collection.
            Assert.Equal(Client.ClientsFieldCollection().Count, New CLS_Template(book.TemplateId).Fields.Count)
            Dim users = CreateBook(bal.GetBookStructureSupplierUsers("MINETRA"))
            Assert.Equal(Suppliers.BookName, users.Name)
            ' The supplier-users header table must have Id_Proveedor, the column the screen's
            ' Child tab relates on.
            Assert.True(DAL.Functions.getTableSchema(users.HeaderTableName).Columns.Contains("Id_Proveedor"))

            Dim papeleria As New CLS_SupplierInfo With {.RFC = "PAP030303EF3", .CteDes = "Papelería del Centro"}
            Dim id = bal.Save(papeleria)
            Assert.True(id > 0)
            papeleria.Email = "pedidos@papeleria.mx"
            ' A second save of the same object updates it and returns 1.
            Assert.Equal(1, bal.Save(papeleria))
            bal.Save(New CLS_SupplierInfo With {.RFC = "LIM040404GH4", .CteDes = "Limpieza Total"})
            Assert.Equal("pedidos@papeleria.mx", bal.GetSupplier(id).Email)
            Assert.Equal(id, bal.GetEntityObjectByRfc("PAP030303EF3").Id)
            Assert.Equal(2, bal.GetSuppliers().Count)
            Assert.Equal(1, bal.UpdateObservacion(id, "Entrega en 48 h"))
            Assert.Equal("Entrega en 48 h", bal.GetSupplier(id).Observacion)
            Assert.Equal({"LIM040404GH4"}, bal.FindBy(New CLS_SupplierInfo With {.CteDes = "Limpieza Total"}).Select(Function(s) s.RFC))
            Dim transaction As New CLS_SqlCommandWithTransaction(db.ConnectionString)
            ' FindBy also runs inside a caller-owned transaction, which the test commits itself
            ' afterwards.
            Assert.Equal(id, bal.FindBy(New CLS_SupplierInfo With {.RFC = "PAP030303EF3"}, transaction).Single.Id)
            transaction.CommitTransaction()

            Dim helpId = CLS_SupplierBAL.GetSupplierHelpConfiguration()
            Dim help = New CLS_HELP().GetHelp(helpId)
            ' Unlike the client help, the Code has the form Template=<book Id>;Query=NULL, and
            ' Field2 holds the name column.
            Assert.Equal({"AyudaBusquedaProveedores", "RFC", "CteDes", "Template=" & book.Id & ";Query=NULL", book.HeaderTableName}, {help.Description, help.Field1, help.Field2, help.Code, help.TableName})
            ' A second call reuses the same help.
            Assert.Equal(helpId, CLS_SupplierBAL.GetSupplierHelpConfiguration())
            Assert.False(CLS_SupplierBAL.VerifyData())
        End Using
    End Sub

    <Fact>
    Public Sub SupplierDefaultScreenAndSubsetAreMadeOnce()
        Using db As New TestDatabase
            Install(New InternalBooks.CLS_SubConjuntosIntegradorBAL)
            Dim bal As New CLS_SupplierBAL
            Assert.Null(bal.GetOrCreateDefaultSubset())
            Assert.Null(bal.GetOrCreateDefaultIntegrador())
            Dim book = CreateBook(bal.GetBookStructure("MINETRA"))
            Dim users = CreateBook(bal.GetBookStructureSupplierUsers("MINETRA"))

            Dim screen = bal.GetOrCreateDefaultIntegrador()
            Assert.Equal({"eIntegradorProveedores", CStr(book.Id)}, {screen.Clave, CStr(screen.BookId)})
            Dim subset = bal.GetOrCreateDefaultSubset()
            Assert.Equal({"eSubconjuntoProveedores", "S. de Proveedores", CStr(book.Id)}, {subset.Code, subset.Title, CStr(subset.SourceId)})
            Dim tabs As New InternalBooks.CLS_IntegradorPestanasBAL
            Dim tab = tabs.FindBy(New CLS_IntegradorPestanasInfo With {.IdConfiguracion = screen.Id}).Single
            Assert.Equal({"eSupplierUsers", "Usuarios", "Id_Proveedor", CStr(users.Id)}, {tab.PageName, tab.PageDescription, tab.RelationFieldName, CStr(tab.BookId)})
            ' The users tab relates as Child through Id_Proveedor rather than by field value.
            Assert.Equal(CLS_IntegradorPestanasInfo.eRelationType.Child, tab.RelationType)
            Assert.Equal(screen.Id, bal.GetOrCreateDefaultIntegrador().Id)
            Assert.Equal(subset.Id, bal.GetOrCreateDefaultSubset().Id)
            ' Both objects are reused, and only one tab exists after repeated calls.
            Assert.Single(tabs.FindBy(New CLS_IntegradorPestanasInfo))
        End Using
    End Sub

    <Fact>
    Public Sub SinfPermissionsAreCreatedOnceAndReadForTheUser()
        Using db As New TestDatabase
            Dim permissions As New CLS_PermissionBAL
            ' Before the Sinf system is registered, the user holds no permission object.
            Assert.Null(permissions.GetUserPermissionsOverSinf())
            permissions.VerifySinfPermissions()
            ' Called twice so the count below shows that the system is registered only once.
            permissions.VerifySinfPermissions()
            Assert.Equal(1, CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM Systems WHERE Code = 'eBookSinf'", db.ConnectionString)))
            ' Two permissions are defined, returned in index order.
            Assert.Equal({"Generales", "Respaldos"}, Column(SqlHelper.ExecuteDatatable("SELECT Description FROM Permissions ORDER BY PermissionIndex", db.ConnectionString), "Description"))
            Dim held = permissions.GetUserPermissionsOverSinf()
            ' Without grants, indexes 0 and 1 default to True and index 2 to False.
            Assert.Equal({True, True, False}, {held.Permiso(0), held.Permiso(1), held.Permiso(2)})

            ' The host's grants replace the defaults: the user's over the position's, that over the group's.
            Dim system = SqlHelper.ExecuteScalar("SELECT Id FROM Systems WHERE Code = 'eBookSinf'", db.ConnectionString)
            ' Each grant lists index, user Id, position, group Id and value. Nothing becomes
            ' DBNull, so that level does not apply.
            For Each grant As Object() In {New Object() {0, Nothing, Nothing, 3, False}, New Object() {1, Nothing, 2, Nothing, False}, New Object() {2, Nothing, 2, Nothing, True}, New Object() {1, 5, Nothing, Nothing, True}}
                SqlHelper.ExecuteNonQuery("INSERT INTO PermissionGrants (SystemId, PermissionIndex, UserId, Puesto, GroupId, Value) VALUES (@s, @i, @u, @p, @g, @v)", db.ConnectionString, New SqlParameter("@s", system),
                    New SqlParameter("@i", grant(0)), New SqlParameter("@u", If(grant(1), DBNull.Value)), New SqlParameter("@p", If(grant(2), DBNull.Value)), New SqlParameter("@g", If(grant(3), DBNull.Value)), New SqlParameter("@v", grant(4)))
            Next
            held = permissions.GetUserPermissionsOverSinf()
            ' For user 5, position 2, group 3: index 0 takes the group grant False, index 1 takes
            ' the user's True over the position's False, and index 2 takes the position's True.
            Assert.Equal({False, True, True}, {held.Permiso(0), held.Permiso(1), held.Permiso(2)})
            [GLOBAL].gUsuario = New CLS_USUARIO With {.ID = 6, .Puesto = 2}
            held = permissions.GetUserPermissionsOverSinf()
            ' User 6 has position 2 and no group set. Index 0 matches no grant and keeps the
            ' default True, index 1 gets the position's False, and index 2 gets the position's
            ' True.
            Assert.Equal({True, False, True}, {held.Permiso(0), held.Permiso(1), held.Permiso(2)})
        End Using
    End Sub

End Class
