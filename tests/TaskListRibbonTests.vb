Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.PROCNASA.Classes

''' <summary>
''' Task lists (chains of menu options run with session variables) and the ribbon layout.
''' </summary>
Public Class TaskListRibbonTests

    ''' <summary>
    ''' xUnit creates a new instance for each test, so this user is set before every test. Its
    ''' values come back in the asserts: Iniciales "AN" becomes the header's CreationUser and the
    ''' gUsuario session variable. Nivel 2, PositionCode "7", GroupCode "4" and IdJefe 1 reappear as
    ''' gUsuarioElement* session variables.
    ''' </summary>
    Public Sub New()
        [GLOBAL].gUsuario = New CLS_USUARIO With {.ID = 3, .Login = "ana", .Iniciales = "AN", .Nivel = 2, .PositionCode = "7", .GroupCode = "4", .IdJefe = 1}
    End Sub

    ''' <summary>
    ''' Optionals left unset give ItemId 0, ItemTypeId 0 and Nothing for the parameter and input
    ''' variables. The validation cases build each failing step by setting just one of these.
    ''' </summary>
    Private Shared Function Item(Description As String, Optional ItemId As Integer = 0, Optional ItemTypeId As Integer = 0, Optional ItemParam As String = Nothing, Optional InputVariables As String = Nothing) As CLS_TaskItemInfo
        Return New CLS_TaskItemInfo With {.ItemDescription = Description, .ItemId = ItemId, .ItemTypeId = ItemTypeId, .ItemParam = ItemParam, .InputVariables = InputVariables}
    End Function

    ''' <summary>
    ''' Every list built here has code "CIERRE" and name "Cierre mensual". The lookup, log and
    ''' message asserts depend on these fixed values. With no arguments, ListDetail is an empty
    ''' list.
    ''' </summary>
    Private Shared Function NewList(ParamArray Items As CLS_TaskItemInfo()) As CLS_TaskList
        Return New CLS_TaskList With {.Code = "CIERRE", .Name = "Cierre mensual", .Description = "Pasos del cierre", .ListDetail = Items.ToList}
    End Function

    ''' <summary>
    ''' Materialises the rows as an array so a test can count them, take Single or project them with
    ''' LINQ.
    ''' </summary>
    Private Shared Function Rows(Sql As String, db As TestDatabase, ParamArray Parameters As SqlParameter()) As DataRow()
        Return SqlHelper.ExecuteDatatable(Sql, db.ConnectionString, Parameters).Rows.Cast(Of DataRow).ToArray
    End Function

    ''' <summary>
    ''' A variable that was never written reads back as Nothing, which is how the tests prove that a
    ''' variable was skipped.
    ''' </summary>
    Private Shared Function SessionVar(db As TestDatabase, Name As String) As String
        Return CStr(SqlHelper.ExecuteScalar("SELECT Var_Value FROM SESSVARS_DET WHERE Var_Name = @n", db.ConnectionString, New SqlParameter("@n", Name)))
    End Function

    <Fact>
    Public Sub SaveValidatesTheListThenStoresAndLoadsIt()
        Using db As New TestDatabase
            ' Each case breaks exactly one rule: missing code, missing name, no steps, a step with
            ' no description, a type with no command, and a command with no type. SaveTaskList
            ' wraps each detail after "Error al guardar la lista. Detalle: ".
            Dim cases As New List(Of (List As CLS_TaskList, Message As String)) From {
                (New CLS_TaskList With {.Name = "x", .ListDetail = {Item("a", 5)}.ToList}, "El código de la tarea no es válido. Inténtelo de nuevo."),
                (New CLS_TaskList With {.Code = "x", .ListDetail = {Item("a", 5)}.ToList}, "El nombre de la tarea no es válido. Inténtelo de nuevo."),
                (NewList(), "La tarea que intenta registrar está vacía. Verifique los datos antes de guardarla."),
                (NewList(Item("")), "La tarea contiene etapas sin descripción. Intentelo de nuevo."),
                (NewList(Item("Póliza", ItemTypeId:=4)), "No ha definido comando o parámetro para la etapa 'Póliza'"),
                (NewList(Item("Póliza", ItemParam:="cmd")), "No ha definido tipo de objeto para la etapa 'Póliza'. Inténtelo de nuevo.")}
            For Each c In cases
                Dim ex = Assert.Throws(Of Exception)(Sub() c.List.SaveTaskList())
                Assert.Equal("Error al guardar la lista. Detalle: " & c.Message, ex.Message)
            Next
            ' No header row exists after all six failures, so validation runs before anything is
            ' written.
            Assert.Empty(Rows("SELECT * FROM TASKLIST_HDR", db))

            ' The first step points at menu option 8. The second is an external step with type 4,
            ' a command and input variables.
            Dim list = NewList(Item("Abrir", ItemId:=8), Item("Exportar", ItemTypeId:=4, ItemParam:="exp.exe", InputVariables:="archivo='c:\x';"))
            Dim id = list.SaveTaskList()
            Assert.True(id > 0)
            Dim header = Rows("SELECT * FROM TASKLIST_HDR", db).Single
            ' CreationUser is the current user's initials, not the login.
            Assert.Equal({"CIERRE", "Cierre mensual", "AN"}, {header("Code"), header("Name"), header("CreationUser")})
            ' SaveTaskList numbers ItemOrder from 0 by position in ListDetail.
            Assert.Equal({"Abrir|0", "Exportar|1"}, Rows("SELECT * FROM TASKLIST_DET ORDER BY ItemOrder", db).Select(Function(r) r("ItemDescription") & "|" & r("ItemOrder").ToString))

            ' Saving again clears the stored steps and writes them anew.
            list.ListDetail.RemoveAt(0)
            ' Saving a list that already has an id updates it and returns the same id. The
            ' remaining step is renumbered from 0.
            Assert.Equal(id, list.SaveTaskList())
            Assert.Equal({"Exportar|0"}, Rows("SELECT * FROM TASKLIST_DET", db).Select(Function(r) r("ItemDescription") & "|" & r("ItemOrder").ToString))

            Dim loaded As New CLS_TaskList(id)
            Assert.Equal({"CIERRE", "Cierre mensual", "Pasos del cierre"}, {loaded.Code, loaded.Name, loaded.Description})
            ' One stored step that never ran counts as 1 total, 1 pending, 0 run OK and 0 run with
            ' error.
            Assert.Equal({1, 1, 0, 0}, {loaded.NbrItems, loaded.nbrPending, loaded.nbrRunOK, loaded.nbrRunError})
            ' ItemParams and ItemPreProc are filled from each step's ItemParam and InputVariables,
            ' index-aligned with the steps.
            Assert.Equal({"exp.exe"}, loaded.ItemParams)
            Assert.Equal({"archivo='c:\x';"}, loaded.ItemPreProc)
            Assert.Equal(CLS_TaskList.StringItemRunStatusPending, loaded.StringItemRunStatus(0))

            ' An unknown id fails inside the load. The inner message is wrapped by "Error al
            ' cargar opciones menú. Detalle: ".
            Dim missing = Assert.Throws(Of Exception)(Function() New CLS_TaskList(id + 1))
            Assert.Equal("Error al cargar opciones menú. Detalle: Error al recuperar la lista solicitada", missing.Message)
        End Using
    End Sub

    <Fact>
    Public Sub InsertUpdateAndDeleteWorkFromTheMenuItemArrays()
        Using db As New TestDatabase
            ' InsertTaskList reads the parallel arrays, not ListDetail. Index i of MenuItems,
            ' ItemDesc, ItemTypes, ItemParams and ItemPreProc describes the same step, so all five
            ' must have the same length.
            Dim list As New CLS_TaskList With {.Code = "C", .Name = "Lista", .ListDetail = New List(Of CLS_TaskItemInfo),
                .MenuItems = {New CLS_MenuOptionInfo With {.Id = 11}, Nothing, New CLS_MenuOptionInfo With {.Id = 13}},
                .ItemDesc = {"uno", "dos", "tres"}, .ItemTypes = {1, 2, 3}, .ItemParams = {"p1", "p2", "p3"}, .ItemPreProc = {"a=b;", Nothing, Nothing}}
            Dim id = list.InsertTaskList()
            Assert.True(id > 0)
            ' A Nothing menu entry is skipped but keeps its position in ItemOrder.
            Assert.Equal({"uno|1|11|a=b;", "tres|3|13|"}, Rows("SELECT * FROM TASKLIST_DET ORDER BY ItemOrder", db).Select(Function(r) String.Join("|", r("ItemDescription"), r("ItemOrder"), r("ItemId"), r("InputVariables"))))
            ' ListDetail is rebuilt from the stored steps only, so the Nothing entry leaves no
            ' step behind.
            Assert.Equal(2, list.ListDetail.Count)

            Dim loaded As New CLS_TaskList(id)
            loaded.Name = "Lista nueva"
            loaded.MenuItems = {New CLS_MenuOptionInfo With {.Id = 21}}
            loaded.ItemDesc = {"único"} : loaded.ItemTypes = {5} : loaded.ItemParams = {"q"} : loaded.ItemPreProc = {"x=y;"}
            ' UpdateTaskList writes the header and replaces the steps with the arrays' contents.
            ' Here it returns 1.
            Assert.Equal(1, loaded.UpdateTaskList())
            Assert.Equal("Lista nueva", loaded.GetTaskListName(id))
            ' The three earlier steps are gone. The single new step gets ItemOrder 1, again
            ' counted from 1.
            Assert.Equal({"único|1|21"}, Rows("SELECT * FROM TASKLIST_DET", db).Select(Function(r) String.Join("|", r("ItemDescription"), r("ItemOrder"), r("ItemId"))))

            ' The step is found by menu option id 21 and ItemOrder 1. Its InputVariables are
            ' overwritten, and the call returns 1.
            Assert.Equal(1, loaded.SavePrevProc("z='1';", 21, 1))
            Assert.Equal("z='1';", Rows("SELECT InputVariables FROM TASKLIST_DET", db).Single()(0))
            ' Step order 7 does not exist, so the error names the step order and the list id. Note
            ' there is no space after "Detalle:" in this message.
            Dim ex = Assert.Throws(Of Exception)(Sub() loaded.SavePrevProc("z", 21, 7))
            Assert.Equal(String.Format("Error al actualizar procesamiento previo del elemento. Detalle:No se encontró la etapa '7' de la tarea '{0}'.", id), ex.Message)

            ' Reloading gives a step that carries its stored identity, unlike the in-memory "sin
            ' guardar" step.
            Dim stored = New CLS_TaskList(id).ListDetail.Single
            Dim unsaved = Item("sin guardar")
            loaded.ListDetail = New List(Of CLS_TaskItemInfo) From {stored, unsaved}
            ' Deleting a step that was never stored returns True and leaves the stored row
            ' untouched.
            Assert.True(loaded.DeleteTask(unsaved))
            Assert.Single(Rows("SELECT * FROM TASKLIST_DET", db))
            Assert.True(loaded.DeleteTask(stored))
            Assert.Empty(Rows("SELECT * FROM TASKLIST_DET", db))
            ' Both deletes also removed the steps from ListDetail.
            Assert.Empty(loaded.ListDetail)
            ' Nothing returns False rather than throwing.
            Assert.False(loaded.DeleteTask(Nothing))

            ' A second list is stored so the next assert can show that only the given id is
            ' deleted.
            NewList(Item("a", 1)).SaveTaskList()
            Assert.True(loaded.DeleteTaskList(id))
            Assert.Equal({"CIERRE"}, Rows("SELECT Code FROM TASKLIST_HDR", db).Select(Function(r) r(0)))
        End Using
    End Sub

    <Fact>
    Public Sub RunningAListKeepsSessionVariablesStatusAndLogs()
        Using db As New TestDatabase
            ' Input variables are "name=value;" pairs. A quoted value is a literal, a bare name
            ' copies an existing session variable, and an empty value is allowed.
            Dim id = NewList(Item("Abrir", 8, InputVariables:="empresa='ACME';copia=gUsuario;"), Item("Cerrar", 9, InputVariables:="nota='a=b';vacio=;")).SaveTaskList()
            Dim list As New CLS_TaskList(id)
            ' SessionId stays 0 until an execution is started.
            Assert.Equal(0, list.SessionId)

            ' Each non-Nothing global is stored as custom_global_N, where N is its array index.
            ' The user fields are also copied into session variables.
            Assert.True(list.InitTaskListExecution({"global0", Nothing, "global2"}) > 0)
            Assert.True(list.SessionId > 0)
            ' Trace: Iniciales "AN", Nivel 2, PositionCode "7", GroupCode "4" and IdJefe 1 map in
            ' order to the names on the next line. gUsuarioElementoCodigo comes back as "".
            Assert.Equal({"AN", "2", "7", "4", "", "1", "global0", "global2"},
                {"gUsuario", "gUsuarioElementoNivel", "gUsuarioElementoPuesto", "gUsuarioElementoGrupo", "gUsuarioElementoCodigo", "gUsuarioElementoIdPadre", "custom_global_0", "custom_global_2"}.Select(Function(n) SessionVar(db, n)))
            ' The Nothing at index 1 is skipped, but "global2" still lands in custom_global_2, so
            ' the numbering follows the array index.
            Assert.Null(SessionVar(db, "custom_global_1"))

            ' "empresa" is a literal, "copia" copies an existing session variable; the result is the
            ' loop's end (segments + 1).
            Assert.Equal(3, list.Pre_ProcessTask_Item(0))
            ' "copia" took the value of the gUsuario variable. step_order is 1 for step index 0,
            ' so it is counted from 1.
            Assert.Equal({"ACME", "AN", "1"}, {SessionVar(db, "empresa"), SessionVar(db, "copia"), SessionVar(db, "step_order")})
            ' An '=' inside a literal is kept as LiteralEndOfLine.
            list.Pre_ProcessTask_Item(1)
            ' The stored value shows the inner '=' as "&&".
            Assert.Equal("a&&b", SessionVar(db, "nota"))
            ' An empty value is stored as an empty string, not left out.
            Assert.Equal("", SessionVar(db, "vacio"))
            ' Index 2 is past the last of the two steps, so the call returns -1.
            Assert.Equal(-1, list.Pre_ProcessTask_Item(2))

            Dim status As String = Nothing, lastRun As Date
            ' A result code of 0 marks the step OK. Status and lastRun are filled through ByRef
            ' for the caller to display.
            Assert.Equal(CLS_TaskList.ItemRunStatusOK, list.Post_ProcessTask_Item(0, 0, status, lastRun, 1))
            Assert.Equal(CLS_TaskList.StringItemRunStatusOK, status)
            Assert.True(lastRun > Now.AddMinutes(-1))
            ' Any non-zero result, here 5, marks the step as an error.
            Assert.Equal(CLS_TaskList.ItemRunStatusError, list.Post_ProcessTask_Item(1, 5, status, lastRun, 0))
            Assert.Equal(CLS_TaskList.StringItemRunStatusError, status)
            Assert.Equal({"1", "2"}, Rows("SELECT ExecutionStatus FROM TASKLIST_DET ORDER BY ItemOrder", db).Select(Function(r) r(0).ToString))
            Dim log = Rows("SELECT * FROM TASKLIST_LOG ORDER BY Id", db)
            ' The first log row, type 1 with item 0, is the start of the run. The OK step logs
            ' type 4 with result 0, and the failed step logs type 3 with the returned code 5.
            Assert.Equal({"1|0|0", "4|8|0", "3|9|5"}, log.Select(Function(r) String.Join("|", r("Event_Type"), r("Item_Id"), r("Event_Result"))))
            ' Every processed step, successful or not, also gets a Bitacora entry quoting the list
            ' name and the step description.
            Assert.Equal({"Se ejecutò la lista de tareas 'Cierre mensual'. Etapa: 'Abrir'.", "Se ejecutò la lista de tareas 'Cierre mensual'. Etapa: 'Cerrar'."},
                Rows("SELECT Message FROM Bitacora WHERE LogType = @t ORDER BY ID", db, New SqlParameter("@t", CInt(CLS_BitacoraInfo.eType.EJECUTAR_LISTA_TAREAS))).Select(Function(r) r(0)))
            ' GetLogMain is shared and reads the log by list id: first the start entry, then one
            ' entry per step.
            Assert.Equal({"Inicia ejecución lista: Cierre mensual", "Se ejecutó etapa: Abrir", "Se ejecutó etapa: Cerrar"}, CLS_TaskList.GetLogMain(id).Rows.Cast(Of DataRow).Select(Function(r) r("Event_Desc")))

            ' UpdateNextStep stores the index in the header's CurrentStep and returns 1 here.
            Assert.Equal(1, list.UpdateNextStep(1))
            Assert.Equal(1, CInt(SqlHelper.ExecuteScalar("SELECT CurrentStep FROM TASKLIST_HDR", db.ConnectionString)))
            ' ResetList sets every step back to pending, sets CurrentStep back to 0 and logs a
            ' LogResetList event.
            list.ResetList()
            Assert.Equal({"0", "0"}, Rows("SELECT ExecutionStatus FROM TASKLIST_DET", db).Select(Function(r) r(0).ToString))
            Assert.Equal(0, CInt(SqlHelper.ExecuteScalar("SELECT CurrentStep FROM TASKLIST_HDR", db.ConnectionString)))
            Assert.Equal(CLS_TaskList.LogResetList, CInt(SqlHelper.ExecuteScalar("SELECT Event_Type FROM TASKLIST_LOG ORDER BY Id DESC", db.ConnectionString)))

            ' CloseSession deletes the session's header and variables and sets SessionId back to
            ' 0.
            list.CloseSession()
            Assert.Equal(0, list.SessionId)
            Assert.Empty(Rows("SELECT * FROM SESSVARS_HDR", db))
            Assert.Empty(Rows("SELECT * FROM SESSVARS_DET", db))
            ' With no session open, the next step opens one.
            list.Pre_ProcessTask_Item(0)
            ' Pre_ProcessTask_Item opened a new session and wrote the step's variables again.
            Assert.Equal("ACME", SessionVar(db, "empresa"))
        End Using
    End Sub

    <Fact>
    Public Sub AFailedLogEntryIsShownAndStopsTheStep()
        ' MessageBoxCloser counts the message boxes that the code under test shows.
        Using db As New TestDatabase, boxes As New MessageBoxCloser
            Dim list As New CLS_TaskList(NewList(Item("Abrir", 8, InputVariables:="a='1';")).SaveTaskList())
            ' Dropping the log table makes the step's log write fail.
            SqlHelper.ExecuteNonQuery("DROP TABLE TASKLIST_LOG", db.ConnectionString)
            ' The failure is reported in one message box and returns -1. Variable "a" is never
            ' written, so the step stops before its variables are stored.
            Assert.Equal(-1, list.Pre_ProcessTask_Item(0))
            Assert.Equal(1, boxes.Count)
            Assert.Null(SessionVar(db, "a"))
        End Using
    End Sub

    <Fact>
    Public Sub LookupsFindListsModuleVariablesAndListOptions()
        Using db As New TestDatabase
            Dim id = NewList(Item("a", 1)).SaveTaskList()
            Dim list As New CLS_TaskList
            ' GetTaskListId matches by name, not by code, and returns 0 when no list has that
            ' name.
            Assert.Equal(id, list.GetTaskListId("Cierre mensual"))
            Assert.Equal(0, list.GetTaskListId("otra"))
            Assert.Equal("Cierre mensual", list.GetTaskListName(id))
            ' An unknown id gives "" rather than Nothing or an exception.
            Assert.Equal("", list.GetTaskListName(id + 1))
            Assert.Equal("CIERRE", list.GetSimpleHelpTable().Rows(0)("Code"))
            ' FindBy filters on the Code set in the info object. A code with no match gives an
            ' empty result.
            Assert.Equal(id, list.FindBy(New CLS_TaskListInfo With {.Code = "CIERRE"}).Single.Id)
            Assert.Empty(list.FindBy(New CLS_TaskListInfo With {.Code = "OTRO"}))

            ' With an empty catalogue, GetAllModuleVars returns Nothing, not an empty table.
            Assert.Null(CLS_TaskList.GetAllModuleVars())
            ' The four catalogue rows cover two modes, two modules and one blank module name.
            For Each v In {("Nomina", "IN", "periodo"), ("Nomina", "OUT", "total"), ("Bancos", "IN", "cuenta"), ("", "IN", "suelta")}
                SqlHelper.ExecuteNonQuery("INSERT INTO SESS_VARS_CAT (Module_Name, Var_Mode, Var_Name, Var_Desc, Var_Type, Create_Date) VALUES (@m, @o, @n, 'd', 'string', @c)", db.ConnectionString,
                    New SqlParameter("@m", v.Item1), New SqlParameter("@o", v.Item2), New SqlParameter("@n", v.Item3), New SqlParameter("@c", Today))
            Next
            ' The filter uses both module and mode, so Nomina's OUT variable "total" is left out.
            Dim moduleVars = CLS_TaskList.GetModuleVars("Nomina", "IN")
            Assert.Equal("ModuleVars", moduleVars.TableName)
            Assert.Equal({"periodo"}, moduleVars.Rows.Cast(Of DataRow).Select(Function(r) r("Var_Name")))
            ' Modules keep the order given (Var_Id: position); a blank module name is left out.
            Dim prior = CLS_TaskList.GetPriorModuleVars({"Bancos", "", "Nomina"}, "IN")
            ' Trace: Bancos is at position 1, the blank name at position 2 is dropped, and Nomina
            ' is at position 3. So the rows carry Var_Id 1 and 3, and 2 is unused.
            Assert.Equal({"1|cuenta", "3|periodo"}, prior.Rows.Cast(Of DataRow).Select(Function(r) r("Var_Id") & "|" & r("Var_Name")))
            ' The full catalogue includes the row with the blank module name.
            Assert.Equal(4, CLS_TaskList.GetAllModuleVars().Rows.Count)
            SqlHelper.ExecuteNonQuery("DROP TABLE SESS_VARS_CAT", db.ConnectionString)
            ' A query failure also gives Nothing instead of an exception.
            Assert.Null(CLS_TaskList.GetModuleVars("Nomina", "IN"))

            Dim types As New CLS_OptionType
            ' This option has type "AR" and sits in menu 2.
            Dim reportOption = InsertOption(db, 2, types.Save(New CLS_OptionTypeInfo With {.OptionType = "AR"}), "Ventas")
            ' Without the list type in the catalogue the check fails and says so.
            Assert.StartsWith("Error al validar parámetros: ", CLS_TaskList.ValidateMenuElementForList(reportOption))
            Dim taskOption = InsertOption(db, 1, types.Save(New CLS_OptionTypeInfo With {.OptionType = CLS_OptionTypeInfo.STR_TYPE_LIST}), "Cierre")
            ' An option of the list type returns this text.
            Assert.Equal("Elemento lista encontrado", CLS_TaskList.ValidateMenuElementForList(taskOption))
            ' Once the list type is in the catalogue, an option of another type returns "".
            Assert.Equal("", CLS_TaskList.ValidateMenuElementForList(reportOption))
            ' An id with no option behind it returns the "not found" text.
            Assert.Equal("Elemento lista no encontrado", CLS_TaskList.ValidateMenuElementForList(taskOption + 1))
        End Using
    End Sub

    ''' <summary>
    ''' Inserts a MENU_FILE option under the given MenuId and returns its new identity through
    ''' SCOPE_IDENTITY.
    ''' </summary>
    Private Shared Function InsertOption(db As TestDatabase, MenuId As Integer, ItemType As Integer, Name As String) As Integer
        Return CInt(SqlHelper.ExecuteScalar("INSERT INTO MENU_FILE (MenuId, ItemType, ShortDescription, Parameters) VALUES (@m, @t, @n, 'p'); SELECT SCOPE_IDENTITY()", db.ConnectionString,
            New SqlParameter("@m", MenuId), New SqlParameter("@t", ItemType), New SqlParameter("@n", Name)))
    End Function

    ''' <summary>
    ''' Inserts a root MENU row with the program code. Options are tied to a program through their
    ''' MenuId.
    ''' </summary>
    Private Shared Function InsertMenu(db As TestDatabase, ProgramCode As String) As Integer
        Return CInt(SqlHelper.ExecuteScalar("INSERT INTO MENU (ParentId, Code, ProgramCode) VALUES (0, '1', @p); SELECT SCOPE_IDENTITY()", db.ConnectionString, New SqlParameter("@p", ProgramCode)))
    End Function

    Private Shared Function Layout(db As TestDatabase) As String()
        ' Flattens each ribbon row into
        ' "ItemType|Descripcion|ParentId|Order|ProgramCode|MenuOptionId", in Id order, which is
        ' insertion order.
        Return Rows("SELECT * FROM RibbonConfiguration ORDER BY Id", db).Select(Function(r) String.Join("|", r("ItemType"), r("Descripcion"), r("ParentId"), r("Order"), r("ProgramCode"), r("MenuOptionId"))).ToArray
    End Function

    <Fact>
    Public Sub PagesGroupsAndItemsAreFoundOrInserted()
        Using db As New TestDatabase
            Dim ribbon As New CLS_RibbonConfiguration
            Dim ventas = InsertMenu(db, "VTA")
            InsertOption(db, ventas, 1, "Ventas")
            ' "Compras" belongs to program OTRO, so program VTA has no option of that name.
            InsertOption(db, InsertMenu(db, "OTRO"), 1, "Compras")

            Dim page = ribbon.RibbonAddPage("Inicio", "VTA")
            ' Adding an existing page returns its id instead of inserting a duplicate.
            Assert.Equal(page, ribbon.RibbonAddPage("Inicio", "VTA"))
            Dim group = ribbon.RibbonAddGroup(page, 2, "Reportes", "VTA")
            ' An item's menu option is the program's option of that name (0 when it has none).
            ribbon.RibbonAddItems(group, {"Ventas", "Compras"}.ToList, "VTA")
            ' ItemType is 0 for a page, 1 for a group and 2 for an item. Items take their Order
            ' from their list position (0, 1). Compras gets MenuOptionId 0 because VTA has no
            ' option named Compras.
            Assert.Equal({"0|Inicio|0|0|VTA|0", "1|Reportes|" & page & "|2|VTA|0", "2|Ventas|" & group & "|0|VTA|" & ventas, "2|Compras|" & group & "|1|VTA|0"}, Layout(db))

            ' Found again, their stored order is read under a hidden column name.
            Dim ex = Assert.ThrowsAny(Of Exception)(Function() ribbon.RibbonAddGroup(page, 3, "Reportes", "VTA"))
            ' The test checks only that this code appears in the message.
            Assert.Contains("aox1960342480", ex.Message)
            ex = Assert.ThrowsAny(Of Exception)(Sub() ribbon.RibbonAddItems(group, {"Ventas"}.ToList, "VTA"))
            Assert.Contains("aox1960342480", ex.Message)
            ' Neither failed call added a row.
            Assert.Equal(4, Layout(db).Length)
        End Using
    End Sub

    <Fact>
    Public Sub APageOfOptionsIsCreatedOnceAndItsItemsRestOnAHiddenFilter()
        Using db As New TestDatabase
            Dim ribbon As New CLS_RibbonConfiguration
            ' An empty option list returns False and writes nothing.
            Assert.False(ribbon.CreateRibbonPageOptions("Inicio", New List(Of String), "VTA"))
            Assert.Empty(Layout(db))
            ' With no menu options there is nothing to look up: the page and its group are made.
            Assert.True(ribbon.CreateRibbonPageOptions("Inicio", {"Ventas"}.ToList, "VTA"))
            ' The page is found by its description and program code.
            Dim page = ribbon.RibbonGetElementId(New CLS_RibbonConfigurationInfo With {.Descripcion = "Inicio", .ProgramCode = "VTA"})
            ' The group is named after the page, sits at order 0 and gets no items.
            Assert.Equal({"0|Inicio|0|0|VTA|0", "1|Inicio|" & page & "|0|VTA|0"}, Layout(db))
            Assert.True(ribbon.CreateRibbonPageOptions("Inicio", {"Ventas"}.ToList, "VTA"))
            ' A repeated call still returns True but adds nothing.
            Assert.Equal(2, Layout(db).Length)

            InsertOption(db, InsertMenu(db, "VTA"), 1, "Ventas")
            Dim ex = Assert.ThrowsAny(Of Exception)(Function() ribbon.CreateRibbonPageOptions("Compras", {"Ventas"}.ToList, "VTA"))
            ' Once VTA has a matching option, the call fails for a new page, and the message
            ' carries this code.
            Assert.Contains("aox1960342466", ex.Message)
        End Using
    End Sub

    <Fact>
    Public Sub ElementsAreSavedAndRead()
        Using db As New TestDatabase
            Dim ribbon As New CLS_RibbonConfiguration
            Dim ventas = InsertMenu(db, "VTA")
            InsertOption(db, ventas, 1, "Ventas")
            InsertOption(db, InsertMenu(db, "VTA"), 1, "Bancos")
            ' With no Id, SaveParents inserts and returns the new id. Left at its default
            ' ItemType, the element is stored as a page.
            Dim page = ribbon.SaveParents(New CLS_RibbonConfigurationInfo With {.Descripcion = "Inicio", .ProgramCode = "VTA"})
            Dim group = ribbon.SaveParents(New CLS_RibbonConfigurationInfo With {.Descripcion = "Reportes", .ItemType = CLS_RibbonConfigurationInfo.eTypeItem.Group, .ParentId = page, .Order = 1})
            Dim info As New CLS_RibbonConfigurationInfo With {.Descripcion = "Ventas", .ItemType = CLS_RibbonConfigurationInfo.eTypeItem.Item, .ParentId = group, .MenuOptionId = ventas}
            Dim item = ribbon.SaveChild(info)
            info.Id = item : info.Order = 4
            ' With Id set, SaveChild updates that row, here its Order to 4, and returns the same
            ' id.
            Assert.Equal(item, ribbon.SaveChild(info))
            ' SaveParents with an Id updates in place, which renames the group to "Informes".
            Assert.Equal(group, ribbon.SaveParents(New CLS_RibbonConfigurationInfo With {.Id = group, .Descripcion = "Informes", .ItemType = CLS_RibbonConfigurationInfo.eTypeItem.Group, .ParentId = page, .Order = 1}))
            ' Nothing is answered with 0 rather than an exception.
            Assert.Equal(0, ribbon.SaveParents(Nothing))

            ' GetSimpleTable exposes the description under the column "Description".
            Assert.Equal({"Inicio", "Informes", "Ventas"}, ribbon.GetSimpleTable().Rows.Cast(Of DataRow).Select(Function(r) r("Description")))
            ' Bancos is the only option that no ribbon item points at.
            Assert.Equal({"Bancos"}, ribbon.GetUnassignedOptionMenu().Rows.Cast(Of DataRow).Select(Function(r) r(1)))
            Assert.Equal({"Bancos", "Ventas"}, ribbon.GetOptionMenu().Rows.Cast(Of DataRow).Select(Function(r) r(1)))
            Assert.True(ribbon.PageAlreadyExists("Inicio"))
            ' Only pages count, so a group's name is not found.
            Assert.False(ribbon.PageAlreadyExists("Informes"))
            Dim config As DataTable = ribbon.GetPageConfiguration("Inicio")
            ' One row per item: the group name, the item name, the item's Order and its menu
            ' option.
            Assert.Equal({"Informes|Ventas|4|" & ventas}, config.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r("GroupName"), r("ItemName"), r("ItemOrder"), r("MenuOptionId"))))
            ' Filtering by another program code leaves the page's rows out.
            Assert.Empty(CType(ribbon.GetPageConfiguration("Inicio", "OTRO"), DataTable).Rows)
            Dim element = ribbon.RibbonGetElementById(item)
            Assert.Equal({"Ventas", "4", group.ToString, ventas.ToString}, {element.Descripcion, element.Order.ToString, element.ParentId.ToString, element.MenuOptionId.ToString})
            Assert.Null(ribbon.RibbonGetElementById(0))
            Assert.Equal(item, ribbon.RibbonGetElementId(New CLS_RibbonConfigurationInfo With {.Descripcion = "Ventas", .ItemType = CLS_RibbonConfigurationInfo.eTypeItem.Item, .ParentId = group}))
            ' The lookup also matches the parent, so the same name under the page gives 0.
            Assert.Equal(0, ribbon.RibbonGetElementId(New CLS_RibbonConfigurationInfo With {.Descripcion = "Ventas", .ItemType = CLS_RibbonConfigurationInfo.eTypeItem.Item, .ParentId = page}))
            Assert.Equal("VTA", ribbon.FindProgramCodeItem(page))
            ' The group was saved without a ProgramCode, so it reports "".
            Assert.Equal("", ribbon.FindProgramCodeItem(group))

            ' Failures surface as their hidden error formats.
            SqlHelper.ExecuteNonQuery("DROP TABLE RibbonConfiguration", db.ConnectionString)
            ' With the table gone, each call fails with a message that is exactly its code.
            Assert.Equal("aox1960342500", Assert.Throws(Of Exception)(Function() ribbon.RibbonGetElementById(item)).Message)
            Assert.Equal("aox1960342326", Assert.Throws(Of Exception)(Function() ribbon.SaveChild(info)).Message)
        End Using
    End Sub

    <Fact>
    Public Sub CleanUpsRemoveMissingItemsAndEmptyElements()
        Using db As New TestDatabase
            Dim ribbon As New CLS_RibbonConfiguration
            Dim page = ribbon.RibbonAddPage("Inicio", "VTA")
            Dim group = ribbon.RibbonAddGroup(page, 1, "Reportes", "")
            Dim empty = ribbon.RibbonAddGroup(page, 2, "Vacío", "")
            Dim old = ribbon.RibbonAddGroup(page, 3, "Viejo", "")
            ribbon.RibbonAddItems(group, {"Ventas", "Compras", "Bancos"}.ToList, "VTA")
            ribbon.RibbonAddItems(old, {"Caja"}.ToList, "VTA")
            Dim lonely = ribbon.RibbonAddPage("Sola", "VTA")

            ' Only the group with no items is deleted.
            ribbon.RibbonRemoveEmptyGroups(page)
            Assert.Null(ribbon.RibbonGetElementById(empty))
            ' Items under the group whose names are not in the list are deleted.
            ribbon.RibbonRemoveMissingItems(group, {"Ventas", "Bancos"}.ToList)
            Assert.Equal({"Ventas", "Bancos"}, Items(db, group))
            ' Groups under the page that have no program code take the given one.
            ribbon.RibbonFixGroupProgramCode(page, "VTA")
            Assert.Equal("VTA", ribbon.FindProgramCodeItem(old))
            ' The named group loses its items and is moved to Order 9999 instead of being deleted.
            ribbon.RibbonCleanObsoleteGroup(page, "Viejo", "VTA")
            Assert.Empty(Items(db, old))
            Assert.Equal(9999, ribbon.RibbonGetElementById(old).Order)

            Dim ventas = ribbon.RibbonGetElementId(New CLS_RibbonConfigurationInfo With {.Descripcion = "Ventas", .ItemType = CLS_RibbonConfigurationInfo.eTypeItem.Item, .ParentId = group, .ProgramCode = "VTA"})
            ' An empty id list removes nothing.
            ribbon.RibbonRemoveItems("VTA", New List(Of Integer))
            Assert.Equal(2, Items(db, group).Length)
            ' The list names items to keep: VTA items not in it are deleted, so Bancos goes and
            ' Ventas stays.
            ribbon.RibbonRemoveItems("VTA", {ventas}.ToList)
            Assert.Equal({"Ventas"}, Items(db, group))
            ' The page "Sola" and the now-empty group "Viejo" are deleted.
            ribbon.RibbonRemoveEmtyPagesAndGroups()
            Assert.Equal({"Inicio", "Reportes", "Ventas"}, Layout(db).Select(Function(r) r.Split("|"c)(1)))
            ' Given the page and group ids, the item under them is deleted while the page and
            ' group stay.
            ribbon.RibbonRemoveItems({page, group}.ToList)
            Assert.Equal({"Inicio", "Reportes"}, Layout(db).Select(Function(r) r.Split("|"c)(1)))
        End Using
    End Sub

    Private Shared Function Items(db As TestDatabase, GroupId As Integer) As String()
        ' Returns item descriptions under one parent, ordered by their stored Order.
        Return Rows("SELECT Descripcion FROM RibbonConfiguration WHERE ParentId = @g ORDER BY [Order]", db, New SqlParameter("@g", GroupId)).Select(Function(r) CStr(r(0))).ToArray
    End Function

End Class
