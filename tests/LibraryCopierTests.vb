Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.Classes

''' <summary>
''' The library copier (CLS_ChkLibrary_BAL): menus, ribbon items, reports and what they reference,
''' from one library (an Estuder and a System database) to another.
''' </summary>
Public Class LibraryCopierTests

    ''' <summary>
    ''' A library: its Estuder and System databases, each a fresh file from the schema. The host
    ''' (GLOBAL.CONFIG) works in the library made last.
    ''' </summary>
    Private NotInheritable Class Library
        Implements IDisposable

        ''' <summary>
        ''' Each field creates its own fresh database. Field initializers run before the constructor
        ''' body, so both databases exist when the constructor points the host at them.
        ''' </summary>
        Public ReadOnly EstuderDb As New TestDatabase
        Public ReadOnly SystemDb As New TestDatabase
        ''' <summary>
        ''' Config bundles both connection strings with project code PRY. It is what SaveMenu,
        ''' SaveRibbon and the clean-ups receive to tell the source library from the target.
        ''' </summary>
        Public ReadOnly Config As New CLS_Config99 With {.EstuderConnectionString = EstuderDb.ConnectionString, .SystemConnectionString = SystemDb.ConnectionString, .ProjectCode = "PRY"}

        Public Sub New()
            ' Pointing the host here matters for objects built without a ConnectionString, such as
            ' CLS_RibbonConfiguration, CLS_TemplateFilters and the task lists, which work through
            ' GLOBAL.CONFIG. With two libraries in one Using, the one declared second wins.
            [GLOBAL].CONFIG.EstuderConnectionString = Estuder
            [GLOBAL].CONFIG.SystemConnectionString = System
        End Sub

        Public ReadOnly Property Estuder As String
            Get
                Return EstuderDb.ConnectionString
            End Get
        End Property

        Public ReadOnly Property System As String
            Get
                Return SystemDb.ConnectionString
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Both databases are disposed together, so a single Using frees a whole library.
            EstuderDb.Dispose()
            SystemDb.Dispose()
        End Sub

    End Class

    Public Sub New()
        ' xUnit builds a new instance of the test class for each test, so every test starts with
        ' this signed-in user.
        [GLOBAL].gUsuario = New CLS_USUARIO With {.ID = 3, .Login = "ana", .Iniciales = "AN"}
    End Sub

    Private Shared Function Rows(Sql As String, ConnectionString As String) As String()
        ' Flattens each row to its values joined by |, so whole tables compare as string arrays. A
        ' NULL comes out empty, as in 1|Reportes|1|1||0.
        Return SqlHelper.ExecuteDatatable(Sql, ConnectionString).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray
    End Function

    Private Shared Function Book(Library As Library, Name As String) As Integer
        Dim changed As Boolean
        ' Creates a plain book in the library's System database and answers its id. In a fresh
        ' library books number from 1, and that number is the n in the HEADERn and DETAILn names
        ' the assertions expect.
        Return New CLS_Book With {.ConnectionString = Library.System}.VerifyBookStruct(New CLS_BookInfo With {.Name = Name}, New CLS_Template With {.Description = Name}, changed)
    End Function

    ''' <summary>Creates an internal book's tables through the engine, named after the book.</summary>
    Private Shared Sub Install(Library As Library, InternalBook As IInternalBook)
        Dim changed As Boolean
        ' Unlike Book, this marks the book as internal and names its header and _HIS detail tables
        ' after it, using the book's own field list.
        Call New CLS_Book With {.ConnectionString = Library.System}.VerifyBookStruct(New CLS_BookInfo With {.Name = InternalBook.BookName, .IsInternalBook = True,
            .HeaderTableName = InternalBook.BookName, .DetailTableName = InternalBook.BookName & "_HIS"}, New CLS_Template With {.Description = InternalBook.BookName, .Fields = InternalBook.GetTemplateFieldStruct()}, changed)
    End Sub

    Private Shared Function Help(Library As Library, Description As String, TableName As String, Optional FilterId As Integer = 0) As Integer
        ' Saves a help over TableName keyed on the Codigo field, optionally bound to a filter, and
        ' answers its id.
        Return New CLS_HELP With {.ConnectionString = Library.System}.Save(New CLS_TabEstInfo With {.Description = Description, .TableName = TableName, .Field1 = "Codigo", .FilterId = FilterId})
    End Function

    Private Shared Function Reports(Library As Library) As CLS_ReportBAL
        Return New CLS_ReportBAL With {.ConnectionString = Library.System}
    End Function

    Private Shared Function Report(Library As Library, Name As String, Sql As String, ParamArray HelpIds As Integer()) As Integer
        ' Saves the report with one question per help id, each named F plus that id, so the
        ' report's questions name the helps the copier must carry along.
        Return Reports(Library).Save(New CLS_ReportInfo With {.Name = Name, .Description = Name, .SQLStatement = Sql},
            HelpIds.Select(Function(h) New CLS_ReportQuestionInfo With {.FilterName = "F" & h, .HelpId = h}).ToList)
    End Function

    Private Shared Function Menu(Library As Library) As CLS_MENU
        ' Menus live in the Estuder database, while books, reports and helps live in System.
        Return New CLS_MENU With {.ConnectionString = Library.Estuder}
    End Function

    ''' <summary>A copier that knows the source's menu (Id, ParentId, Code), as its callers fill it.</summary>
    Private Shared Function Copier(Source As Library) As CLS_ChkLibrary_BAL
        ' Menus is a snapshot taken when the copier is built. A menu item saved afterwards needs a
        ' new copier, as the view case further down does.
        Return New CLS_ChkLibrary_BAL With {.Menus = SqlHelper.ExecuteDatatable("SELECT Id, ParentId, Code FROM MENU", Source.Estuder)}
    End Function

    ''' <summary>Saves the option type in both libraries; answers the source's id.</summary>
    Private Shared Function OptionType(Target As Library, Source As Library, Code As String) As Integer
        ' Saved in the target first, so the target already has an option type with this code when
        ' an option of it is copied. The menu options carry the source's id.
        Call New CLS_OptionType With {.ConnectionString = Target.Estuder}.Save(New CLS_OptionTypeInfo With {.OptionType = Code})
        Return New CLS_OptionType With {.ConnectionString = Source.Estuder}.Save(New CLS_OptionTypeInfo With {.OptionType = Code})
    End Function

    Private Shared Sub InstallProgram(Library As Library, ProgramCode As String)
        ' Registers the program code in the library's System database. SaveMenu copies an item
        ' only when the target has registered the item's program.
        Call New CLS_SatelliteBAL With {.ConnectionString = Library.System}.RegisterSatellite(ProgramCode, "1.0")
    End Sub

    <Fact>
    Public Sub CopyReportTakesItsHelpsAlongAndNamesItsBookTables()
        Using target As New Library, source As New Library
            ' The target's Ventas is its second book, so its header table is HEADER2.
            Book(target, "Compras")
            Book(target, "Ventas")
            Book(source, "Ventas")
            Dim clientes = Help(source, "Clientes", "CLIENTES")
            Dim zonas = Help(source, "Zonas", "ZONAS")
            ' Zonas exists in both libraries and Clientes only in the source, so the copy must
            ' reuse one help and add the other.
            Dim targetZonas = Help(target, "Zonas", "ZONAS")
            Dim books = "<Books>" & vbCrLf & "Ventas" & vbCrLf & "</Books>"
            ' The <Books> block names the books the SQL uses, and CopyReport rewrites each listed
            ' name in the statement to that book's table in the target.
            Dim id = Report(source, "Ventas por cliente", books & vbCrLf & "SELECT * FROM Ventas", clientes, zonas)
            Dim chk As New CLS_ChkLibrary_BAL With {.ConnectionString = source.System}

            ' With Nothing and False as the last two arguments, the source statement is kept and
            ' rewritten for the target.
            Dim copy = chk.CopyReport(id, "Ventas 2024", target.System, Nothing, False)
            ' The listed book's name becomes its header table in the target; the list stays in front.
            Assert.Equal(books & vbCrLf & "SELECT * FROM HEADER2", Reports(target).GetReport(copy).SQLStatement)
            ' A help the target has (by description) is reused, a missing one is added.
            Dim helps As New CLS_HELP With {.ConnectionString = target.System}
            ' The target held only Zonas, so the added Clientes help gets id 2 while Zonas keeps
            ' the target's own id. The order follows the report's questions.
            Assert.Equal({"2|Clientes", targetZonas & "|Zonas"}, Reports(target).GetReportVariables(copy).Select(Function(q) q.HelpId & "|" & helps.GetHelp(q.HelpId).Description))

            ' Overwriting takes the caller's statement.
            Assert.Equal("SELECT 1", Reports(target).GetReport(chk.CopyReport(id, "Ventas SQL", target.System, "SELECT 1", True)).SQLStatement)
            ' An id the source does not have throws rather than answering 0.
            Assert.Equal("Error, el reporte que selecciono no existe en base de datos", Assert.Throws(Of Exception)(Function() chk.CopyReport(id + 1, "x", target.System, Nothing, False)).Message)

            ' A book listed with its kind names that table of the book.
            Dim detail = "<Books>" & vbCrLf & "Ventas|DETAIL" & vbCrLf & "</Books>"
            Dim detailCopy = chk.CopyReport(Report(source, "Detalle de ventas", detail & vbCrLf & "SELECT * FROM Ventas"), "Detalle 2024", target.System, Nothing, False)
            Assert.Equal(detail & vbCrLf & "SELECT * FROM DETAIL2", Reports(target).GetReport(detailCopy).SQLStatement)
        End Using
    End Sub

    <Fact>
    Public Sub GetReportStringGivesACopiedBookItsOwnTablesWhenItsTableIsTaken()
        Using target As New Library, source As New Library
            Book(target, "Compras")
            Book(target, "Ventas")
            Book(source, "Ventas")
            Book(source, "Inventario")

            ' Inventario's HEADER2 and DETAIL2 are the target's Ventas tables: the copy gets its own.
            Assert.Equal("SELECT * FROM HEADER3 H, DETAIL3 D", New CLS_ChkLibrary_BAL().GetReportString("select * from HEADER2 h, DETAIL2 d", source.System, target.System, True))
            ' Book 1's table is not taken for the start of book 12's.
            For n = 3 To 12
                Book(source, "Libro" & n)
            Next
            ' HEADER1 is the source's Ventas, which is book 2 in the target, so it becomes
            ' HEADER2. HEADER12 clashes with nothing in the two-book target and stays as it is.
            Assert.Equal("SELECT * FROM HEADER2 A, HEADER12 B", New CLS_ChkLibrary_BAL().GetReportString("select * from HEADER1 a, HEADER12 b", source.System, target.System, True))
        End Using
    End Sub

    <Fact>
    Public Sub SaveMenuCopiesAnItemWithItsParentsWhenItsProgramIsInstalled()
        Using target As New Library, source As New Library
            Dim reportType = OptionType(target, source, "AR")
            ' The target already has one report, so the copied Ventas report lands as id 2.
            Report(target, "Otro", "select 1")
            Dim ventas = Report(source, "Ventas", "select * from ventas")
            Dim menus = Menu(source)
            Dim root = menus.SaveItem(New CLS_MenuInfo With {.Code = "1", .ProgramCode = "VTA", .IsActive = True}, Nothing)
            Dim item = menus.SaveItem(New CLS_MenuInfo With {.ParentId = root, .Code = "1a", .IsActive = True},
                New CLS_MenuOptionInfo With {.ItemType = reportType, .ShortDescription = "Ventas", .LongDescription = CStr(ventas), .Parameters = "nameReporte=Ventas|"})
            ' This is a second branch under program CXC, which the target never registers.
            Dim other = menus.SaveItem(New CLS_MenuInfo With {.Code = "2", .ProgramCode = "CXC", .IsActive = True}, Nothing)
            Dim otherItem = menus.SaveItem(New CLS_MenuInfo With {.ParentId = other, .Code = "2a", .IsActive = True}, Nothing)
            InstallProgram(target, "VTA")
            Dim chk = Copier(source)

            ' SaveMenu answers the new item's id as an object, hence CInt. The item's parent,
            ' which the target lacks, is copied first and takes id 1.
            Dim copied = CInt(chk.SaveMenu(item, source.Config, target.Config, False))
            ' The item hangs from its copied parent, with its code rebuilt and the parent's program.
            Assert.Equal({"1|0|1|VTA", copied & "|1|1-1|VTA"}, Rows("SELECT Id, ParentId, Code, ProgramCode FROM MENU ORDER BY Id", target.Estuder))
            ' Its option opens the report, copied into the target under a new id.
            Dim copiedReport = Reports(target).GetId("Ventas")
            Assert.Equal(2, copiedReport)
            ' Both LongDescription and Parameters end up holding the copied report's id, replacing
            ' the source id and the nameReporte text.
            Assert.Equal({String.Join("|", copied, "Ventas", copiedReport, copiedReport)}, Rows("SELECT MenuId, ShortDescription, LongDescription, Parameters FROM MENU_FILE", target.Estuder))
            ' With no <Books> block, the statement is only upper-cased.
            Assert.Equal("SELECT * FROM VENTAS", Reports(target).GetReport(copiedReport).SQLStatement)

            ' An item of a program the target lacks is not copied.
            Assert.Equal(0, CInt(chk.SaveMenu(otherItem, source.Config, target.Config, False)))
            Assert.Equal(2, Rows("SELECT Id FROM MENU", target.Estuder).Length)

            ' A root item among siblings whose codes all end in a digit keeps its code and its own program.
            Assert.Equal(1, CInt(chk.SaveMenu(root, source.Config, target.Config, True)))
            Assert.Equal({"1|0|1|VTA", copied & "|1|1-1|VTA"}, Rows("SELECT Id, ParentId, Code, ProgramCode FROM MENU ORDER BY Id", target.Estuder))
        End Using
    End Sub

    <Fact>
    Public Sub SaveMenuPointsABookOptionAtTheTargetsBookCopyingAMissingOne()
        Using target As New Library, source As New Library
            Dim bookType = OptionType(target, source, "OPL")
            Book(target, "Compras")
            Book(target, "Ventas")
            Dim menus = Menu(source)
            Dim root = menus.SaveItem(New CLS_MenuInfo With {.Code = "1", .ProgramCode = "VTA", .IsActive = True}, Nothing)
            ' Book is called inside the lambda before each SaveItem, so the source's Ventas is
            ' book 1 and Almacen book 2, and each option's LongDescription holds that source id.
            ' The item codes come out as 1a and 1b.
            Dim items = {"Ventas", "Almacen"}.Select(Function(name, i) menus.SaveItem(New CLS_MenuInfo With {.ParentId = root, .Code = "1" & Chr(97 + i), .IsActive = True},
                New CLS_MenuOptionInfo With {.ItemType = bookType, .ShortDescription = name, .LongDescription = CStr(Book(source, name)), .Parameters = String.Empty})).ToArray
            InstallProgram(target, "VTA")
            Dim chk = Copier(source)

            Dim copied = items.Select(Function(item) CInt(chk.SaveMenu(item, source.Config, target.Config, False))).ToArray
            ' Ventas opens the target's own book; Almacen, which only the source had, its new copy.
            Dim targetBooks As New CLS_Book With {.ConnectionString = target.System}
            ' Almacen was absent from the target's two books, so its copy is book 3.
            Assert.Equal(3, targetBooks.GetId("Almacen"))
            Assert.Equal({copied(0) & "|2", copied(1) & "|3"}, Rows("SELECT MenuId, LongDescription FROM MENU_FILE ORDER BY MenuId", target.Estuder))

            ' A view over Ventas is copied with the parent view the target lacks, both on the target's Ventas.
            Dim baseView = New CLS_View With {.ConnectionString = source.System, .Description = "Base", .BookId = 1}.Save()
            ' Both views sit on the source's book 1, Ventas, and the second view's ParentTemplate
            ' points at the first.
            Dim view = New CLS_View With {.ConnectionString = source.System, .Description = "Ventas del mes", .BookId = 1, .ParentTemplate = baseView}.Save()
            Dim viewItem = menus.SaveItem(New CLS_MenuInfo With {.ParentId = root, .Code = "1c", .IsActive = True},
                New CLS_MenuOptionInfo With {.ItemType = OptionType(target, source, "OP5"), .ShortDescription = "Ventas del mes", .LongDescription = CStr(view), .Parameters = String.Empty})
            ' The copier is rebuilt so that its menu snapshot includes viewItem.
            chk = Copier(source)
            chk.SaveMenu(viewItem, source.Config, target.Config, False)
            ' Both views move to the target's Ventas, book 2, with the parent copied first, so the
            ' child's ParentTemplate becomes the copy's id 1.
            Assert.Equal({"1|Base|2|0", "2|Ventas del mes|2|1"}, Rows("SELECT Id, Description, BookId, ParentTemplate FROM VIEWS ORDER BY Id", target.System))
        End Using
    End Sub

    <Fact>
    Public Sub SaveRibbonCopiesAnItemWithItsPageGroupAndMenuItem()
        Using target As New Library, source As New Library
            Dim menus = Menu(source)
            Dim menuItem = menus.SaveItem(New CLS_MenuInfo With {.ParentId = menus.SaveItem(New CLS_MenuInfo With {.Code = "1", .ProgramCode = "VTA", .IsActive = True}, Nothing), .Code = "1a", .IsActive = True}, Nothing)
            ' With no connection string, the ribbon writes to the host's Estuder database. That is
            ' the source's, since source was the library made last.
            Dim ribbon As New CLS_RibbonConfiguration
            Dim page = ribbon.SaveParents(New CLS_RibbonConfigurationInfo With {.Descripcion = "Inicio", .ProgramCode = "VTA"})
            Dim group = ribbon.SaveParents(New CLS_RibbonConfigurationInfo With {.Descripcion = "Reportes", .ItemType = CLS_RibbonConfigurationInfo.eTypeItem.Group, .ParentId = page})
            Dim item = ribbon.SaveChild(New CLS_RibbonConfigurationInfo With {.Descripcion = "Ventas", .ItemType = CLS_RibbonConfigurationInfo.eTypeItem.Item, .ParentId = group, .MenuOptionId = menuItem})
            InstallProgram(target, "VTA")
            Dim chk = Copier(source)
            ' Like Menus, the ribbon table handed to the copier is a snapshot of the source's
            ' rows.
            chk.Ribbon = ribbon.GetSimpleTable()

            ' Copying the item alone brings its group and page along, as well as its menu item
            ' together with that item's parent.
            Dim copied = chk.SaveRibbon(item, source.Config, target.Config, False)
            ' Page, group and item in their places; the item opens the menu item copied along, and
            ' takes the page's program.
            Dim layout = "SELECT ItemType, Descripcion, ParentId, [Order], ProgramCode, MenuOptionId FROM RibbonConfiguration ORDER BY Id"
            ' Reading the rows: the page has ItemType 0 and no parent. The group, ItemType 1,
            ' hangs from 1 and has no program of its own, shown as the empty field. The item,
            ' ItemType 2, hangs from 2 and points at menu item 2.
            Assert.Equal({"0|Inicio|0|0|VTA|0", "1|Reportes|1|1||0", "2|Ventas|2|1|VTA|2"}, Rows(layout, target.Estuder))
            Assert.Equal(3, copied)
            Assert.Equal({"1|0|1", "2|1|1-1"}, Rows("SELECT Id, ParentId, Code FROM MENU ORDER BY Id", target.Estuder))

            ' Copied again without overwriting, the group is found and its stored order is read
            ' under a hidden column name; overwriting rewrites the same elements.
            Assert.Contains("aox1960342480", Assert.ThrowsAny(Of Exception)(Function() chk.SaveRibbon(item, source.Config, target.Config, False)).Message)
            Assert.Equal(copied, chk.SaveRibbon(item, source.Config, target.Config, True))
            Assert.Equal(3, Rows(layout, target.Estuder).Length)
        End Using
    End Sub

    <Fact>
    Public Sub GetOrCreateHelpAndFilterNameTheTargetsTablesAndViews()
        Using target As New Library, source As New Library
            ' TemplateFilters keeps its conditions in an internal book, so both libraries need it
            ' installed before filters can be saved or copied.
            For Each library In {source, target}
                Install(library, New CLS_TemplateFilters)
            Next
            ' Pedidos comes first in the target, so the target's Clientes is book 2 and its tables
            ' differ from those of the source's book 1.
            Book(target, "Pedidos")
            Dim clientesBook = New CLS_Book With {.ConnectionString = source.System}.GetBook(Book(source, "Clientes"))
            Dim targetBook = New CLS_Book With {.ConnectionString = target.System}.GetBook(Book(target, "Clientes"))
            Dim clientesTable = clientesBook.HeaderTableName, targetTable = targetBook.HeaderTableName
            ' The target already has a view and a filter, so the copied view and filter both get
            ' id 2.
            Call New CLS_View With {.ConnectionString = target.System, .Description = "Otra"}.Save()
            Dim view = New CLS_View With {.ConnectionString = source.System, .Description = "Vista clientes"}.Save()
            ' CLS_TemplateFilters has no connection string and works through GLOBAL.CONFIG, so the
            ' host is switched to the target for this save and then back to the source.
            [GLOBAL].CONFIG.SystemConnectionString = target.System
            Call New CLS_TemplateFilters With {.FilterDescription = "Otro"}.Save()
            [GLOBAL].CONFIG.SystemConnectionString = source.System
            Dim filter = New CLS_TemplateFilters With {.TemplateId = view, .FilterDescription = "Clientes activos", .FilterSelection = "[Estado] = 'A'",
                .FilterCollection = New List(Of CLS_TemplateFilters_Detail) From {New CLS_TemplateFilters_Detail With {.FieldName = "Estado", .FieldBookType = "CARACTER", .Operator = "=", .DefValue = "A"}}}.Save()
            Dim clientes = Help(source, "Clientes", clientesTable, filter)
            Dim chk As New CLS_ChkLibrary_BAL

            ' The help is copied with its filter, and the filter is copied with the view named by
            ' its TemplateId.
            Dim copied = chk.GetOrCreateHelp(clientes, source.System, target.System, False)
            ' The help names the target's table of the same book, and its filter, copied along with
            ' the view it was made for.
            Dim info = New CLS_HELP With {.ConnectionString = target.System}.GetHelp(copied)
            Assert.NotEqual(clientesTable, targetTable)
            Assert.Equal({"Clientes", targetTable, "2"}, {info.Description, info.TableName, CStr(info.FilterId)})
            ' Switched again so that the filter and view constructors read from the target.
            [GLOBAL].CONFIG.SystemConnectionString = target.System
            Dim targetFilter As New CLS_TemplateFilters(info.FilterId)
            Assert.Equal({"Clientes activos", "[Estado] = 'A'", "Estado"}, {targetFilter.FilterDescription, targetFilter.FilterSelection, targetFilter.FilterCollection.Single.FieldName})
            Assert.Equal("Vista clientes", New CLS_View(targetFilter.TemplateId).Description)

            ' Found by description, they are not copied again.
            Assert.Equal(copied, chk.GetOrCreateHelp(clientes, source.System, target.System, False))
            Assert.Equal(info.FilterId, chk.GetOrCreateFilter(filter, source.System, target.System, False))
            ' The target still holds one help after the repeated call.
            Assert.Single(Rows("SELECT Id FROM TAB_EST", target.System))

            ' A help on a detail table names the target's detail table of the same book.
            Dim detail = chk.GetOrCreateHelp(Help(source, "Detalle clientes", clientesBook.DetailTableName), source.System, target.System, False)
            Assert.Equal(targetBook.DetailTableName, New CLS_HELP With {.ConnectionString = target.System}.GetHelp(detail).TableName)
        End Using
    End Sub

    <Fact>
    Public Sub GetOrCreateProcedureCopiesItsParameters()
        Using target As New Library, source As New Library
            For Each library In {source, target}
                Install(library, New CLS_ProgramParametersBAL)
            Next
            ' An existing procedure in the target makes the copy's id 2.
            Call New CLS_ProceduresDbBAL With {.ConnectionString = target.System}.Save(New CLS_ProceduresDbInfo With {.Code = "OTRO", .Name = "Otro"})
            Dim procedure = New CLS_ProceduresDbBAL With {.ConnectionString = source.System}.Save(New CLS_ProceduresDbInfo With {.Code = "CIERRE", .Name = "Cierre contable"})
            Dim parameters As New CLS_ProgramParametersBAL With {.ConnectionString = source.System}
            parameters.Save(New CLS_ProgramParametersInfo With {.Name = "Periodo", .Description = "Periodo contable", .ProcedureId = procedure})
            parameters.Save(New CLS_ProgramParametersInfo With {.Name = "Moneda", .ProcedureId = procedure})
            Dim chk As New CLS_ChkLibrary_BAL

            ' Answers the target's id, 2, and the procedure's parameters come along under it.
            Dim copied = chk.GetOrCreateProcedure(procedure, source.System, target.System, False)
            Assert.Equal(2, copied)
            Assert.Equal("CIERRE|Cierre contable", String.Join("|", Rows("SELECT Code, Name FROM ProceduresDb WHERE Id = 2", target.System)))
            ' The parameters keep their saving order, and Moneda, which had no description, shows
            ' an empty one.
            Assert.Equal({"Periodo|Periodo contable", "Moneda|"},
                New CLS_ProgramParametersBAL With {.ConnectionString = target.System}.GetEntityObjectsList(copied).Select(Function(p) p.Name & "|" & p.Description))

            ' Found by its code, from its id or its name, it is not copied again.
            Assert.Equal(copied, chk.GetOrCreateProcedure("Cierre contable", source.System, target.System, False))
            ' The parameters were not copied a second time.
            Assert.Equal(2, Rows("SELECT Id FROM ProgramParameters", target.System).Length)
        End Using
    End Sub

    <Fact>
    Public Sub GetOrCreateDefaultSubsetPointsAtTheTargetsSourceAndTemplate()
        Using target As New Library, source As New Library
            Report(target, "Ventas", "select 1")
            Dim cartera = Report(target, "Cartera", "select 2")
            Call New CLS_EmailTemplate With {.ConnectionString = target.System}.Save(New CLS_EmailTemplateInfo With {.Name = "Bienvenida"})
            Dim aviso = New CLS_EmailTemplate With {.ConnectionString = source.System}.Save(New CLS_EmailTemplateInfo With {.Name = "Aviso"})
            ' The source reports are made inside the initializer with Cartera first, so in the
            ' source Cartera is 1 and Ventas 2, the reverse of the target's numbering.
            Dim subset = New CLS_SubSet With {.ConnectionString = source.System}.Save(New CLS_SubsetInfo With {.Code = "CARTERA", .Title = "Cartera vencida",
                .SourceType = CLS_SubsetInfo.eSubSetSourceType.Report, .SourceId = Report(source, "Cartera", "select 2"), .EmailTemplate = aviso,
                .SourceDetail = True, .SourceTypeDetail = CLS_SubsetInfo.eSubSetSourceType.Report, .SourceIdDetail = Report(source, "Ventas", "select 1")})
            Dim chk As New CLS_ChkLibrary_BAL

            Dim copied = chk.GetOrCreateDefaultSubset(subset, source.System, target.System, False)
            ' The sources are the target's reports of the same names; the e-mail template is copied.
            Dim info = New CLS_SubSet With {.ConnectionString = target.System}.GetSubSetConfiguration(copied)
            ' Matched by name: source Cartera 1 becomes target Cartera 2, and source Ventas 2
            ' becomes target Ventas 1.
            Assert.Equal({"CARTERA", "Cartera vencida", CStr(cartera), "1"}, {info.Code, info.Title, CStr(info.SourceId), CStr(info.SourceIdDetail)})
            ' The target had only Bienvenida, so Aviso is copied and the subset points at the
            ' copy.
            Assert.Equal("Aviso", New CLS_EmailTemplate With {.ConnectionString = target.System}.GetEmailTemplate(info.EmailTemplate).Name)

            ' Found by its code, it is not copied again.
            Assert.Equal(copied, chk.GetOrCreateDefaultSubset(subset, source.System, target.System, True))
        End Using
    End Sub

    <Fact>
    Public Sub GetOrCreateCicloFirmasCopiesTheReportsTheTargetLacks()
        Using target As New Library, source As New Library
            Dim lotes = Report(target, "Lotes", "select 2")
            Dim cycles As New CLS_CicloDeFirmasBAL With {.ConnectionString = source.System}
            ' In the source Devoluciones is report 1 and Lotes report 2, while the target has only
            ' Lotes.
            Dim cycle = cycles.Save(New CLS_CicloDeFirmasInfo With {.Clave = "CF1", .ReporteDevolucion = Report(source, "Devoluciones", "select 1"), .ReporteLotes = Report(source, "Lotes", "select 2")})
            Dim chk As New CLS_ChkLibrary_BAL

            Dim copied = chk.GetOrCreateCicloFirmas(cycle, source.System, target.System, False)
            Dim info = New CLS_CicloDeFirmasBAL With {.ConnectionString = target.System}.GetEntityObject(copied)
            Assert.Equal("CF1", info.Clave)
            ' Lotes maps to the target's own report by name. Devoluciones is copied, which gives
            ' the target its second report.
            Assert.Equal(lotes, info.ReporteLotes)
            Assert.Equal("Devoluciones", Reports(target).GetReport(info.ReporteDevolucion).Name)

            ' Found by its key, it is not copied again.
            Assert.Equal(copied, chk.GetOrCreateCicloFirmas(cycle, source.System, target.System, True))
            Assert.Equal(2, Rows("SELECT Id FROM CONF_REPORTES", target.System).Length)

            ' A cycle without a batch report is copied without one.
            Dim noBatches = cycles.Save(New CLS_CicloDeFirmasInfo With {.Clave = "CF2", .ReporteDevolucion = cycles.GetEntityObject(cycle).ReporteDevolucion})
            ' A ReporteLotes of 0 in the source stays 0 in the copy instead of being resolved to a
            ' report.
            Assert.Equal(0, New CLS_CicloDeFirmasBAL With {.ConnectionString = target.System}.GetEntityObject(chk.GetOrCreateCicloFirmas(noBatches, source.System, target.System, False)).ReporteLotes)
        End Using
    End Sub

    <Fact>
    Public Sub GetOrCreateTaskListWritesTheListAndItsStepsInTheTarget()
        Using target As New Library, source As New Library
            ' Builds a step with a fixed ItemId, so only the description varies between steps.
            Dim Stage = Function(Description As String) New CLS_TaskItemInfo With {.ItemDescription = Description, .ItemId = 8}
            ' CLS_TaskList saves through GLOBAL.CONFIG, so the host is pointed at each library in
            ' turn.
            [GLOBAL].CONFIG.EstuderConnectionString = target.Estuder
            Dim other = New Estuder.BusinessLayer.CLS_TaskList With {.Code = "OTRA", .Name = "Otra", .ListDetail = {Stage("Abrir")}.ToList}.SaveTaskList()
            [GLOBAL].CONFIG.EstuderConnectionString = source.Estuder
            Dim list = New Estuder.BusinessLayer.CLS_TaskList With {.Code = "CIERRE", .Name = "Cierre mensual", .ListDetail = {Stage("Pólizas"), Stage("Balanza")}.ToList}.SaveTaskList()
            ' Both lists got the same id in their own databases, so the copy cannot keep the
            ' source id.
            Assert.Equal(other, list)
            Dim chk As New CLS_ChkLibrary_BAL

            Dim copied = CInt(chk.GetOrCreateTaskList(list, source.Estuder, target.Estuder, False))
            Assert.Equal({other & "|OTRA|Otra", copied & "|CIERRE|Cierre mensual"}, Rows("SELECT Id, Code, Name FROM TASKLIST_HDR ORDER BY Id", target.Estuder))
            Assert.Equal({other & "|Abrir", copied & "|Pólizas", copied & "|Balanza"}, Rows("SELECT TaskListId, ItemDescription FROM TASKLIST_DET ORDER BY Id", target.Estuder))

            ' Found by its name, it is returned as it is, or written again under its id when overwriting.
            Assert.Equal(copied, CInt(chk.GetOrCreateTaskList(list, source.Estuder, target.Estuder, False)))
            ' With overwrite, the header keeps its id and the steps are rewritten rather than
            ' appended, as the unchanged step rows show.
            Assert.Equal(copied, CInt(chk.GetOrCreateTaskList(list, source.Estuder, target.Estuder, True)))
            Assert.Equal(2, Rows("SELECT Id FROM TASKLIST_HDR", target.Estuder).Length)
            Assert.Equal({other & "|Abrir", copied & "|Pólizas", copied & "|Balanza"}, Rows("SELECT TaskListId, ItemDescription FROM TASKLIST_DET ORDER BY Id", target.Estuder))
        End Using
    End Sub

    <Fact>
    Public Sub TaskListInsertedThenUpdatedKeepsItsStepsAndCopies()
        Using target As New Library, source As New Library
            ' The steps come from the parallel arrays ItemDesc, ItemTypes, ItemParams, ItemPreProc
            ' and MenuItems, one entry each, while ListDetail stays empty.
            Dim list As New Estuder.BusinessLayer.CLS_TaskList With {.Code = "CIERRE", .Name = "Cierre mensual", .ListDetail = New List(Of CLS_TaskItemInfo),
                .MenuItems = {New CLS_MenuOptionInfo With {.Id = 8}}, .ItemDesc = {"uno"}, .ItemTypes = {1}, .ItemParams = {"p"}, .ItemPreProc = {Nothing}}
            ' Written through GLOBAL.CONFIG to the source's Estuder database, since source is the
            ' library made last.
            Dim id = list.InsertTaskList()
            list.ItemDesc = {"uno bis"}
            ' The update rewrites the step from the current ItemDesc, so uno becomes uno bis, and
            ' one step row remains.
            list.UpdateTaskList()

            ' The steps stay under the list's new id, and are copied along with it.
            Assert.Equal({id & "|uno bis"}, Rows("SELECT TaskListId, ItemDescription FROM TASKLIST_DET", source.Estuder))
            Dim copied = CInt(New CLS_ChkLibrary_BAL().GetOrCreateTaskList(id, source.Estuder, target.Estuder, False))
            Assert.Equal({copied & "|uno bis"}, Rows("SELECT TaskListId, ItemDescription FROM TASKLIST_DET", target.Estuder))
        End Using
    End Sub

    <Fact>
    Public Sub CleanUpsKeepOnlyTheListedOrCopiedElements()
        Using target As New Library
            Dim menus = Menu(target)
            ' Three items are saved, each with an option named after its code.
            Dim ids = {"1", "2", "3"}.Select(Function(code) menus.SaveItem(New CLS_MenuInfo With {.Code = code, .IsActive = True}, New CLS_MenuOptionInfo With {.ShortDescription = code})).ToList
            Dim MenuCodes = Function() Rows("SELECT Code FROM MENU ORDER BY Id", target.Estuder)
            Dim chk As New CLS_ChkLibrary_BAL

            ' An empty list removes nothing, rather than every item.
            chk.RemoveMissingItemMenu(New List(Of Integer), target.Config)
            Assert.Equal({"1", "2", "3"}, MenuCodes())
            ' Otherwise only the listed items survive, so item 3 goes.
            chk.RemoveMissingItemMenu({ids(0), ids(1)}.ToList, target.Config)
            Assert.Equal({"1", "2"}, MenuCodes())
            ' DeleteMenu keeps what this copier saved, and the options of those items only.
            chk.MenusItemsUpdate(ids(1))
            ' Item 1 was never recorded, so it goes together with its MENU_FILE row.
            chk.DeleteMenu(target.Config)
            Assert.Equal({"2"}, MenuCodes())
            Assert.Equal({"2"}, Rows("SELECT ShortDescription FROM MENU_FILE", target.Estuder))

            Dim ribbon As New CLS_RibbonConfiguration
            ' The ribbon again works through the host's Estuder database, here the target's, since
            ' it is the only library made.
            Dim page = ribbon.RibbonAddPage("Inicio", "VTA")
            Dim group = ribbon.RibbonAddGroup(page, 1, "Reportes", "VTA")
            ' Items are written in list order, so Ventas gets id group + 1, which the keep list
            ' below relies on.
            ribbon.RibbonAddItems(group, {"Ventas", "Compras"}.ToList, "VTA")
            Dim RibbonNames = Function() Rows("SELECT Descripcion FROM RibbonConfiguration ORDER BY Id", target.Estuder)
            chk.RemoveMissingItems(New List(Of Integer), target.Config)
            Assert.Equal({"Inicio", "Reportes", "Ventas", "Compras"}, RibbonNames())
            ' Compras is not in the list and is removed.
            chk.RemoveMissingItems({page, group, group + 1}.ToList, target.Config)
            Assert.Equal({"Inicio", "Reportes", "Ventas"}, RibbonNames())
            ' Only the page is recorded, so DeleteRibbon removes the group and its item as well.
            chk.RibbonItemsUpdate(page)
            chk.DeleteRibbon(target.Config)
            Assert.Equal({"Inicio"}, RibbonNames())
        End Using
    End Sub

End Class
