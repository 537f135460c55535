Imports LORVAVEX.MINETRA.CoreFoundation.Common.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks

''' <summary>
''' Tests that read or write storage open a TestDatabase and install the internal book under test
''' first. The few tests without one check either validation that throws before any storage is
''' touched, or a structure built from code alone.
''' </summary>
Public Class InternalBooksVariablesFiltersLayoutsTests

    ''' <summary>Creates the book's tables through the engine, named after the book as for a fixed header table.</summary>
    Private Shared Sub Install(ByVal Book As IInternalBook)
        ' The template carries the book's own field list and version, so the tables created have
        ' the shape the book's business class reads and writes.
        Dim template As New CLS_Template With {.Description = Book.BookName, .Version = Book.Version, .Fields = Book.GetTemplateFieldStruct()}
        Dim changed As Boolean
        ' The changed flag is needed by VerifyBookStruct's signature but is not checked here. The
        ' detail table takes the book name plus _HIS, so a book named X gets tables X and X_HIS.
        Call New CLS_Book().VerifyBookStruct(New CLS_BookInfo With {.Name = Book.BookName, .Description = Book.BookDescription, .IsInternalBook = True,
            .HeaderTableName = Book.BookName, .DetailTableName = Book.BookName & "_HIS"}, template, changed)
    End Sub

    Private Shared Sub SetEnvironmentVariable(ByVal Name As String, ByVal Value As String)
        ' Writes straight into the EnvironmentVariables store through the host's system
        ' connection, with no business layer in between. Because the query is parameterized, a
        ' value such as O'Brien is stored exactly as typed, which the quoting checks further down
        ' depend on.
        SqlHelper.ExecuteNonQuery("INSERT INTO EnvironmentVariables (Variable, Value) VALUES (@Variable, @Value)", [GLOBAL].CONFIG.SystemConnectionString,
            New SqlClient.SqlParameter("@Variable", Name), New SqlClient.SqlParameter("@Value", Value))
    End Sub

    <Fact>
    Public Sub ProgramParametersAreSavedReadAndDeleted()
        Using db As New TestDatabase
            Dim parameters As New CLS_ProgramParametersBAL
            Install(parameters)
            Dim first As New CLS_ProgramParametersInfo With {.Name = "Periodo", .Description = "Periodo contable", .ProcedureId = 7, .Enabled = True}
            Dim id = parameters.Save(first)
            Assert.True(id > 0)
            ' Periodo and Moneda are saved under procedure 7 and a second Periodo under procedure
            ' 8, so looking up a parameter by name alone would be ambiguous.
            parameters.Save(New CLS_ProgramParametersInfo With {.Name = "Moneda", .ProcedureId = 7})
            parameters.Save(New CLS_ProgramParametersInfo With {.Name = "Periodo", .ProcedureId = 8})
            first.Description = "Periodo de proceso"
            ' Saving an info that was already saved updates its row and answers the same id rather
            ' than inserting a fourth row, as the count of three below confirms.
            Assert.Equal(id, parameters.Save(first))
            Dim stored = parameters.GetEntityObjects(id)
            Assert.Equal("Periodo de proceso", stored.Description)
            Assert.True(stored.Enabled)
            ' Name plus procedure picks the procedure-7 Periodo, not the one under 8. An unknown
            ' pair such as Periodo under 9 answers Nothing rather than throwing.
            Assert.Equal(id, parameters.GetEntityObjects("Periodo", 7).Id)
            Assert.Null(parameters.GetEntityObjects("Periodo", 9))
            ' The list for one procedure keeps the order of saving and leaves out procedure 8's
            ' Periodo.
            Assert.Equal({"Periodo", "Moneda"}, parameters.GetEntityObjectsList(7).Select(Function(p) p.Name))
            Assert.Equal(3, parameters.GetEntityObjects().Count)
            Dim help = parameters.GetSimpleTableHelp()
            Assert.Equal(3, help.Rows.Count)
            ' A help row converts back to its entity. The first row is Moneda although it was
            ' saved second, so the help table is not in saving order.
            Assert.Equal("Moneda", parameters.GetEntityObjects(help.Rows(0)).Name)
            ' Delete answers the number of rows removed, 1 here, after which the id reads back as
            ' Nothing.
            Assert.Equal(1, parameters.Delete(id))
            Assert.Null(parameters.GetEntityObjects(id))
        End Using
    End Sub

    <Fact>
    Public Sub ProjectVariablesAreSavedFoundAndDeleted()
        Using db As New TestDatabase
            Dim variables As New CLS_ProjectVariableBAL
            Install(variables)
            Dim info As New CLS_ProjectVariableInfo With {.ProgramName = "APPINIT", .SectionName = "APPINIT", .VariableName = "MAXDUPSEMPLEO", .NumeroValue = 3}
            Dim id = variables.Save(info)
            Assert.True(id > 0)
            info.NumeroValue = 4
            ' A second Save of the same info changes the numeric value in place and keeps the id.
            Assert.Equal(id, variables.Save(info))
            Assert.Equal(4D, variables.GetProjectVariable(id).NumeroValue)
            ' The lower-case program name still finds the row saved as APPINIT, so this lookup
            ' does not depend on the case of the program name.
            Assert.Equal(id, variables.GetProjectVariable("appinit", "APPINIT", "MAXDUPSEMPLEO").Id)
            Assert.Null(variables.GetProjectVariable("APPINIT", "APPINIT", "MAXDUPSTITULO"))
            Assert.Single(variables.GetAllProjectVariables())
            ' This Delete answers a Short, hence the 1S literal.
            Assert.Equal(1S, variables.Delete(id))
            Assert.Empty(variables.GetAllProjectVariables())
            ' Once the row is deleted, saving the same info again answers -1 instead of inserting
            ' it anew.
            Assert.Equal(-1S, variables.Save(info))
        End Using
    End Sub

    <Fact>
    Public Sub ProjectVariableSaveNamesWhatIsMissing()
        ' No TestDatabase is opened here: every case below fails inside Save before storage is
        ' reached.
        Dim variables As New CLS_ProjectVariableBAL
        Dim prefix = "No se pudo guardar la Variable del Proyecto debido a que: "
        Assert.Equal(prefix & "ProjectVariableInfo debe estar instanciado", Assert.Throws(Of Exception)(Function() variables.Save(Nothing)).Message)
        Assert.Equal(prefix & "ProgramName no se encuentra definido", Assert.Throws(Of Exception)(Function() variables.Save(New CLS_ProjectVariableInfo)).Message)
        Assert.Equal(prefix & "SectionName no se encuentra definido", Assert.Throws(Of Exception)(Function() variables.Save(New CLS_ProjectVariableInfo With {.ProgramName = "P"})).Message)
        ' The checks run in a fixed order and report the first missing field. VariableType must be
        ' cleared explicitly to reach its message, because the next case shows a fresh info
        ' already passes the VariableType check.
        Assert.Equal(prefix & "VariableType no se encuentra definido", Assert.Throws(Of Exception)(Function() variables.Save(New CLS_ProjectVariableInfo With {.ProgramName = "P", .SectionName = "S", .VariableType = Nothing})).Message)
        Assert.Equal(prefix & "VariableName no se encuentra definido", Assert.Throws(Of Exception)(Function() variables.Save(New CLS_ProjectVariableInfo With {.ProgramName = "P", .SectionName = "S"})).Message)
    End Sub

    <Fact>
    Public Sub AccountingVariablesAreSeededAndTheSectionAlertsFollowThem()
        Using db As New TestDatabase
            Dim variables As New CLS_ProjectVariableBAL
            Install(variables)
            ' Two alert rows under different sections show that only the section passed to
            ' CreateNewAccountingProjectVariables receives the process period.
            SqlHelper.ExecuteNonQuery("INSERT INTO AlertasConfig (Description, SECTION_ID) VALUES ('Cierre', 'CONT01'), ('Otro', 'CONT02')", db.ConnectionString)
            ' Answers 0 and seeds MesProceso and AñoProceso under program Contabilidad for the
            ' given section, set to the current month and year.
            Assert.Equal(0, variables.CreateNewAccountingProjectVariables("CONT01"))
            Assert.Equal(CDec(Now.Month), variables.GetProjectVariable("Contabilidad", "CONT01", "MesProceso").NumeroValue)
            Assert.Equal(CDec(Now.Year), variables.GetProjectVariable("Contabilidad", "CONT01", "AñoProceso").NumeroValue)
            Dim alerts = SqlHelper.ExecuteDatatable("SELECT SECTION_ID, MesProceso, AnioProceso FROM AlertasConfig ORDER BY Id", db.ConnectionString)
            ' The CONT01 alert row takes the same month and year, in columns MesProceso and
            ' AnioProceso. The CONT02 row keeps NULL, which reads back as DBNull.Value.
            Assert.Equal({CLng(Now.Month), CLng(Now.Year)}, {CLng(alerts.Rows(0)("MesProceso")), CLng(alerts.Rows(0)("AnioProceso"))})
            Assert.Equal(DBNull.Value, alerts.Rows(1)("MesProceso"))
        End Using
    End Sub

    <Fact>
    Public Sub EnvironmentVariablesComeFromAppInitOrTheStore()
        Using db As New TestDatabase
            Dim variables As New CLS_ProjectVariableBAL
            Install(variables)
            Dim environment As New CLS_EnvironmentVariablesBAL
            ' MAXDUPSTITULO is read from the project variable of that name under APPINIT/APPINIT
            ' and comes back as a decimal. Active_Proyect_Txt is read from the
            ' EnvironmentVariables store. Before either is written, the lookup answers Nothing.
            Assert.Null(environment.GetEnvironmentVariableValue(CLS_EnvironmentVariables.eVariable.MAXDUPSEMPLEO))
            variables.Save(New CLS_ProjectVariableInfo With {.ProgramName = "APPINIT", .SectionName = "APPINIT", .VariableName = "MAXDUPSTITULO", .NumeroValue = 2})
            Assert.Equal(2D, environment.GetEnvironmentVariableValue(CLS_EnvironmentVariables.eVariable.MAXDUPSTITULO))
            Assert.Null(environment.GetEnvironmentVariableValue(CLS_EnvironmentVariables.eVariable.Active_Proyect_Txt))
            SetEnvironmentVariable("Active_Proyect_Txt", "NOMINA")
            Assert.Equal("NOMINA", environment.GetEnvironmentVariableValue(CLS_EnvironmentVariables.eVariable.Active_Proyect_Txt))
        End Using
    End Sub

    <Fact>
    Public Sub IntegratorSubsetLinksAreSavedAndFound()
        Using db As New TestDatabase
            Dim links As New CLS_SubConjuntosIntegradorBAL
            Install(links)
            Dim link As New CLS_SubConjuntosIntegradorInfo With {.IntegradorId = 3, .SubconjuntoId = 9, .SubconjuntoName = "Ventas"}
            Dim id = links.Save(link)
            Assert.True(id > 0)
            ' This gives three links: integrator 3 to subsets 9 and 10, and integrator 4 to subset
            ' 9. Subset 9 therefore appears twice, and no link joins integrator 4 with subset 10.
            links.Save(New CLS_SubConjuntosIntegradorInfo With {.IntegradorId = 3, .SubconjuntoId = 10, .SubconjuntoName = "Compras"})
            links.Save(New CLS_SubConjuntosIntegradorInfo With {.IntegradorId = 4, .SubconjuntoId = 9, .SubconjuntoName = "Ventas"})
            link.SubconjuntoName = "Ventas del mes"
            Assert.Equal(id, links.Save(link))
            Assert.Equal("Ventas del mes", links.GetEntityObject(id).SubconjuntoName)
            ' The pair lookup answers the link's id, or 0 when no link joins the two ids, as for
            ' integrator 4 and subset 10.
            Assert.Equal(id, links.GetIdRelacion_IntegradorIdSubConjuntoId(3, 9))
            Assert.Equal(0, links.GetIdRelacion_IntegradorIdSubConjuntoId(4, 10))
            ' FindBy with only SubconjuntoId set matches the links of both integrators to subset
            ' 9.
            Assert.Equal(2, links.FindBy(New CLS_SubConjuntosIntegradorInfo With {.SubconjuntoId = 9}).Count)
            ' The table for integrator 3 lists its links in saving order, and the renamed link
            ' carries its new name.
            Assert.Equal({"Ventas del mes", "Compras"}, links.getSimpleTableByIdConfig(3).Rows.Cast(Of DataRow).Select(Function(r) r("SubconjuntoName").ToString))
            ' Saving Nothing answers 0 rather than throwing, unlike an info that lacks one of its
            ' ids.
            Assert.Equal(0, links.Save(Nothing))
        End Using
    End Sub

    <Fact>
    Public Sub IntegratorSubsetLinkNeedsBothIds()
        Dim links As New CLS_SubConjuntosIntegradorBAL
        Dim prefix = "Se genero la siguiente excepcion. Se genero la siguiente excepcion. "
        ' Each missing id has its own message and is checked before any storage is reached, since
        ' this test opens no TestDatabase.
        Assert.Equal(prefix & "El Id del Integrador No puede quedar vacío.", Assert.Throws(Of Exception)(Function() links.Save(New CLS_SubConjuntosIntegradorInfo With {.SubconjuntoId = 9})).Message)
        Assert.Equal(prefix & "El Id del SubConjunto no puede quedar vacío.", Assert.Throws(Of Exception)(Function() links.Save(New CLS_SubConjuntosIntegradorInfo With {.IntegradorId = 3})).Message)
    End Sub

    ''' <summary>
    ''' Builds one filter condition. Concatena is the connector written in front of this condition
    ''' when it is not the first one, and it defaults to AND.
    ''' </summary>
    Private Shared Function Condition(ByVal FieldName As String, ByVal FieldBookType As String, ByVal [Operator] As String, ByVal DefValue As String, Optional ByVal Concatena As String = "AND") As CLS_TemplateFilters_Detail
        Return New CLS_TemplateFilters_Detail With {.FieldName = FieldName, .FieldBookType = FieldBookType, .Operator = [Operator], .DefValue = DefValue, .Concatena = Concatena}
    End Function

    <Fact>
    Public Sub TemplateFiltersAreSavedLoadedAskedAndFound()
        Using db As New TestDatabase
            Install(New CLS_TemplateFilters)
            Dim asked = Condition("Cliente", "CARACTER", "=", String.Empty)
            asked.Ask = True
            asked.VariableName = "@CLIENTE"
            ' Proyecto is both asked and bound to the Active_Proyect_Txt environment variable, so
            ' it is filled from the store. Cliente stays a plain question for FillFilter.
            Dim project = Condition("Proyecto", "CARACTER", "Like", String.Empty, "OR")
            project.Ask = True
            project.VariableName = "@PROY"
            project.EnvironmentVariable = CLS_EnvironmentVariables.eVariable.Active_Proyect_Txt
            ' FilterSelection refers to the asked conditions by their VariableName placeholders,
            ' and ApplyEnvironmentVariables replaces those placeholders in this text.
            Dim filter As New CLS_TemplateFilters With {.TemplateId = 5, .FilterDescription = "Ventas por cliente", .FilterSelection = "[Cliente] = @CLIENTE OR [Proyecto] Like @PROY",
                .FilterCollection = New List(Of CLS_TemplateFilters_Detail) From {Condition("Importe", "NUMERICO", ">", "100"), asked, project}}
            Dim id = filter.Save()
            Assert.True(id > 0)
            Call New CLS_TemplateFilters With {.TemplateId = 6, .FilterDescription = "Compras"}.Save()

            Dim loaded As New CLS_TemplateFilters(id)
            Assert.Equal("Ventas por cliente", loaded.FilterDescription)
            ' Loading by id brings the conditions back in the order they were saved, each with its
            ' connector.
            Assert.Equal({"Importe", "Cliente", "Proyecto"}, loaded.FilterCollection.Select(Function(c) c.FieldName))
            Assert.Equal("OR", loaded.FilterCollection(2).Concatena)
            Assert.True(loaded.HasQuestions())
            Assert.True(loaded.HasEnvironmentVariables())
            SetEnvironmentVariable("Active_Proyect_Txt", "O'Brien")
            ' Reads Active_Proyect_Txt from the store and writes it in place of @PROY. With Like
            ' the value is wrapped in % signs and quoted, and its single quote is doubled, so
            ' O'Brien becomes '%O''Brien%'. The condition then no longer counts as an environment
            ' one.
            loaded.ApplyEnvironmentVariables()
            Assert.Equal("[Cliente] = @CLIENTE OR [Proyecto] Like '%O''Brien%'", loaded.FilterSelection)
            Assert.False(loaded.HasEnvironmentVariables())
            ' FillFilter hands the answers to the conditions still asked, in collection order, so
            ' ACME goes to Cliente. It answers 0 here and leaves no questions open.
            Assert.Equal(0, loaded.FillFilter(New ArrayList From {"ACME"}))
            Assert.False(loaded.HasQuestions())
            ' This string is built from the conditions, not from FilterSelection. Numbers go in
            ' bare, text is quoted, and the first condition's own connector is left out.
            Assert.Equal("([Importe] > 100 AND [Cliente] = 'ACME' OR [Proyecto] Like '%O''Brien%')", CLS_TemplateFilters.GenerateFilterString(loaded.FilterCollection))

            ' A filter is valid only for the template it was saved with: 5, not 6.
            Assert.True(CLS_TemplateFilters.FilterisValidforTemplate(id, 5))
            Assert.False(CLS_TemplateFilters.FilterisValidforTemplate(id, 6))
            Assert.Equal(id, CLS_TemplateFilters.FindBy(New CLS_TemplateFilters With {.TemplateId = 5}).Single.FilterId)
            ' FindBy answers Nothing, not an empty list, when no filter has the template.
            Assert.Null(CLS_TemplateFilters.FindBy(New CLS_TemplateFilters With {.TemplateId = 7}))
            ' Template 6 gives one help row, and all templates together give two.
            Assert.Equal(1, CLS_TemplateFilters.GetSimpleHelpByTemplate(6).Rows.Count)
            Assert.Equal(2, CLS_TemplateFilters.GetSimpleHelpTable().Rows.Count)
            Assert.Equal(id, CLS_TemplateFilters.GetFilterId("Ventas por cliente"))
            ' An unknown description answers 0.
            Assert.Equal(0, CLS_TemplateFilters.GetFilterId("Nada"))
        End Using
    End Sub

    <Fact>
    Public Sub FilterStringQuotesTextAndDropsDatesThatAreNotDates()
        Dim conditions = {Condition("Nombre", "CARACTER", "Like", "Ana"), Condition("Alta", "FECHA", ">", "2024-01-31"), Condition("Baja", "FECHA", "<", "ayer", "OR"),
            Condition("Nota", "MEMO", "=", "l'x", "OR"), Condition("Vacio", "CARACTER", "=", String.Empty)}
        ' Traced through: Nombre with Like becomes '%Ana%', and the valid date 2024-01-31 is
        ' quoted. Baja, whose value ayer is not a date, is left out together with its OR. Nota's
        ' own OR joins it, and l'x becomes 'l''x'. Vacio, with an empty value, is left out.
        Assert.Equal("([Nombre] Like '%Ana%' AND [Alta] > '2024-01-31' OR [Nota] = 'l''x')", CLS_TemplateFilters.GenerateFilterString(conditions))
        ' With the second argument False, the field name is written without brackets.
        Assert.Equal("(Nombre Like '%Ana%')", CLS_TemplateFilters.GenerateFilterString({conditions(0)}, False))
        ' A NUMERICO value that is not a number throws, instead of being dropped the way a bad
        ' date is.
        Assert.Throws(Of Exception)(Function() CLS_TemplateFilters.GenerateFilterString({Condition("Importe", "NUMERICO", ">", "cien")}))
        ' No conditions give an empty string, without parentheses.
        Assert.Equal(String.Empty, CLS_TemplateFilters.GenerateFilterString(New List(Of CLS_TemplateFilters_Detail)))
    End Sub

    <Fact>
    Public Sub EnvironmentValuesGoInAsTheFieldTypeWants()
        Using db As New TestDatabase
            ' The stored value looks like a date, so the three cases below show that the field
            ' type alone decides the quoting.
            SetEnvironmentVariable("Active_Library_Txt", "2024-03-05")
            ' Builds a one-condition filter whose only question is bound to Active_Library_Txt,
            ' applies the environment and answers the resulting selection text.
            Dim AskEnvironment = Function(FieldBookType As String, [Operator] As String)
                                     Dim c = Condition("F", FieldBookType, [Operator], String.Empty)
                                     c.Ask = True
                                     c.VariableName = "@V"
                                     c.EnvironmentVariable = CLS_EnvironmentVariables.eVariable.Active_Library_Txt
                                     Dim f As New CLS_TemplateFilters With {.FilterSelection = "[F] " & [Operator] & " @V", .FilterCollection = New List(Of CLS_TemplateFilters_Detail) From {c}}
                                     f.ApplyEnvironmentVariables()
                                     Return f.FilterSelection
                                 End Function
            ' The lower-case caracter type is still quoted, so the type comparison ignores case.
            ' With = the value is not wrapped in %.
            Assert.Equal("[F] = '2024-03-05'", AskEnvironment("caracter", "="))
            Assert.Equal("[F] > '2024-03-05'", AskEnvironment("FECHA", ">"))
            ' NUMERICO takes the value as it is, unquoted, even though the value here is not a
            ' number.
            Assert.Equal("[F] = 2024-03-05", AskEnvironment("NUMERICO", "="))
        End Using
    End Sub

    <Fact>
    Public Sub TemplateFilterNeedsASource()
        ' Both failures happen before any storage is touched: a Nothing data-layer object given to
        ' the constructor, and a Nothing example given to FindBy.
        Assert.Equal("Declaración errónea: Declaración errónea: No indico un origen de datos válido",
            Assert.Throws(Of Exception)(Function() New CLS_TemplateFilters(CType(Nothing, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.InternalBooks.CLS_TemplateFilters))).Message)
        Assert.Equal("Declaración errónea: No indicó la configuración a buscar.", Assert.Throws(Of Exception)(Function() CLS_TemplateFilters.FindBy(Nothing)).Message)
    End Sub

    <Fact>
    Public Sub LayoutsAreTheUsersThenTheDefault()
        ' The layout lookups depend on the signed-in user held in [GLOBAL].gUsuario, so the
        ' current one is kept here and put back at the end.
        Dim signedIn = [GLOBAL].gUsuario
        Using db As New TestDatabase
            [GLOBAL].gUsuario = New Classes.CLS_USUARIO With {.Login = "ana"}
            Dim layouts As New CLS_eControlLayout_BAL
            Install(layouts)
            ' With nothing stored, the lookup answers an empty string, not Nothing.
            Assert.Equal(String.Empty, layouts.GetLayoutXml("frmVentas", "Barra", "K"))
            Dim defaultId = layouts.SaveDefaultLayout(New CLS_eControlLayout_Info With {.FormName = "frmVentas", .LayoutName = "Barra", .ExtraKey = "K", .LayoutXml = "<d/>"})
            Assert.Equal("<d/>", layouts.GetLayoutXml("frmVentas", "Barra", "K"))
            ' A layout belonging to the signed-in user ana outranks the default for the same form,
            ' layout name and extra key.
            Dim userId = layouts.SaveUserLayout("ana", New CLS_eControlLayout_Info With {.FormName = "frmVentas", .LayoutName = "Barra", .ExtraKey = "K", .LayoutXml = "<u/>"})
            Assert.Equal("<u/>", layouts.GetLayoutXml("frmVentas", "Barra", "K"))
            ' Saving again for the same user and key updates the same row and answers its id. The
            ' default behaves the same way below.
            Assert.Equal(userId, layouts.SaveUserLayout("ana", New CLS_eControlLayout_Info With {.FormName = "frmVentas", .LayoutName = "Barra", .ExtraKey = "K", .LayoutXml = "<u2/>"}))
            Assert.Equal("<u2/>", layouts.GetLayoutXml("frmVentas", "Barra", "K"))
            Assert.Equal(defaultId, layouts.SaveDefaultLayout(New CLS_eControlLayout_Info With {.FormName = "frmVentas", .LayoutName = "Barra", .ExtraKey = "K", .LayoutXml = "<d2/>"}))
            ' In design mode the default wins even though ana has her own layout. The shared flag
            ' is reset in Finally so that later tests do not run in design mode.
            ModFunciones.DesignMode = True
            Try
                Assert.Equal("<d2/>", layouts.GetLayoutXml("frmVentas", "Barra", "K"))
            Finally
                ModFunciones.DesignMode = False
            End Try
            ' luis has no layout of his own, so he gets the default.
            [GLOBAL].gUsuario = New Classes.CLS_USUARIO With {.Login = "luis"}
            Assert.Equal("<d2/>", layouts.GetLayoutXml("frmVentas", "Barra", "K"))

            Assert.Equal("<u2/>", layouts.GetEntityObject(userId).LayoutXml)
            Assert.True(layouts.GetDefaultLayout("frmVentas", "Barra", "K").IsDefault)
            Assert.Equal(userId, layouts.GetUserLayout("ana", "frmVentas", "Barra", "K").Id)
            Assert.Equal(defaultId, layouts.GetDefaultLayoutId("frmVentas", "Barra", "K"))
            Assert.Equal(userId, layouts.GetUserLayoutId("ana", "frmVentas", "Barra", "K"))
            Assert.True(layouts.ExistsUserLayout("ana", "frmVentas", "Barra", "K"))
            Assert.False(layouts.ExistsUserLayout("luis", "frmVentas", "Barra", "K"))
            ' A Nothing extra key does not match the layout stored under K.
            Assert.False(layouts.ExistsDefaultLayout("frmVentas", "Barra", Nothing))
            ' The change date read with the last argument True is today's, since the rows were
            ' just saved. Only the date part is compared.
            Assert.Equal(Now.Date, layouts.GetLayout_Fha_cambio("frmVentas", "Barra", "K", True).Date)
            ' DeleteLayoutForms removes both the default and ana's layout for this form, name and
            ' key, so the lookup goes back to an empty string.
            layouts.DeleteLayoutForms("frmVentas", "Barra", "K")
            Assert.False(layouts.ExistsDefaultLayout("frmVentas", "Barra", "K"))
            Assert.False(layouts.ExistsUserLayout("ana", "frmVentas", "Barra", "K"))
            Assert.Equal(String.Empty, layouts.GetLayoutXml("frmVentas", "Barra", "K"))
        End Using
        [GLOBAL].gUsuario = signedIn
    End Sub

    <Fact>
    Public Sub LayoutBookStructureDescribesTheLayoutBook()
        ' No database is used here: the structure is built from code, with the five fields in this
        ' order and the form field named Form.
        Dim book = New CLS_eControlLayout_BAL().GetBookStructure("Layouts.dll")
        Assert.Equal("Layout", book.Book.Name)
        Assert.Equal("1.0.0.0", book.Template.Version)
        Assert.Equal({"LayoutName", "Form", "ExtraKey", "LayoutXml", "IsDefault"}, book.Template.Fields.Cast(Of CLS_Template_Fields).Select(Function(f) f.FieldName))
    End Sub

End Class
