Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.PROCNASA.Data.GeneralTables
Imports DAL = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

''' <summary>
''' Satellite assembly books, book datasets, field bindings, book structures and the eBook log.
''' </summary>
Public Class AssemblyStructureTests
    Implements IClassFixture(Of VendorServicesHost)

    ''' <summary>
    ''' xUnit builds the VendorServicesHost fixture once for the class and passes it to each test
    ''' instance, so calling Use here runs before every test.
    ''' </summary>
    Public Sub New(Services As VendorServicesHost)
        Services.Use()
    End Sub

    ''' <summary>Stands in for an add-on assembly that inherits the base class to install its books.</summary>
    Private Class Satellite
        Inherits CLS_AssemblyStructure

        ''' <summary>
        ''' A public field rather than a fixed list, so a test can swap the declared books between
        ''' runs or set it to Nothing; GetDefaultBookStruct returns it as it stands.
        ''' </summary>
        Public Books As List(Of CLS_BookStructure)
        ''' <summary>
        ''' Records every ProgressPercent value in the order it is raised; it is never reset
        ''' automatically, so a test that runs twice clears it first.
        ''' </summary>
        Public ReadOnly Percents As New List(Of Integer)

        Public Sub New()
            ' The handler is attached once per Satellite, so every later
            ' ExecuteAssemblyBookStructure call on the same instance keeps appending to Percents.
            AddHandler ProgressPercent, Sub(p) Percents.Add(p)
        End Sub

        Public Overrides Function GetAssemblyName() As String
            ' This name comes back as each installed book's ModuleName and as the AssemblyName and
            ' ProgramCode that the install and uninstall queries below filter on.
            Return "SAT.Cobranza"
        End Function
        Public Overrides Function GetAssemblyDescription() As String
            Return "Cobranza"
        End Function
        Public Overrides Function GetAssemblyIcon() As System.Drawing.Image
            Return Nothing
        End Function
        Public Overrides Function GetAssemblyUrl() As String
            Return "http://127.0.0.1/"
        End Function
        Public Overrides Function GetDefaultBookStruct() As List(Of CLS_BookStructure)
            Return Books
        End Function
    End Class

    ''' <summary>
    ''' Builds a 50-long text field whose description equals its name; section defaults to E, and
    ''' Declared puts Cantidad in D, which is the column the later tests write into the detail
    ''' table.
    ''' </summary>
    Private Shared Function Field(name As String, Optional section As Char = "E"c) As CLS_Template_Fields
        Return New CLS_Template_Fields With {.FieldName = name, .Description = name, .FieldType = CLS_FIELD_TYPES.TEXTO, .SectionType = section, .Length = 50}
    End Function

    ''' <summary>
    ''' The identification code is the name in braces, so Declared("Cartera") gives "{Cartera}", the
    ''' value read back from AppExtAssemblyBookConfig; the template always holds Nombre and
    ''' Cantidad.
    ''' </summary>
    Private Shared Function Declared(name As String, Optional process As String = "Proceso", Optional description As String = "") As CLS_BookStructure
        Dim template As New CLS_Template With {.Description = name}
        template.Fields.Add(Field("Nombre"))
        template.Fields.Add(Field("Cantidad", "D"c))
        Return New CLS_BookStructure("{" & name & "}", New CLS_BookInfo With {.Name = name, .Description = description, .MandatoryProcess = process}, "Documentación de " & name, template)
    End Function

    Private Shared Function CreateBook(name As String) As CLS_BookInfo
        Dim changed As Boolean
        Dim s = Declared(name)
        ' Installs the book through CLS_Book directly, outside any satellite; the changed flag is
        ' ignored, and the returned id is used to reload the stored book with its table names.
        Dim id = New CLS_Book().VerifyBookStruct(s.Book, s.Template, changed)
        Return New CLS_Book().GetBook(id)
    End Function

    Private Shared Function Scalar(db As TestDatabase, sql As String) As Object
        ' COUNT(*) comes back as a Long here, which is why the counts are compared with 3L, 1L and
        ' 0L.
        Return SqlHelper.ExecuteScalar(sql, db.ConnectionString)
    End Function

    Private Shared Function Column(table As DataTable, name As String) As String()
        ' CStr turns every value into text, so the numeric nu_doc_enc column compares as {"1",
        ' "2"}; a DBNull cell would throw.
        Return table.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(name))).ToArray
    End Function

    <Fact>
    Public Sub InstallsTheSatelliteBooks()
        Using db As New TestDatabase
            Dim sat As New Satellite With {.Books = New List(Of CLS_BookStructure) From {Declared("Cartera", description:="Cartera vencida"), Declared("Pagos"), Declared("Gestores")}}
            ' Returns how many declared books were verified: three here.
            Assert.Equal(3, sat.ExecuteAssemblyBookStructure())

            Dim book = New CLS_Book().GetBook("Cartera")
            Assert.True(book.IsForModule)
            Assert.Equal({"SAT.Cobranza", "Proceso"}, {book.ModuleName, book.MandatoryProcess})
            ' Books installed by a satellite get a module template rather than an ordinary one.
            Assert.Equal(CLS_TemplateInfo.eType.ModuleTemplate, New CLS_Template(book.TemplateId).TemplateType)
            ' The header table is really created with the declared columns, not just recorded.
            Assert.True(DAL.Functions.getTableSchema(book.HeaderTableName).Columns.Contains("Nombre"))
            Assert.Equal(3L, Scalar(db, "SELECT COUNT(*) FROM AppExtAssemblyBookConfig WHERE AssemblyName = 'SAT.Cobranza'"))
            Assert.Equal("{Cartera}", Scalar(db, "SELECT IdentificationCode FROM AppExtAssemblyBookConfig WHERE BookId = " & book.Id))
            ' CInt(100 / 3) steps: the bar ends at 99.
            Assert.Equal({33, 66, 99}, sat.Percents)
            Dim row = CType(sat.ProgressTable.Rows(0), ProgressTableRow)
            ' The table's first row keeps the last value reached, 99, against a maximum of 100.
            Assert.Equal({99, 100}, {row.Value, row.Maximum})
            ' The message is the one for the last declared book, Gestores, third in the list.
            Assert.Equal("Verificando el libro Gestores...", row.Message)
        End Using
    End Sub

    <Fact>
    Public Sub ReinstallingUpdatesTheStoredBooksWithTheDeclaredSettings()
        Using db As New TestDatabase
            ' The book exists before any satellite claims it, so the reinstall must take over this
            ' row rather than add another one.
            Dim stored = CreateBook("Cartera")
            Dim sat As New Satellite With {.Books = New List(Of CLS_BookStructure) From {Declared("Cartera", "Cierre")}}
            sat.ExecuteAssemblyBookStructure()
            ' Declared a second time with another process, an extra field and new documentation;
            ' the asserts show the latest declaration wins.
            Dim again = Declared("Cartera", "Cobro")
            again.Template.Fields.Add(Field("Telefono"))
            again.BookDocumentation = "Nueva"
            sat.Books = New List(Of CLS_BookStructure) From {again}
            Assert.Equal(1, sat.ExecuteAssemblyBookStructure())

            Dim book = New CLS_Book().GetBook("Cartera")
            ' Same Id and TemplateId as the pre-existing book: neither install created a
            ' replacement.
            Assert.Equal({stored.Id, stored.TemplateId}, {book.Id, book.TemplateId})
            Assert.Equal({"SAT.Cobranza", "Cobro"}, {book.ModuleName, book.MandatoryProcess})
            ' Telefono is added as a column to the header table that already exists.
            Assert.True(DAL.Functions.getTableSchema(book.HeaderTableName).Columns.Contains("Telefono"))
            ' Two installs of the same book leave one CONF_BLOQ row and one config row, and that
            ' config row carries the newer documentation.
            Assert.Equal(1L, Scalar(db, "SELECT COUNT(*) FROM CONF_BLOQ"))
            Assert.Equal(1L, Scalar(db, "SELECT COUNT(*) FROM AppExtAssemblyBookConfig"))
            Assert.Equal("Nueva", Scalar(db, "SELECT BookDocumentation FROM AppExtAssemblyBookConfig"))

            ' Nothing declared: nothing verified, no progress.
            sat.Books = Nothing
            sat.Percents.Clear()
            Assert.Equal(0, sat.ExecuteAssemblyBookStructure())
            Assert.Empty(sat.Percents)
        End Using
    End Sub

    <Fact>
    Public Sub UninstallsTheSatellite()
        Using db As New TestDatabase
            Dim sat As New Satellite With {.Books = New List(Of CLS_BookStructure) From {Declared("Cartera")}}
            sat.ExecuteAssemblyBookStructure()
            ' Two menu entries belong to the satellite's program code and one to another program,
            ' so the cleanup can be seen to touch only its own.
            SqlHelper.ExecuteNonQuery("INSERT INTO MENU (ParentId, Code, ProgramCode) VALUES (0, '01', 'SAT.Cobranza'), (1, '0101', 'SAT.Cobranza'), (0, '02', 'OTRO')", db.ConnectionString)
            Dim satellites As New CLS_SatelliteBAL
            satellites.RegisterSatellite("SAT.Cobranza", "1.0")
            satellites.RegisterSatellite("OTRO", "1.0")

            ' The licence service refuses the unregistration; the code swallows that.
            Assert.True(sat.UnInstallSatellite(5))
            Assert.Equal("OTRO", Scalar(db, "SELECT group_concat(ProgramCode) FROM MENU"))
            Assert.Equal(0L, Scalar(db, "SELECT COUNT(*) FROM AppExtAssemblyBookConfig"))
            Assert.Equal({"OTRO"}, satellites.GetAllSatellites().Select(Function(s) s.ProgramCode).ToArray)
            ' Uninstalling removes menu, config and registration, but the book itself stays.
            Assert.NotNull(New CLS_Book().GetBook("Cartera"))
        End Using
    End Sub

    <Fact>
    Public Sub LoadsFiltersAndSavesABookDataset()
        Using db As New TestDatabase
            Dim book = CreateBook("Clientes")
            ' A freshly created book, so the header table starts empty.
            Dim ds As New CLS_BookDataset("Clientes")
            For Each name In {"Beta", "Alfa"}
                Dim row = ds.HeaderTable.NewRow
                row("Nombre") = name
                ds.HeaderTable.Rows.Add(row)
            Next
            ds.Update()
            ' Update assigns document numbers in the order the rows were added: Beta gets 1, Alfa
            ' gets 2.
            Assert.Equal({"1", "2"}, Column(ds.HeaderTable, "nu_doc_enc"))
            ' Document 1 gets one detail row and document 2 gets two, to show which details follow
            ' which header.
            SqlHelper.ExecuteNonQuery("INSERT INTO " & book.DetailTableName & " (nu_doc_enc, Cantidad) VALUES (1, '10'), (2, '20'), (2, '30')", db.ConnectionString)

            ' Filtered to Alfa, which is document 2; with the final True the details table holds
            ' only that document's rows, 20 and 30.
            ds = New CLS_BookDataset(book.Id, "Nombre = 'Alfa'", "Nombre", True)
            Assert.Equal({"Alfa"}, Column(ds.HeaderTable, "Nombre"))
            Assert.Equal({"20", "30"}, Column(ds.DetailsTable, "Cantidad"))
            ' The sort by Nombre set in the constructor is kept after refilling, hence Alfa before
            ' Beta, and the details now cover all three rows.
            ds.FillTable("nu_doc_enc > 0")
            Assert.Equal({"Alfa", "Beta"}, Column(ds.HeaderTable, "Nombre"))
            Assert.Equal(3, ds.DetailsTable.Rows.Count)
            ds.HeaderTable.Rows(0)("Nombre") = "Alfa SA"
            ds.Update()
            ' Row 0 is Alfa because of the sort, and Alfa is document 2, hence the WHERE clause.
            Assert.Equal("Alfa SA", Scalar(db, "SELECT Nombre FROM " & book.HeaderTableName & " WHERE nu_doc_enc = 2"))

            Dim tx As New CLS_SqlCommandWithTransaction(db.ConnectionString)
            ' Loaded inside the transaction, the A% filter sees only "Alfa SA".
            ds = New CLS_BookDataset("Clientes", "Nombre LIKE 'A%'", tx)
            Assert.Equal(1, ds.HeaderTable.Rows.Count)
            Dim added = ds.HeaderTable.NewRow
            added("Nombre") = "Gama"
            ds.HeaderTable.Rows.Add(added)
            ds.Update(tx)
            tx.CommitTransaction()
            ' The row added under the transaction gets the next number after 1 and 2, and is
            ' visible only after the commit.
            Assert.Equal(3L, Scalar(db, "SELECT nu_doc_enc FROM " & book.HeaderTableName & " WHERE Nombre = 'Gama'"))
        End Using
    End Sub

    <Fact>
    Public Sub BookDatasetOfAMissingBookHasNoTablesAndFailuresCarryTheCodesMessages()
        Using db As New TestDatabase
            Dim missing As New CLS_BookDataset("No existe")
            Assert.Null(missing.HeaderTable)
            ' On a book that does not exist, the header table is Nothing and Update returns
            ' without throwing.
            missing.Update()

            CreateBook("Clientes")
            Dim ds As New CLS_BookDataset("Clientes")
            ' A filter on an unknown column is rethrown as a plain Exception whose message starts
            ' with the load prefix.
            Assert.StartsWith("Error al cargar la tabla del libro: ", Assert.Throws(Of Exception)(Sub() ds.FillTable("Columna = 1")).Message)
            ' Adding a column that the stored table lacks makes the next Update fail with the
            ' update prefix.
            ds.HeaderTable.Columns.Add("Columna")
            ds.HeaderTable.Rows.Add(ds.HeaderTable.NewRow)
            Assert.StartsWith("Error al actualizar la tabla del libro: ", Assert.Throws(Of Exception)(Sub() ds.Update()).Message)
        End Using
    End Sub

    <Fact>
    Public Sub BookStructureCarriesTheBookAndRejectsIncompleteOnes()
        Dim template As New CLS_Template With {.Description = "Cartera"}
        ' Needs no database: only the property checks of CLS_BookStructure are exercised.
        Dim s As New CLS_BookStructure("{A1}", New CLS_BookInfo With {.Name = "Cartera"}, "Docs", template)
        Assert.Equal({"{A1}", "Cartera", "Docs"}, {s.IdentificationCode, s.Book.Name, s.BookDocumentation})
        Assert.Same(template, s.Template)

        For Each code In {Nothing, "", "   "}
            ' Nothing, empty and blank codes are all rejected with a NullReferenceException
            ' carrying Err_BookStructNoIdent.
            Assert.Equal(Mod_MsgErr.Err_BookStructNoIdent, Assert.Throws(Of NullReferenceException)(Sub() s.IdentificationCode = code).Message)
        Next
        ' A missing book, or one with an empty name, raises a plain Exception with
        ' Err_BookStructNoInfo.
        For Each book In {Nothing, New CLS_BookInfo With {.Name = ""}}
            Assert.Equal(Mod_MsgErr.Err_BookStructNoInfo, Assert.Throws(Of Exception)(Sub() s.Book = book).Message)
        Next
        ' The failed assignments leave the earlier valid values in place.
        Assert.Equal("{A1}", s.IdentificationCode)
        ' The constructor applies the same identification check as the setter.
        Assert.Throws(Of NullReferenceException)(Function() New CLS_BookStructure(" ", New CLS_BookInfo With {.Name = "X"}, "", Nothing))
    End Sub

    <Fact>
    Public Sub ResolvesAFieldBindingToTheBoundBook()
        Using db As New TestDatabase
            Dim master = CreateBook("Clientes")
            ' Save returns the new help's id; the help points at the master book's header table
            ' through Nombre.
            Dim helpId = New CLS_HELP().Save(New CLS_TabEstInfo With {.Description = "Lista de Clientes", .TableName = master.HeaderTableName, .Field1 = "Nombre"})
            Dim template As New CLS_Template With {.Description = "Facturas"}
            Dim bound = Field("Cliente")
            bound.Description = "Cliente de la factura"
            bound.BindingTable = helpId
            template.Fields.Add(bound)
            Dim changed As Boolean
            Call New CLS_Book().VerifyBookStruct(New CLS_BookInfo With {.Name = "Facturas"}, template, changed)

            Dim binding As New CLS_BindingBAL
            ' The bound field is found by its name with an empty description, or by its
            ' description with an empty name.
            Assert.Equal(helpId, binding.GetBindingTableId("Facturas", "Cliente", ""))
            Assert.Equal(helpId, binding.GetBindingTableId("Facturas", "", "Cliente de la factura"))
            ' The id of the book behind the help comes back as text.
            Assert.Equal(CStr(master.Id), binding.GetBindingBookTableFromId(helpId))

            Assert.Equal(0, binding.GetBindingTableId("Facturas", "Otro", "Otro"))
            ' Clientes has fields, but none of them is bound to a help, so the lookup gives 0.
            Assert.Equal(0, binding.GetBindingTableId("Clientes", "Nombre", "Nombre"))
            Assert.Null(binding.GetBindingBookTableFromId(0))
            ' An unknown help id gives Nothing rather than an error.
            Assert.Null(binding.GetBindingBookTableFromId(helpId + 1))
        End Using
    End Sub

    <Fact>
    Public Sub SavesAndReadsEbookLogEntries()
        Using db As New TestDatabase
            Dim entry As New CLS_Bitacora_Info With {.CreationDate = New Date(2024, 5, 1), .UserName = "ana", .BookId = 3, .Message = "Alta"}
            ' Save on a new entry returns its id and also writes it back into entry.Id.
            Dim id = eBOOK.BusinessLayer.CLS_Bitacora.Save(entry)
            Assert.Equal(id, entry.Id)
            entry.Message = "Cambio"
            ' Saving an entry that already has an Id updates it and returns 1; the row count stays
            ' at one.
            Assert.Equal(1, eBOOK.BusinessLayer.CLS_Bitacora.Save(entry))
            Dim read = eBOOK.BusinessLayer.CLS_Bitacora.GetEntityObject(id)
            Assert.Equal({"ana", "Cambio"}, {read.UserName, read.Message})
            Assert.Equal({3, 1}, {read.BookId, CInt(Scalar(db, "SELECT COUNT(*) FROM eBookBitacora"))})
            ' An id with no row gives Nothing.
            Assert.Null(eBOOK.BusinessLayer.CLS_Bitacora.GetEntityObject(id + 1))

            Dim ex = Assert.Throws(Of Exception)(Sub() eBOOK.BusinessLayer.CLS_Bitacora.Save(Nothing))
            ' Saving Nothing fails with Err_LogTransError2 formatted around Err_LogTransError1.
            Assert.Equal(String.Format(Mod_MsgErr.Err_LogTransError2, Mod_MsgErr.Err_LogTransError1), ex.Message)
        End Using
    End Sub

End Class
