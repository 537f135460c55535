' Loads, edits, saves and runs a task list made of a header record and ordered detail items, and
' keeps the task list's run state and log. LoadTaskList reads the header and its items, copies
' each item into parallel arrays indexed by zero-based position, and counts items per run status.
' Editing callers fill MenuItems, ItemDesc, ItemTypes, ItemParams and ItemPreProc (or ListDetail),
' then call InsertTaskList, UpdateTaskList or SaveTaskList to write the header and rebuild its
' items. A run goes through InitTaskListExecution (opens the session variables), then
' Pre_ProcessTask_Item and Post_ProcessTask_Item for each step, then CloseSession, with
' UpdateNextStep storing the step to resume from. Shared helpers return log entries and
' session-variable catalogs as DataTables and check whether a menu option is of the list type.
Imports System.Windows.Forms
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.PROCNASA

Namespace Estuder.BusinessLayer

    Public Class CLS_TaskList

        ''' <summary>
        ''' Data access for the header record; every header read, insert, update and delete goes
        ''' through this object.
        ''' </summary>
        Dim _TypeList As CLS_TASKLIST_HDR
        ''' <summary>
        ''' Data access for the detail items, looked up by task list id plus item order.
        ''' </summary>
        Dim _TypeDetail As CLS_TASKLIST_DET

        ''' <summary>
        ''' One entry per item position; LoadTaskList sizes it to the item count but never assigns
        ''' its entries, so after a load every entry is Nothing.
        ''' </summary>
        Dim _MenuItems() As CLS_MenuOptionInfo

        ''' <summary>
        ''' Item count taken from ListDetail when loading; the setter does not resize any array.
        ''' </summary>
        Dim _NbrItems As Integer

        Dim _currentStep As Integer

        ''' <summary>
        ''' Parallel arrays below share one zero-based index per item, so index 2 in every array
        ''' describes the third item; LoadTaskList grows them together to keep their lengths equal.
        ''' </summary>
        Dim _NextItemSucc() As Integer
        Dim _NextItemFail() As Integer
        Dim _ItemDesc() As String
        ''' <summary>
        ''' Holds the ItemRunStatus* codes as read at load time; UpdateItemRunStatus writes the new
        ''' status to the detail record in ListDetail, not to this array.
        ''' </summary>
        Dim _ItemRunStatus() As Integer
        Dim _ItemLastRun() As Date
        ''' <summary>
        ''' Input-variable assignment text per item, parsed by Pre_ProcessTask_Item into session
        ''' variables.
        ''' </summary>
        Dim _ItemPreProc() As String
        Dim _ItemPostProc() As String

        ''' <summary>
        ''' Status counters filled only while loading; later status changes leave them as they are.
        ''' </summary>
        Dim _nbrPending As Integer
        Dim _nbrRunOK As Integer
        Dim _nbrRunError As Integer

        ''' <summary>
        ''' Header record that updates and saves write back; it stays Nothing until a load, insert
        ''' or save assigns it.
        ''' </summary>
        Dim _currentTaskList As CLS_TaskListInfo
        ''' <summary>
        ''' Session variables for a run; created by InitTaskListExecution and set back to Nothing by
        ''' CloseSession.
        ''' </summary>
        Dim _sessionVars As CLS_SESS_VARS


        ''' <summary>
        ''' Status codes as stored in each detail record's ExecutionStatus; any other stored value
        ''' shows as "Error de ejecución".
        ''' </summary>
        Public Const ItemRunStatusPending As Integer = 0
        Public Const ItemRunStatusOK As Integer = 1
        Public Const ItemRunStatusError As Integer = 2


        Public Const StringItemRunStatusPending As String = "Pendiente"
        Public Const StringItemRunStatusOK As String = "Ejecutada OK"
        Public Const StringItemRunStatusError As String = "Ejecutada Error"

        Public Const DateFormat As String = ""


        ''' <summary>
        ''' Event type codes written to the task list log by insertLogEntry.
        ''' </summary>
        Public Const LogBeginExecuteListSeq As Integer = 1
        Public Const LogEndExecuteListSeq As Integer = 2
        Public Const LogExecuteStepSeq As Integer = 3
        Public Const LogExecuteStep As Integer = 4


        Public Const LogResetList As Integer = 5
        Public Const LogCancelExecuteList As Integer = 6

        ''' <summary>
        ''' Builds an empty list for editing; ListDetail stays Nothing until it is assigned or
        ''' loaded.
        ''' </summary>
        Public Sub New()
            _TypeList = New CLS_TASKLIST_HDR()
            _TypeDetail = New CLS_TASKLIST_DET()

        End Sub
        ''' <summary>
        ''' Loads the header and items at once; a missing header or item list surfaces as an
        ''' exception from the constructor.
        ''' </summary>
        Public Sub New(ByVal TaskId As Integer)
            _TypeList = New CLS_TASKLIST_HDR()
            _TypeDetail = New CLS_TASKLIST_DET()
            LoadTaskList(TaskId)

        End Sub

        Public Property Id As Integer

        Public Property Code As String = String.Empty

        Public Property Name As String = String.Empty

        Public Property Description As String = String.Empty

        Public Property currentStep As Integer
            Get
                Return _currentStep
            End Get
            Set(value As Integer)
                _currentStep = value
            End Set
        End Property

        Public Property IsSilenceMode As Boolean = False
        Public Property NbrItems As Integer
            Get
                Return _NbrItems
            End Get
            Set(ByVal value As Integer)
                _NbrItems = value
            End Set
        End Property
        Public Property MenuItems() As CLS_MenuOptionInfo()
            Get
                Return _MenuItems
            End Get
            Set(value() As CLS_MenuOptionInfo)
                _MenuItems = value
            End Set

        End Property
        ''' <summary>
        ''' Detail records of the list; the add, delete and save methods all act on this list
        ''' directly.
        ''' </summary>
        Public Property ListDetail As List(Of CLS_TaskItemInfo)


        Public Property ItemTypes As Integer()

        Public Property ItemParams As String()

        Public Property NextItemSucc() As Integer()
            Get
                Return _NextItemSucc
            End Get
            Set(value() As Integer)
                _NextItemSucc = value
            End Set
        End Property

        Public Property NextItemFail() As Integer()
            Get
                Return _NextItemFail
            End Get
            Set(value() As Integer)
                _NextItemFail = value
            End Set
        End Property

        Public Property ItemDesc() As String()
            Get
                Return _ItemDesc
            End Get
            Set(value() As String)
                _ItemDesc = value
            End Set
        End Property

        Public Property ItemPreProc() As String()
            Get
                Return _ItemPreProc
            End Get
            Set(value() As String)
                _ItemPreProc = value
            End Set
        End Property

        Public Property ItemPostProc() As String()
            Get
                Return _ItemPostProc
            End Get
            Set(value() As String)
                _ItemPostProc = value
            End Set
        End Property

        Public Property ItemRunStatus() As Integer()
            Get
                Return _ItemRunStatus
            End Get
            Set(value() As Integer)
                _ItemRunStatus = value
            End Set
        End Property

        Public Property ItemLastRun() As DateTime()
            Get
                Return _ItemLastRun
            End Get
            Set(value() As DateTime)
                _ItemLastRun = value
            End Set
        End Property

        Public Property nbrPending As Integer
            Get
                Return _nbrPending
            End Get
            Set(value As Integer)
                _nbrPending = value
            End Set
        End Property

        Public Property nbrRunOK As Integer
            Get
                Return _nbrRunOK
            End Get
            Set(value As Integer)
                _nbrRunOK = value
            End Set
        End Property
        Public Property nbrRunError As Integer
            Get
                Return _nbrRunError
            End Get
            Set(value As Integer)
                _nbrRunError = value
            End Set
        End Property

        ''' <summary>
        ''' Reads the header, then the detail items filtered by task list id, and copies each item
        ''' into the parallel arrays. The arrays grow by one slot per item with ReDim Preserve, so
        ''' with three items each ends with indices 0 to 2. If the list has no items, no header
        ''' field is copied and Id stays as it was.
        ''' </summary>
        Private Sub LoadTaskList(ByVal TaskId As Integer)
            Try
                Dim x As Integer
                Dim nbrRecs As Integer
                Dim status As Integer

                _currentTaskList = _TypeList.GetTaskList(TaskId)
                Dim _filter As New CLS_TaskItemInfo()
                _filter.TaskListId = TaskId
                ListDetail = _TypeDetail.FindBy(_filter)

                ' Both the header and the detail list must come back; otherwise the throw below is
                ' caught by the handler and rethrown with its text added to the menu-options
                ' message.
                If Not _currentTaskList Is Nothing AndAlso Not ListDetail Is Nothing Then

                    _NbrItems = ListDetail.Count
                    If _NbrItems > 0 Then
                        Name = _currentTaskList.Name
                        Id = TaskId
                        Code = _currentTaskList.Code
                        Description = _currentTaskList.Description
                        currentStep = _currentTaskList.CurrentStep
                        IsSilenceMode = _currentTaskList.IsSilenceMode
                        nbrRecs = _NbrItems
                        ' Counters add onto their current values and are not reset, so they match
                        ' the data only on a first load into a fresh object.
                        For x = 1 To nbrRecs
                            ReDim Preserve _MenuItems(x - 1)
                            ReDim Preserve _NextItemSucc(x - 1)
                            ReDim Preserve _NextItemFail(x - 1)
                            ReDim Preserve _ItemDesc(x - 1)

                            ' ItemTypes and ItemParams are auto-properties, so ReDim Preserve
                            ' reads the property, builds the larger array and assigns it back.
                            ReDim Preserve ItemTypes(x - 1)
                            ReDim Preserve ItemParams(x - 1)
                            ReDim Preserve _ItemRunStatus(x - 1)
                            ReDim Preserve _ItemLastRun(x - 1)
                            ReDim Preserve _ItemPreProc(x - 1)
                            ReDim Preserve _ItemPostProc(x - 1)
                            _ItemDesc(x - 1) = ListDetail(x - 1).ItemDescription
                            ItemTypes(x - 1) = ListDetail(x - 1).ItemTypeId
                            ItemParams(x - 1) = ListDetail(x - 1).ItemParam
                            _ItemPreProc(x - 1) = ListDetail(x - 1).InputVariables
                            _ItemPostProc(x - 1) = ListDetail(x - 1).OutputVariables
                            _NextItemSucc(x - 1) = ListDetail(x - 1).NextItemSucc
                            _NextItemFail(x - 1) = ListDetail(x - 1).NextItemFail
                            status = ListDetail(x - 1).ExecutionStatus
                            _ItemRunStatus(x - 1) = status
                            _ItemLastRun(x - 1) = ListDetail(x - 1).LastExecution

                            ' Each stored status raises at most one counter; a status outside 0 to
                            ' 2 raises none, so pending + OK + error can be below the item count.
                            If status = ItemRunStatusPending Then
                                _nbrPending += 1
                            End If
                            If status = ItemRunStatusOK Then
                                _nbrRunOK += 1
                            End If
                            If status = ItemRunStatusError Then
                                _nbrRunError += 1
                            End If
                        Next
                    End If
                Else
                    Throw New Exception("Error al recuperar la lista solicitada")
                End If

            Catch ex As Exception
                Dim msg As String = String.Format("Error al cargar opciones menú. Detalle: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)

            End Try
        End Sub
        ''' <summary>
        ''' Maps the loaded status of the item at the zero-based index to its display text; an index
        ''' beyond the loaded arrays throws.
        ''' </summary>
        Public Function StringItemRunStatus(ByVal index As Integer) As String
            Dim statusStr As String
            If _ItemRunStatus(index) = ItemRunStatusPending Then
                statusStr = StringItemRunStatusPending
            ElseIf _ItemRunStatus(index) = ItemRunStatusOK Then
                statusStr = StringItemRunStatusOK
            ElseIf _ItemRunStatus(index) = ItemRunStatusError Then
                statusStr = StringItemRunStatusError
            Else
                statusStr = "Error de ejecución"
            End If
            Return statusStr
        End Function

        ''' <summary>
        ''' Records the result of one step. An evResult of 0 means success (status 1, "Ejecutada
        ''' OK"); any other value means error (status 2). The matching detail record in ListDetail
        ''' at ItemSeq gets the new status and the current time, is written back, and a log entry is
        ''' added. Returns the status code, and sets statusStr and lastUpdate through ByRef for the
        ''' caller's display.
        ''' </summary>
        Private Function UpdateItemRunStatus(ByVal TaskListId As Integer, ByVal evResult As Integer, ByVal ItemSeq As Integer, ByRef statusStr As String, ByRef lastUpdate As DateTime, ByVal execMode As Integer) As Integer

            Dim descItem As String = String.Empty

            ' initialize default value
            lastUpdate = Nothing

            Dim status As Integer

            Try

                Dim updatedStatus As Integer

                ' prepare taskItem values to update

                If evResult = 0 Then
                    updatedStatus = ItemRunStatusOK
                    statusStr = StringItemRunStatusOK
                Else
                    updatedStatus = ItemRunStatusError
                    statusStr = StringItemRunStatusError
                End If
                status = updatedStatus

                ' ItemSeq is a zero-based position in ListDetail, the same index used by the
                ' parallel arrays.
                Dim taskItemInfo As CLS_TaskItemInfo = ListDetail.Item(ItemSeq)

                ' prepare the current task item for updating
                taskItemInfo.ExecutionStatus = updatedStatus
                taskItemInfo.LastExecution = Now()

                ' update task item with the new value
                _TypeDetail.Update(taskItemInfo)
                ' prepare dates for the whole chain of tasks
                lastUpdate = taskItemInfo.LastExecution
                descItem = taskItemInfo.ItemDescription

                ' register log
                insertLogEntry(CInt(IIf(execMode = 1, LogExecuteStep, LogExecuteStepSeq)), "Se ejecutó etapa: " & descItem, TaskListId, descItem, ItemSeq, evResult)

            Catch ex As Exception
                Dim msg As String = String.Format("Error al actualizar estatus pendiente. Detalle:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

            Return status

        End Function
        ''' <summary>
        ''' Stores the step to resume from in the header and returns what the header update returns.
        ''' </summary>
        Public Function UpdateNextStep(ByVal currentStep As Integer) As Integer
            Try
                _currentTaskList.CurrentStep = currentStep
                Return _TypeList.Update(_currentTaskList)

            Catch ex As Exception
                Dim msg As String = String.Format("Error al actualizar siguiente paso ejecución. Detalle:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
        ''' <summary>
        ''' Sets every non-Nothing item back to pending with the current time, sets the header's
        ''' step to 0, and logs the reset. ListDetail and _currentTaskList must both be set, or the
        ''' wrapped exception is thrown.
        ''' </summary>
        Public Sub ResetList()
            Try
                For Each record As CLS_TaskItemInfo In ListDetail
                    If Not record Is Nothing Then

                        record.ExecutionStatus = ItemRunStatusPending
                        record.LastExecution = Now()

                        ' update task item with the new value
                        _TypeDetail.Update(record)

                    End If

                Next

                _currentTaskList.CurrentStep = 0

                ' update taskItem
                _TypeList.Update(_currentTaskList)
                insertLogEntry(LogResetList, "Se reinició ejecución de tarea: " & Name, 0, String.Empty, 0, 0)

            Catch ex As Exception
                Dim msg As String = String.Format("Error al reiniciar lista. Detalle:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Sub
        ''' <summary>
        ''' Inserts a new header from Code, Name, Description and IsSilenceMode, then inserts one
        ''' detail record for each non-Nothing entry of _MenuItems. ItemDesc, ItemTypes, ItemParams
        ''' and ItemPreProc must be at least as long as _MenuItems, and ListDetail must exist,
        ''' because each new record is appended to it.
        ''' </summary>
        Public Function InsertTaskList() As Integer

            Try
                Dim TaskListId As Integer

                Dim valRecs As Integer
                Dim xi As Integer

                _currentTaskList = New CLS_TaskListInfo With {.Code = Code, .Name = Name, .Description = Description, .IsSilenceMode = IsSilenceMode}
                TaskListId = _TypeList.Insert(_currentTaskList)
                Id = TaskListId

                ' Items are written only when the insert returned a positive id; otherwise the id
                ' is returned with no detail rows.
                If TaskListId > 0 Then
                    valRecs = _MenuItems.Length - 1

                    For xi = 0 To valRecs
                        If Not _MenuItems(xi) Is Nothing Then

                            Dim newDetailItem As New CLS_TaskItemInfo()
                            With newDetailItem
                                .TaskListId = TaskListId
                                If Not MenuItems(xi) Is Nothing Then
                                    .ItemId = MenuItems(xi).Id
                                End If
                                .ItemDescription = ItemDesc(xi)
                                .ItemTypeId = ItemTypes(xi)
                                .ItemParam = ItemParams(xi)
                                ' Order is one-based here, so the item at array index 0 is stored
                                ' with order 1.
                                .ItemOrder = xi + 1

                                If _ItemPreProc(xi) IsNot Nothing Then
                                    .InputVariables = _ItemPreProc(xi)
                                End If

                                ' register new detail item
                                _TypeDetail.Insert(newDetailItem)
                            End With

                            ' add detail item into current TaskList --- ListDetail
                            ListDetail.Add(newDetailItem)
                        End If

                    Next
                End If

                Return TaskListId

            Catch ex As Exception
                Dim msg As String = String.Format("Error al actualizar lista. Detalle:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Rewrites the header with its step reset to 0, deletes every stored item listed in
        ''' ListDetail by list id and order, then inserts one new item for each _MenuItems slot,
        ''' including Nothing slots, which keep ItemId unset. The old entries stay in ListDetail and
        ''' the new ones are appended after them. Returns the header update result, or 0 when no
        ''' header is loaded.
        ''' </summary>
        Public Function UpdateTaskList() As Integer

            Try
                Dim xi As Integer
                Dim valor As Integer
                Dim recUpdated As Integer
                If Not _currentTaskList Is Nothing Then
                    _currentTaskList.Code = Code
                    _currentTaskList.Name = Name
                    _currentTaskList.Description = Description
                    _currentTaskList.CurrentStep = 0
                    _currentTaskList.IsSilenceMode = IsSilenceMode

                    recUpdated = _TypeList.Update(_currentTaskList)

                End If

                If Not ListDetail Is Nothing Then
                    For Each record As CLS_TaskItemInfo In ListDetail
                        If Not record Is Nothing Then
                            _TypeDetail.Delete(record.TaskListId, record.ItemOrder)
                        End If
                    Next
                End If

                ' _MenuItems and the parallel arrays must be set and equally long, or the index
                ' access fails and is rethrown wrapped.
                valor = _MenuItems.Length - 1

                For xi = 0 To valor

                    Dim newDetailItem As New CLS_TaskItemInfo()
                    With newDetailItem
                        .TaskListId = Id
                        If Not _MenuItems(xi) Is Nothing Then
                            .ItemId = _MenuItems(xi).Id
                        End If
                        .ItemDescription = ItemDesc(xi)
                        .ItemTypeId = ItemTypes(xi)
                        .ItemParam = ItemParams(xi)
                        .ItemOrder = xi + 1

                        .InputVariables = _ItemPreProc(xi)

                    End With
                    ' register new detail item

                    _TypeDetail.Insert(newDetailItem)

                    ' add detail item into current TaskList --- ListDetail
                    ListDetail.Add(newDetailItem)
                Next

                Return recUpdated
            Catch ex As Exception
                Dim msg As String = String.Format("Error al actualizar lista. Detalle:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Validates, then inserts the header when Id is 0 or updates it otherwise, clears all
        ''' stored items of the list, and inserts every ListDetail entry again. Validation throws on
        ''' any problem, so the If below only goes on when it passes, and its message reaches the
        ''' caller wrapped in the save message.
        ''' </summary>
        Public Function SaveTaskList() As Integer
            Try
                If ConfigurationIsValid() Then

                    If _currentTaskList Is Nothing Then
                        _currentTaskList = New CLS_TaskListInfo()
                    End If

                    _currentTaskList.Code = Code
                    _currentTaskList.Name = Name
                    _currentTaskList.Description = Description
                    _currentTaskList.CurrentStep = 0
                    _currentTaskList.IsSilenceMode = IsSilenceMode
                    ' The creation user comes from the current global user's initials, so a user
                    ' must be set before saving.
                    _currentTaskList.CreationUser = [GLOBAL].gUsuario.Iniciales
                    _currentTaskList.Id = Id

                    ' An Id of 0 marks an unsaved list; the insert returns the new id, which is
                    ' copied back to Id below.
                    If _currentTaskList.Id = 0 Then
                        _currentTaskList.Id = _TypeList.Insert(_currentTaskList)
                    Else
                        _TypeList.Update(_currentTaskList)
                    End If
                    Id = _currentTaskList.Id

                    ' clear items detail before save
                    _TypeDetail.ClearItems(_currentTaskList.Id)

                    ' Orders are renumbered from the list position and are zero-based here, so
                    ' three items are saved as orders 0, 1 and 2, unlike the one-based orders
                    ' written by InsertTaskList and UpdateTaskList.
                    For k = 0 To ListDetail.Count - 1
                        Dim item As CLS_TaskItemInfo = ListDetail.Item(k)
                        item.ItemOrder = k
                        item.TaskListId = _currentTaskList.Id
                        _TypeDetail.Insert(item)
                    Next

                    ' update item into TaskList object
                    SaveTaskList = _currentTaskList.Id
                End If

            Catch ex As Exception
                Dim msg As String = String.Format("Error al guardar la lista. Detalle: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Returns True or throws; it never returns False. Code, Name and a non-empty ListDetail
        ''' are required, and every item needs a description. An item with ItemId 0 (no menu option)
        ''' also needs a parameter and an item type above 0, so an item with ItemId 0, parameter "x"
        ''' and type 0 fails on the type check.
        ''' </summary>
        Public Function ConfigurationIsValid() As Boolean

            If String.IsNullOrEmpty(Code) Then
                Throw New Exception("El código de la tarea no es válido. Inténtelo de nuevo.")

            ElseIf String.IsNullOrEmpty(Name) Then
                Throw New Exception("El nombre de la tarea no es válido. Inténtelo de nuevo.")

            ElseIf ListDetail Is Nothing OrElse ListDetail.Count <= 0 Then
                Throw New Exception("La tarea que intenta registrar está vacía. Verifique los datos antes de guardarla.")

            Else
                For Each config As CLS_TaskItemInfo In ListDetail
                    If String.IsNullOrEmpty(config.ItemDescription) Then
                        Throw New Exception("La tarea contiene etapas sin descripción. Intentelo de nuevo.")
                    ElseIf config.ItemId = 0 AndAlso String.IsNullOrEmpty(config.ItemParam) Then
                        Throw New Exception(String.Format("No ha definido comando o parámetro para la etapa '{0}'", config.ItemDescription))

                    ElseIf config.ItemId = 0 AndAlso config.ItemTypeId <= 0 Then
                        Throw New Exception(String.Format("No ha definido tipo de objeto para la etapa '{0}'. Inténtelo de nuevo.", config.ItemDescription))
                    End If
                Next

            End If
            Return True
        End Function

        ''' <summary>
        ''' Writes one log row tagged with this list's Id and Name, the current time and the current
        ''' user's initials. A failure is shown in a message box and returns -1 instead of throwing,
        ''' so callers must check for a negative result.
        ''' </summary>
        Public Function insertLogEntry(ByVal eventType As Integer, ByVal eventDesc As String, _
                                                        ByVal ItemId As Integer, ByVal ItemDesc As String, _
                                                        ByVal ItemOrder As Integer, ByVal eventResult As Integer) As Integer

            Dim retVal As Integer

            Try
                retVal = (New CLS_TASKLIST_LOG() With {.TaskList_id = Id, .TaskList_Name = Name, .Item_Id = ItemId, .Item_Desc = ItemDesc, .Item_Order = ItemOrder, .Event_Type = eventType, .Event_Date = Now(), .Event_User = [GLOBAL].gUsuario.Iniciales, .Event_Desc = eventDesc, .Event_Result = eventResult}).Insert()

            Catch ex As Exception
                MessageBox.Show("Error al registrar bitácora. Detalle: " & ex.Message, "Error al registrar entrada en bitácora", MessageBoxButtons.OK, MessageBoxIcon.Error)
                retVal = -1
            End Try

            Return retVal

        End Function
        ''' <summary>
        ''' Replaces the stored input-variable text of the item found by this list's Id and
        ''' itemOrder, and returns the update result; a missing item is reported through the wrapped
        ''' exception.
        ''' </summary>
        Public Function SavePrevProc(ByVal s As String, itemId As Integer, itemOrder As Integer) As Integer
            Dim kount As Integer
            Try
                Dim task_item As CLS_TaskItemInfo = _TypeDetail.GetTaskListItem(Id, itemOrder)
                If Not task_item Is Nothing Then
                    task_item.InputVariables = s
                    kount = _TypeDetail.Update(task_item)
                Else
                    Throw New Exception(String.Format("No se encontró la etapa '{0}' de la tarea '{1}'.", itemOrder, Id))
                End If

            Catch ex As Exception
                Dim msg As String = String.Format("Error al actualizar procesamiento previo del elemento. Detalle:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
            SavePrevProc = kount
        End Function
        ''' <summary>
        ''' Inicializa los objetos de ambientes de ejecución de los scripts, para inicio de ejecución
        ''' de la lista de tareas (Prev_Processing)
        ''' </summary>
        Public Function InitTaskListExecution(ByVal GlobalVars As String()) As Integer

            ' Every call replaces _sessionVars with a new object, so calling it again during a run
            ' drops the variables set so far. Returns the log entry result, which is -1 when the
            ' log write fails.
            Try

                ' instanciando variables de sesión
                _sessionVars = New CLS_SESS_VARS()

                ' fijando valores comunes para el inicio de la lista
                _sessionVars.putVar("sys_common_user", _sessionVars.getSessionId())
                ' The start time is stored as text using underscores in place of date and time
                ' separators.
                _sessionVars.putVar("sys_common_date_begin", Format(Now(), "yyyy_MM_dd HH_mm"))

                ' verificando si existen variables globales definidas por configuracion
                If Not GlobalVars Is Nothing AndAlso GlobalVars.Length > 0 Then
                    ' Each non-Nothing global value is stored as custom_global_ plus its index;
                    ' Nothing entries are skipped but keep their index, so {"a", Nothing, "c"}
                    ' yields custom_global_0 and custom_global_2.
                    For k = 0 To GlobalVars.Length - 1
                        If Not GlobalVars(k) Is Nothing Then
                            _sessionVars.putVar(String.Format("{0}_{1}", "custom_global", k), GlobalVars(k))
                        End If
                    Next
                End If

                ' variables de usuario
                _sessionVars.putVar("gUsuario", [GLOBAL].gUsuario.Iniciales)
                _sessionVars.putVar("gUsuarioElementoNivel", [GLOBAL].gUsuario.Nivel)
                _sessionVars.putVar("gUsuarioElementoPuesto", [GLOBAL].gUsuario.PositionCode)
                _sessionVars.putVar("gUsuarioElementoGrupo", [GLOBAL].gUsuario.GroupCode)
                ' A Nothing user code is stored as an empty string.
                _sessionVars.putVar("gUsuarioElementoCodigo", IIf(IsNothing([GLOBAL].gUsuario.Codigo), String.Empty, [GLOBAL].gUsuario.Codigo))
                _sessionVars.putVar("gUsuarioElementoIdPadre", [GLOBAL].gUsuario.IdJefe)


                Return insertLogEntry(LogBeginExecuteListSeq, "Inicia ejecución lista: " & Name, 0, String.Empty, 0, 0)

            Catch ex As Exception
                Dim msg As String = String.Format("Error al dar inicio a ejecución de lista. Detalle:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Obtiene cada elemento del array de Items que corresponde a la lista de
        ''' Tareas a ejecutar de forma secuencial
        ''' </summary>
        Public Function Pre_ProcessTask_Item(ByVal step_ As Integer) As Integer
            ' Stays 0 when a session already exists, so the check below passes without logging a
            ' new start.
            Dim headLog As Integer
            Dim varFound As Boolean
            Try
                ' step_ is a zero-based position that must be below the MenuItems length; when
                ' MenuItems is Nothing or the step is past its end, the result is -1.
                If Not _MenuItems Is Nothing AndAlso step_ < MenuItems.Length Then


                    If _sessionVars Is Nothing Then
                        ' instanciar objetos para preprocesamiento
                        headLog = InitTaskListExecution(Nothing)
                    End If

                    ' A negative start result means the log write failed, and the step returns -1
                    ' without processing its variables.
                    If headLog >= 0 Then

                        ' revisando previo procesamiento de elemento menu

                        If _sessionVars Is Nothing Then
                            Pre_ProcessTask_Item = 0
                        ElseIf CInt(_sessionVars.getSessionId()) <= 0 Then
                            Pre_ProcessTask_Item = 0
                        ElseIf _ItemPreProc(step_) Is Nothing Then
                            Pre_ProcessTask_Item = 0
                        ElseIf _ItemPreProc(step_).Length = 0 Then
                            Pre_ProcessTask_Item = 0
                        Else
                            ' -processing variables
                            _sessionVars.putVar("step_order", step_ + 1)

                            Dim xx As Integer
                            Dim buffer As String = String.Empty
                            Dim nameAndValue() As String
                            Dim varValue As String

                            ' Text is a ';'-separated list of name=value assignments. The loop
                            ' stops before the last segment, so each assignment must end with ';':
                            ' "a=b;c=d;" processes a=b and c=d and ignores the empty tail.
                            Dim vars_ As String() = _ItemPreProc(step_).Split(";")
                            For xx = 1 To vars_.Length - 1
                                buffer = String.Empty

                                nameAndValue = vars_(xx - 1).Split("=")
                                ' With more than one '=', the first two value parts are joined
                                ' with LiteralEndOfLine and any further parts are dropped.
                                If nameAndValue.Length > 2 Then
                                    ' valor del elemento con &&
                                    nameAndValue(1) = nameAndValue(1) & LiteralEndOfLine & nameAndValue(2)
                                End If

                                ' A segment with no '=' is skipped.
                                If nameAndValue.Length >= 2 Then
                                    Dim varName As String = nameAndValue(0)
                                    ' A value starting with LiteralInstruction is a literal with
                                    ' its first and last characters removed. Any other value names
                                    ' an existing session variable, whose content is copied into
                                    ' varName.
                                    If nameAndValue(1).Length > 0 AndAlso nameAndValue(1).Substring(0, 1) = LiteralInstruction Then
                                        Try
                                            ' A literal of one character makes the length
                                            ' negative, the Substring call throws, and the value
                                            ' becomes empty.
                                            varValue = nameAndValue(1).Substring(1, nameAndValue(1).Length - 2)
                                        Catch ex As Exception
                                            varValue = String.Empty
                                        End Try
                                    Else
                                        buffer = nameAndValue(1)
                                        ' A name not found in the session still goes to putVar
                                        ' with whatever getVar returned; varFound is not checked.
                                        varValue = _sessionVars.getVar(buffer, varFound)
                                    End If

                                    _sessionVars.putVar(varName, varValue)

                                End If

                            Next

                            ' After the loop the counter equals the number of ';' segments, so
                            ' "a=b;c=d;" returns 3.
                            Pre_ProcessTask_Item = xx

                        End If

                    Else
                        Pre_ProcessTask_Item = -1
                    End If
                Else
                    Console.WriteLine("Lista sin elementos a procesar")
                    Pre_ProcessTask_Item = -1
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("Error al obtener siguiente elemento. Detalle:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Records the run result of the step at zero-based step_ through UpdateItemRunStatus, then
        ''' pushes an entry to the application's log of user actions. Returns status code 1 or 2,
        ''' and passes the status text and time through newStatus and newDate.
        ''' </summary>
        Public Function Post_ProcessTask_Item(ByVal step_ As Integer, ByVal Run_Status As Integer, ByRef newStatus As String, ByRef newDate As DateTime, ByVal InteractiveMode As Integer) As Integer


            Try
                Dim retval As Integer

                ' registrar fin de ejecución de tarea
                retval = UpdateItemRunStatus(ListDetail(step_).ItemId, Run_Status, step_, newStatus, newDate, InteractiveMode)

                Dim _bitacora As New CLS_Bitacora()
                _bitacora.PushBitacora([GLOBAL].gUsuario, CLS_BitacoraInfo.eType.EJECUTAR_LISTA_TAREAS, String.Format("Se ejecutò la lista de tareas '{0}'. Etapa: '{1}'.", Name, ListDetail.Item(step_).ItemDescription))

                Return retval
            Catch ex As Exception
                Dim msg As String = String.Format("Error al realizar post-procesamiento. Detalle:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function
        ''' <summary>
        ''' Closes the session and clears the field so the next Pre_ProcessTask_Item starts a fresh
        ''' one; errors are only written to the console.
        ''' </summary>
        Public Sub CloseSession()

            Try

                If Not _sessionVars Is Nothing Then
                    _sessionVars.closeSession()
                    _sessionVars = Nothing
                End If

            Catch ex As Exception
                Console.WriteLine("Error en " & ex.TargetSite.Name & ". Detalle: " & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Returns 0 when no session is open.
        ''' </summary>
        Public Function SessionId() As Integer
            Dim session As Integer

            Try
                If Not _sessionVars Is Nothing Then
                    session = CInt(_sessionVars.getSessionId())
                End If

            Catch ex As Exception
                Dim msg As String = String.Format("Error al obtener variables de sesión. Detalle:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)

            End Try
            Return session

        End Function

        ''' <summary>
        ''' Deletes the stored item only when it has a positive list id, since items not yet saved
        ''' carry 0, then removes it from ListDetail. Returns True for any non-Nothing item and
        ''' False for Nothing.
        ''' </summary>
        Public Function DeleteTask(ByVal TaskItem As CLS_TaskItemInfo) As Boolean
            Try
                If Not TaskItem Is Nothing Then
                    If TaskItem.TaskListId > 0 Then
                        _TypeDetail.Delete(TaskItem.TaskListId, TaskItem.ItemOrder)
                    End If
                    If ListDetail.Contains(TaskItem) Then ListDetail.Remove(TaskItem)
                    Return True
                End If

            Catch ex As Exception
                Dim msg As String = String.Format("Error al eliminar la etapa de la tarea actual. Detalle:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Deletes the items before the header, by the given id rather than this object's Id;
        ''' ListDetail and the loaded fields are left as they are.
        ''' </summary>
        Public Function DeleteTaskList(ByVal TaskListId As Integer) As Boolean

            Try
                ' Delete all items for the current TaskList
                _TypeDetail.ClearItems(TaskListId)
                ' remove current task but only for the current record
                _TypeList.Delete(TaskListId)
                Return True
            Catch ex As Exception
                Dim msg As String = String.Format("Error al actualizar procesamiento previo del elemento. Detalle:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        Public Function GetTaskListId(ByVal TrasList_Name As String) As Integer

            Return _TypeList.GetTaskListId(TrasList_Name)

        End Function
        ''' <summary>
        ''' Returns the log entries of one list as date, user and description columns, in the order
        ''' findBy returns them; with no entries the table is empty but keeps its columns.
        ''' </summary>
        Public Shared Function GetLogMain(ByVal TaskListId As Integer) As DataTable
            Try
                Dim ds As DataTable
                Dim elems As CLS_TASKLIST_LOG()
                elems = CLS_TASKLIST_LOG.findBy(New CLS_TASKLIST_LOG() With {.TaskList_id = TaskListId})
                ds = New DataTable("LogMainTable")

                ds.Columns.Add("Event_Date", GetType(DateTime))
                ds.Columns.Add("Event_User", GetType(String))
                ds.Columns.Add("Event_Desc", GetType(String))

                If elems IsNot Nothing AndAlso elems.Length > 0 Then

                    Dim row As DataRow
                    For Each item As CLS_TASKLIST_LOG In elems
                        row = ds.NewRow()
                        row("Event_Desc") = item.Event_Desc
                        row("Event_Date") = item.Event_Date
                        row("Event_User") = item.Event_User
                        ds.Rows.Add(row)
                    Next

                End If

                Return ds

            Catch ex As Exception
                Dim msg As String = String.Format("Error en GetLogMain. Detalle:{0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        Public Function GetSimpleHelpTable() As DataTable
            Return _TypeList.GetSimpleHelpTable()
        End Function

        Public Function FindBy(ByVal TaskList As CLS_TaskListInfo) As List(Of CLS_TaskListInfo)
            Return _TypeList.FindBy(TaskList)
        End Function


        ''' <summary>
        ''' Returns the catalog variables of one module and mode. Var_Id is part of the schema but
        ''' never filled, so it holds DBNull in every row. An empty result gives an empty table; any
        ''' error is written to the console and returns Nothing.
        ''' </summary>
        Public Shared Function GetModuleVars(ByVal moduleName As String, ByVal varMode As String) As DataTable

            Try
                Dim ds As New DataTable()

                ' Schema
                ds.Columns.Add("Var_Id", GetType(Integer))
                ds.Columns.Add("Module_Name", GetType(String))
                ds.Columns.Add("Var_Name", GetType(String))
                ds.Columns.Add("Var_Desc", GetType(String))
                ds.Columns.Add("Var_Type", GetType(String))
                ds.Columns.Add("Create_Date", GetType(DateTime))
                ds.Columns.Add("Var_Mode", GetType(String))

                Dim module_vars() As CLS_SESS_VARS_CAT
                module_vars = CLS_SESS_VARS_CAT.findBy(New CLS_SESS_VARS_CAT() With {.Module_Name = moduleName, .Var_Mode = varMode})

                If Not module_vars Is Nothing AndAlso module_vars.Length > 0 Then
                    Dim row As DataRow
                    For Each item As CLS_SESS_VARS_CAT In module_vars
                        If Not item Is Nothing Then
                            row = ds.NewRow()
                            row("Module_Name") = item.Module_Name
                            row("Var_Name") = item.Var_Name
                            row("Var_Desc") = item.Var_Desc
                            row("Var_Type") = item.Var_Type
                            row("Create_Date") = item.Create_Date
                            row("Var_Mode") = item.Var_Mode
                            ds.Rows.Add(row)
                        End If
                    Next
                End If

                ds.TableName = "ModuleVars"

                Return ds

            Catch ex As Exception
                Console.WriteLine("Error al obtener la lista de variables por módulo")
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Builds a table of catalog variables for several modules, searched in array order. The
        ''' schema table only serves as a template for Clone. An empty moduleNames returns Nothing,
        ''' and so does any error, including a Nothing array.
        ''' </summary>
        Public Shared Function GetPriorModuleVars(ByVal moduleNames As String(), ByVal varMode As String) As DataTable
            Try
                Dim ds As New DataTable()
                ' Schema
                ds.Columns.Add("Var_Id", GetType(Integer))
                ds.Columns.Add("Module_Name", GetType(String))
                ds.Columns.Add("Var_Name", GetType(String))
                ds.Columns.Add("Var_Desc", GetType(String))
                ds.Columns.Add("Var_Type", GetType(String))
                ds.Columns.Add("Create_Date", GetType(DateTime))
                ds.Columns.Add("Var_Mode", GetType(String))

                Dim dsModVars As DataTable = Nothing

                'recuperamos variables de cada modulo
                If moduleNames.Length > 0 Then
                    dsModVars = ds.Clone()

                    Dim x As Integer

                    Dim module_vars() As CLS_SESS_VARS_CAT
                    For x = 1 To moduleNames.Length
                        ' x is one-based, so rows from the first module get Var_Id 1 and rows from
                        ' the second get 2; Var_Id is the module's position in moduleNames, not a
                        ' stored id.
                        module_vars = CLS_SESS_VARS_CAT.findBy(New CLS_SESS_VARS_CAT() With {.Module_Name = moduleNames(x - 1), .Var_Mode = varMode})
                        If Not module_vars Is Nothing AndAlso module_vars.Length > 0 Then
                            For Each item As CLS_SESS_VARS_CAT In module_vars
                                ' Entries whose module name is empty or only spaces are left out.
                                If Not item Is Nothing AndAlso Not item.Module_Name.Trim = String.Empty Then
                                    Dim row As DataRow
                                    row = dsModVars.NewRow()
                                    row("Var_Id") = x
                                    row("Module_Name") = item.Module_Name
                                    row("Var_Name") = item.Var_Name
                                    row("Var_Desc") = item.Var_Desc
                                    row("Var_Type") = item.Var_Type
                                    row("Create_Date") = item.Create_Date
                                    row("Var_Mode") = item.Var_Mode
                                    dsModVars.Rows.Add(row)
                                End If
                            Next

                        End If

                    Next

                End If

                Return dsModVars

            Catch ex As Exception
                Console.WriteLine("Error al recuperar variables. Detalle:" & ex.Message)
                Return Nothing
            End Try
        End Function


        ''' <summary>
        ''' Returns every catalog variable with no filter. Unlike GetModuleVars, an empty catalog
        ''' returns Nothing instead of an empty table, and Var_Id is likewise left unset.
        ''' </summary>
        Public Shared Function GetAllModuleVars() As DataTable

            Dim ds As DataTable = Nothing

            Try
                Dim row As DataRow
                Dim var As CLS_SESS_VARS_CAT()

                var = CLS_SESS_VARS_CAT.findBy(New CLS_SESS_VARS_CAT())

                If Not var Is Nothing AndAlso var.Length > 0 Then
                    ds = New DataTable()

                    ' Schema
                    ds.Columns.Add("Var_Id", GetType(Integer))
                    ds.Columns.Add("Module_Name", GetType(String))
                    ds.Columns.Add("Var_Name", GetType(String))
                    ds.Columns.Add("Var_Desc", GetType(String))
                    ds.Columns.Add("Var_Type", GetType(String))
                    ds.Columns.Add("Create_Date", GetType(DateTime))
                    ds.Columns.Add("Var_Mode", GetType(String))

                    For Each var_ As CLS_SESS_VARS_CAT In var
                        If Not var_ Is Nothing Then
                            row = ds.NewRow()
                            row("Module_Name") = var_.Module_Name
                            row("Var_Name") = var_.Var_Name
                            row("Var_Desc") = var_.Var_Desc
                            row("Var_Type") = var_.Var_Type
                            row("Create_Date") = var_.Create_Date
                            row("Var_Mode") = var_.Var_Mode
                            ds.Rows.Add(row)
                        End If
                    Next
                End If

                If ds IsNot Nothing Then
                    ds.TableName = "ModuleVars"
                End If

                Return ds

            Catch ex As Exception
                Console.WriteLine("Error al recuperar variables")
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Returns "Elemento lista encontrado" when the option exists and is of the list type, an
        ''' empty string when it exists with another type, "Elemento lista no encontrado" when it is
        ''' missing or its id is not positive, and an error message when anything throws. Callers
        ''' tell these cases apart by the returned text alone.
        ''' </summary>
        Public Shared Function ValidateMenuElementForList(ByVal OptionId As Integer) As String
            Try
                Dim mnuPathElem As CLS_MenuOptionInfo
                Dim TypeMenu As New CLS_MENU_FILE()
                mnuPathElem = TypeMenu.GetEntityObject(OptionId, False)

                If Not mnuPathElem Is Nothing AndAlso mnuPathElem.Id > 0 Then
                    ' recuperando id de tipo elemento "listas"

                    Dim type As New CLS_OptionType()
                    Dim listOptionType As CLS_OptionTypeInfo = type.GetEntityObject(CLS_OptionTypeInfo.STR_TYPE_LIST)

                    If mnuPathElem.ItemType = listOptionType.Id Then
                        Console.WriteLine("Elemento lista encontrado")
                        Return "Elemento lista encontrado"
                    Else
                        Return String.Empty
                    End If
                Else
                    Console.WriteLine("Elemento lista no encontrado")
                    Return "Elemento lista no encontrado"
                End If

            Catch ex As Exception
                Console.WriteLine("Error en " & ex.TargetSite.Name & ". Detalle: " & ex.Message)
                Return "Error al validar parámetros: " & ex.Message
            End Try
        End Function
        Public Function GetTaskListName(ByVal TaskList_Id As Integer) As String
            Return _TypeList.GetTaskListName(TaskList_Id)
        End Function
    End Class
End Namespace
