' Builds a tabular dashboard from a stored CLS_EFCONF20 record. The record supplies the column
' definitions and an ordered list of instruction lines. A stored-procedure result supplies
' balances that are searched by heading and department. Each instruction line prints a row, folds
' its values into a one-row running accumulator, or expands a level into rows read from the
' workspace table. Every value column is paired with a ratio column, which holds the value divided
' by a base that the same line looks up. Snapshots of the accumulator, named by each line's nVar,
' let later lines reuse earlier subtotals. GetInitialPresentation must run before
' GetDrillDownTable, because the drill-down clones the presentation and accumulator schemas that
' GetInitialPresentation builds.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer

Namespace eBook.BusinessLayer
  ''' <summary>
  ''' The instance keeps several pieces of state: the wrapped record, lazily cached column lists,
  ''' the presentation table and the running accumulator. The private Load_ overloads and the
  ''' arithmetic helpers all read and write the shared Acumulator and _DataTablePresentation_
  ''' fields. For that reason, one instance should not build two presentations at once.
  ''' </summary>
  Public Class CLS_DashBoard
#Region "Definitions"

#End Region

#Region "Constructors"
    ''' <summary>
    ''' With no record attached, _DashBoardObj_ stays Nothing. ColumnsConfiguration then never loads
    ''' by itself, and GetInitialPresentation returns Nothing. FindBy uses instances made this way
    ''' both as the search probe and as the source of default values.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' The record is built by CLS_EFCONF20's own Id constructor and then copied into the properties
    ''' by Load_. What an unknown Id yields depends on that constructor.
    ''' </summary>
    Public Sub New(ByVal Id As Integer)
      Load_(New CLS_EFCONF20(Id))
    End Sub

    ''' <summary>
    ''' Keeps the given record by reference. Because of that, later WorkSpaceId assignments are
    ''' written back into this same object.
    ''' </summary>
    Public Sub New(ByVal DashBoard As CLS_EFCONF20)
      Load_(DashBoard)
    End Sub

#End Region

#Region "Propiedades"
    ''' <summary>
    ''' A non-Nothing value here means the instance was loaded from a record. ColumnsConfiguration
    ''' and GetInitialPresentation both test this before doing any work.
    ''' </summary>
    Private _DashBoardObj_ As CLS_EFCONF20

    Public Property Id As Integer

    Public Property Name As String = String.Empty

    Public Property Prompt As String

    Public Property ConfigurationTable As String = String.Empty

    Public Property ParentId As Integer

    Public Property Status As eStatus

    Public Property MenuType As eMenuType

    Private _WorkSpaceId As Integer

    ''' <summary>
    ''' The setter also copies the value into the record's Cvebloq20 when a record is attached, so
    ''' the two stay in step. It does not reset the cached WorkSpace object, so a WorkSpace already
    ''' built for an earlier Id is kept.
    ''' </summary>
    Public Property WorkSpaceId As Integer
      Set(value As Integer)
        _WorkSpaceId = value
        If _DashBoardObj_ IsNot Nothing Then
          _DashBoardObj_.Cvebloq20 = value
        End If
      End Set
      Get
        Return _WorkSpaceId
      End Get
    End Property

    Public Property ExcelPath As String = String.Empty

    Public Property FormattedXlsFullPath As String = String.Empty

    Public Property CrystalReport As String = String.Empty

    Public Property maximoDetalleCaroneERP As Boolean = False
    Public Property idReportCaroneERP As Integer = 0
    Public Property FormattedXlsIsPublished As Boolean

    Public Property StoredProcedureName As String = String.Empty

    Public Property DetailsBookId As Integer

    Public Property DetailViewId As Integer

    Public Property DocumentIdColumnName As String = String.Empty

    Public Property AllowZeros As Boolean

    ''' <summary>
    ''' Loaded at most once, by asking CLS_DashBoard_ColumnConfiguration.FindBy for entries whose
    ''' DashBoardId equals Id, and only when a record is attached. The setter replaces this cache
    ''' but not the four filtered lists below. A list that was already computed keeps its old
    ''' contents after a new configuration is assigned.
    ''' </summary>
    Public Property ColumnsConfiguration As List(Of CLS_DashBoard_ColumnConfiguration)
      Get
        If _CLS_DashBoard_ColumnConfig_Lst_ Is Nothing AndAlso _DashBoardObj_ IsNot Nothing Then
          Dim dummy As New CLS_DashBoard_ColumnConfiguration
          dummy.DashBoardId = Id
          _CLS_DashBoard_ColumnConfig_Lst_ = CLS_DashBoard_ColumnConfiguration.FindBy(dummy)
        End If
        Return _CLS_DashBoard_ColumnConfig_Lst_
      End Get
      Set(value As List(Of CLS_DashBoard_ColumnConfiguration))
        _CLS_DashBoard_ColumnConfig_Lst_ = value
      End Set
    End Property

    ''' <summary>
    ''' Filtered once from ColumnsConfiguration in stored order and then cached. It is an empty list
    ''' when no level entries exist. Position i is paired with the i-th pipe-separated segment of a
    ''' level path in LoadAcumulatorTotalized and GetDrillDownTable, so the stored order defines the
    ''' level hierarchy.
    ''' </summary>
    Public ReadOnly Property LevelColumns As List(Of CLS_DashBoard_ColumnConfiguration)
      Get
        If _LevelColumns_Lst_ Is Nothing AndAlso ColumnsConfiguration IsNot Nothing Then
          _LevelColumns_Lst_ = New List(Of CLS_DashBoard_ColumnConfiguration)
          For Each item In ColumnsConfiguration
            If item IsNot Nothing AndAlso item.ColumnType = CLS_DashBoard_ColumnConfiguration.eConfigurationType.Level Then
              _LevelColumns_Lst_.Add(item)
            End If
          Next
        End If
        Return _LevelColumns_Lst_
      End Get
    End Property

    ''' <summary>
    ''' Cached in the same way as LevelColumns. The SQL builders only ever use the first entry, to
    ''' add a single department condition.
    ''' </summary>
    Public ReadOnly Property DepartmentColumns As List(Of CLS_DashBoard_ColumnConfiguration)
      Get
        If _DepartmentColumns_Lst_ Is Nothing AndAlso ColumnsConfiguration IsNot Nothing Then
          _DepartmentColumns_Lst_ = New List(Of CLS_DashBoard_ColumnConfiguration)
          For Each item In ColumnsConfiguration
            If item IsNot Nothing AndAlso item.ColumnType = CLS_DashBoard_ColumnConfiguration.eConfigurationType.Department Then
              _DepartmentColumns_Lst_.Add(item)
            End If
          Next
        End If
        Return _DepartmentColumns_Lst_
      End Get
    End Property

    ''' <summary>
    ''' Unlike the other filtered lists, this one stays Nothing when ColumnsConfiguration is empty,
    ''' and it is rechecked on each read until entries exist. Its entries define the numeric columns
    ''' of the presentation and accumulator and the SUM list of the drill-down query.
    ''' </summary>
    Public ReadOnly Property DataColumns As List(Of CLS_DashBoard_ColumnConfiguration)
      Get
        If _DataColumns_Lst_ Is Nothing AndAlso ColumnsConfiguration IsNot Nothing AndAlso ColumnsConfiguration.Count > 0 Then
          _DataColumns_Lst_ = New List(Of CLS_DashBoard_ColumnConfiguration)
          For Each item In ColumnsConfiguration
            If item IsNot Nothing AndAlso item.ColumnType = CLS_DashBoard_ColumnConfiguration.eConfigurationType.Data Then
              _DataColumns_Lst_.Add(item)
            End If
          Next
        End If
        Return _DataColumns_Lst_
      End Get
    End Property

    ''' <summary>
    ''' For these entries, DescriptionColumn holds a DataColumn expression instead of a description.
    ''' Load_() uses it to build computed columns.
    ''' </summary>
    Public ReadOnly Property FormulaColumns As List(Of CLS_DashBoard_ColumnConfiguration)
      Get
        If _FormulaColumns_Lst_ Is Nothing AndAlso ColumnsConfiguration IsNot Nothing Then
          _FormulaColumns_Lst_ = New List(Of CLS_DashBoard_ColumnConfiguration)
          For Each item In ColumnsConfiguration
            If item IsNot Nothing AndAlso item.ColumnType = CLS_DashBoard_ColumnConfiguration.eConfigurationType.Formula Then
              _FormulaColumns_Lst_.Add(item)
            End If
          Next
        End If
        Return _FormulaColumns_Lst_
      End Get
    End Property

    ''' <summary>
    ''' Built lazily from WorkSpaceId and Nothing while that Id is zero or negative. Its TableName
    ''' is the table that LoadAcumulatorTotalized and GetDrillDownTable query, so both need a
    ''' positive WorkSpaceId.
    ''' </summary>
    Public Property WorkSpace As CLS_WorkSpace
      Get
        If _Workspace_Object_ Is Nothing AndAlso WorkSpaceId > 0 Then
          _Workspace_Object_ = New CLS_WorkSpace(WorkSpaceId)
        End If
        Return _Workspace_Object_
      End Get
      Set(value As CLS_WorkSpace)
        _Workspace_Object_ = value
      End Set
    End Property

    Private _Workspace_Object_ As CLS_WorkSpace

    ''' <summary>
    ''' Running total holding one Double column per data column. Only row 0 is used, and a table
    ''' with no rows means no running total yet. LimpiarDatosDesemp empties it after subtotal lines,
    ''' and the first later contribution seeds a new row.
    ''' </summary>
    Public Property Acumulator As DataTable

    Private _CLS_DashBoard_ColumnConfig_Lst_ As List(Of CLS_DashBoard_ColumnConfiguration)

    Private _LevelColumns_Lst_ As List(Of CLS_DashBoard_ColumnConfiguration)

    Private _DepartmentColumns_Lst_ As List(Of CLS_DashBoard_ColumnConfiguration)

    Private _DataColumns_Lst_ As List(Of CLS_DashBoard_ColumnConfiguration)

    Private _FormulaColumns_Lst_ As List(Of CLS_DashBoard_ColumnConfiguration)

    ''' <summary>
    ''' Ordered instruction lines read from the record by GetInitialPresentation. Load_(dt)
    ''' processes them in this order, so a line can only reuse snapshots written by earlier lines.
    ''' </summary>
    Private _OperationConfig_Lst_ As List(Of CLS_DashBoardOperationConfig)

    ''' <summary>
    ''' Rebuilt on each GetInitialPresentation. It holds nine fixed text columns, then a value and
    ''' ratio pair per data column, then the formula columns. GetDrillDownTable copies its schema
    ''' for drill-down output.
    ''' </summary>
    Private _DataTablePresentation_ As DataTable

#End Region

#Region "Metodos"
    ''' <summary>
    ''' Copies record fields into the properties. A Nothing record leaves every property at its
    ''' current value.
    ''' </summary>
    Private Sub Load_(ByVal DashBoard As CLS_EFCONF20)
      Try
        If DashBoard IsNot Nothing Then
          _DashBoardObj_ = DashBoard
          With _DashBoardObj_
            Me.AllowZeros = .AllowZeros
            Me.ConfigurationTable = .NomRep20
            Me.DetailsBookId = .BloqDet20
            Me.DetailViewId = .VistaDet20
            Me.DocumentIdColumnName = .ColNumDoc20
            Me.ExcelPath = .RutaXls20
            Me.FormattedXlsFullPath = .XlsFormateado20
            Me.FormattedXlsIsPublished = .AttachFormateado20
            Me.Id = .Id
            ' Only "M" and "P" are mapped after trimming and upper-casing. Any other code leaves
            ' MenuType unchanged, which for a new instance is Menu, the enum's zero value.
            Select Case .ForRep20.Trim.ToUpper
              Case "M"
                Me.MenuType = eMenuType.Menu
              Case "P"
                Me.MenuType = eMenuType.DashBoard
            End Select
            Me.Name = .Nombre20
            Me.ParentId = .Menu20
            ' Likewise only "A" and "E" are mapped. Other codes leave Status at its current value,
            ' Active on a new instance.
            Select Case .Estatus.Trim.ToUpper
              Case "A"
                Me.Status = eStatus.Active
              Case "E"
                Me.Status = eStatus.Deleted
            End Select
            Me.StoredProcedureName = .Procedure20
            ' Assigned through the property, so the setter also writes Cvebloq20 back into the
            ' record. Since _DashBoardObj_ was set above, this writes back the value just read.
            Me.WorkSpaceId = .Cvebloq20
            Me.Prompt = .Prompt20
            Me.CrystalReport = .crystalReports
            Me.maximoDetalleCaroneERP = .maximoDetalleCaroneERP
            Me.idReportCaroneERP = .idReportCaroneERP
          End With
        End If
      Catch ex As Exception
        ' Most methods here share this pattern: they write a message prefixed with the method name
        ' to the console, then throw a new Exception that carries only that text. Callers
        ' therefore see where the failure happened, but not the original exception type.
        Dim ErrStr As String = "CLS_DashBoard.Load_(eBookApp.CLS_EFCONF20): " & ex.Message
        Console.WriteLine(ErrStr)
        Throw New Exception(ErrStr)
      End Try
    End Sub


    ''' <summary>
    ''' Returns the dashboard table. It fetches the instruction lines, builds empty schemas, runs
    ''' the stored procedure with the column configuration, and then interprets each instruction
    ''' line against the procedure's result. It returns Nothing when no record is attached.
    ''' </summary>
    Public Function GetInitialPresentation() As DataTable
      Dim _output_ As DataTable = Nothing
      Try
        If _DashBoardObj_ IsNot Nothing Then
          ' Must be read before Load_(dt) runs, because that method does nothing when this list is
          ' Nothing.
          _OperationConfig_Lst_ = _DashBoardObj_.GetOperationConfig

          ' Creates _DataTablePresentation_ and Acumulator. Load_(dt) below clears and fills them,
          ' so calling it first would fail on Nothing fields.
          Load_()
          '' Aqui doy formato a la tabla, agrego columnas u obtengo el Schema,
          '' Para bajar las columnas definidas en el paso 1 para agrupar y las columnas que obtendrán sumatoria o resta.
          Dim _Levels_ As List(Of LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_CONF_NIVEL) = Nothing
          If ColumnsConfiguration IsNot Nothing _
            AndAlso ColumnsConfiguration.Count > 0 Then
            ' Every non-Nothing column entry, whatever its type, is converted into a
            ' CLS_CONF_NIVEL for the procedure. With no configuration, Nothing is passed instead
            ' of an empty list.
            _Levels_ = New List(Of LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_CONF_NIVEL)
            For Each _ColumnConfigitem_ In ColumnsConfiguration
              If _ColumnConfigitem_ IsNot Nothing Then
                _Levels_.Add(_ColumnConfigitem_.Convert2DataObject)
              End If
            Next
          End If
          ' The procedure's table becomes the by-department source that LoadSaldoDesempeno
          ' searches by Encabezado and Depto whenever a line names no existing snapshot.
          Dim dt As DataTable = _DashBoardObj_.LoadSummatoriesFromStoredProcedure(_Levels_)
          '' Enmascaro los datos segun la configuracion realizada en el paso 1
          If dt.Columns.Contains("Nivel") Then
            ' The Contains check makes this safe when the procedure returns no Nivel column.
            ' Removing it takes no part in the later Encabezado and Depto filters.
            dt.Columns.Remove("Nivel")
          End If
          Load_(dt)

          ' Load_() creates a new table on every call, so a table returned by an earlier call is
          ' not cleared by a later one.
          _output_ = _DataTablePresentation_
        End If
      Catch ex As Exception
        Dim ErrStr As String = "CLS_DashBoard.GetInitialPresentation: " & ex.Message
        Console.WriteLine(ErrStr)
        Throw New Exception(ErrStr)
      End Try

      Return _output_
    End Function


    ''' <summary>
    ''' Defines the output schemas, which must exist before any row is interpreted. It also
    ''' recreates Acumulator, so running totals never carry over from a previous call.
    ''' </summary>
    Private Sub Load_()
      Try
        ' crear tabla dummy
        _DataTablePresentation_ = New DataTable("Operational_Presentation")
        With _DataTablePresentation_
          .Columns.Add("Encabezado", GetType(String))
          .Columns.Add("Nivel", GetType(String))
          .Columns.Add("Depto", GetType(String))
          .Columns.Add("Anexo", GetType(String))
          .Columns.Add("IsAnexo", GetType(String))
          .Columns.Add("camposcrystal1", GetType(String))
          .Columns.Add("camposcrystal2", GetType(String))
          .Columns.Add("camposcrystal3", GetType(String))
          .Columns.Add("CuentaContable", GetType(String))
        End With

        Acumulator = New DataTable("DataAccumulator")
        '' Crea las columnas dinamicas denpendiendo de las definidas para sumar o restar.
        If DataColumns IsNot Nothing AndAlso DataColumns.Count > 0 Then
          For Each item In DataColumns
            If item IsNot Nothing Then
              ' Each data column gets a value column plus a ratio column whose name is the same
              ' with "desempeño" appended. For example, "Importe" also produces
              ' "Importedesempeño". AddDataRow2DashBoard writes both by building that exact name.
              _DataTablePresentation_.Columns.Add(New DataColumn(item.ColumnName, GetType(Double)))
              _DataTablePresentation_.Columns.Add(New DataColumn(item.ColumnName & "desempeño", GetType(Double)))
              ' The accumulator receives only the value column. Every clone of it therefore lists
              ' exactly the columns that the arithmetic helpers and AddDataRow2DashBoard walk.
              Acumulator.Columns.Add(New DataColumn(item.ColumnName, GetType(Double)))
            End If
          Next
        End If
        '' Crea las columnas dinamicas por cada formula
        If FormulaColumns IsNot Nothing AndAlso FormulaColumns.Count > 0 Then
          ' Formula columns are added after the data columns so that their expressions can refer
          ' to those columns by name. Entries with a blank name or blank expression are skipped.
          For Each item In FormulaColumns
            If item IsNot Nothing AndAlso
              Not String.IsNullOrEmpty(item.ColumnName) AndAlso
              Not String.IsNullOrEmpty(item.DescriptionColumn) Then
              Dim _NewFormulaColumn_ As New DataColumn(item.ColumnName, GetType(Double), item.DescriptionColumn)
              _NewFormulaColumn_.DefaultValue = 0 '' inicializa el valor en cero (esto sirve para evaluar la formula)
              Try
                _DataTablePresentation_.Columns.Add(_NewFormulaColumn_)
              Catch ex As Exception
                ' An expression that the table rejects is reported with its text. The outer catch
                ' then wraps this message again with its own prefix.
                Throw New Exception("CLS_DashBoard.Load_: La formula: " & item.DescriptionColumn)
              End Try
            End If
          Next
        End If

      Catch ex As Exception
        Dim ErrStr As String = "CLS_DashBoard.Load_(): " & ex.Message
        Console.WriteLine(ErrStr)
        Throw New Exception(ErrStr)
      End Try
    End Sub

    ''' <summary>
    ''' Interprets the instruction lines in order against dt, the stored-procedure table, and
    ''' appends presentation rows. Each line may look up values by CNivelD/Departamento and a ratio
    ''' base by C100/D100. It may then change Acumulator, snapshot the accumulator under nVar, and
    ''' print.
    ''' </summary>
    Private Sub Load_(dt As DataTable)
      Dim ix As Integer
      Try
        ' Only the rows are removed. The columns built by Load_() stay, so Load_() must have run
        ' first.
        _DataTablePresentation_.Clear()
        If _OperationConfig_Lst_ IsNot Nothing Then
          Dim _newRow_ As DataRow
          '' Crea un data set para guardar los datatable que tendran un renglon de totales por cada nivel
          Dim _dsTotalizadores_ByLevel_ As DataSet = New DataSet("dataset_Totalizadores_ByLevel")
          '' Crea un data set para guardar los datatable que tendran un renglon de totales por departamento para los totales de nivel de la instruccion
          Dim _dsTotalizadores_ByDepartamento_ As DataSet = New DataSet("dataset_Totalizadores_ByDepartamento")
          For Each _OperationConfigItem_ As CLS_DashBoardOperationConfig In _OperationConfig_Lst_
            ix += 1
            Dim _By_Level_DtAcum_ As DataTable
            ''Evalúa en el programa la formula
            Select Case _OperationConfigItem_.Oper1.Trim.ToUpper
              ' Prints a label row with no values. Its Nivel and Depto are blank, and Encabezado
              ' falls back to CNivelD when the line has no heading.
              Case "PR" ' Print line row
                If _OperationConfigItem_.Print_Row Then
                  _newRow_ = _DataTablePresentation_.NewRow
                  _newRow_("Encabezado") = IIf(_OperationConfigItem_.Encabezado.Trim <> String.Empty, _OperationConfigItem_.Encabezado.Trim, _OperationConfigItem_.CNivelD.Trim)
                  _newRow_("Nivel") = String.Empty
                  _newRow_("Depto") = String.Empty
                  _newRow_("Anexo") = _OperationConfigItem_.Anexo.Trim
                  If _newRow_("Anexo").ToString.Trim <> String.Empty Then
                    _newRow_("IsAnexo") = "S"
                  End If
                  ' Here the snapshot is taken only when the line prints. In the other codes it is
                  ' taken regardless of Print_Row.
                  If _OperationConfigItem_.nVar > 0 Then
                    LoadAcum(Acumulator, _OperationConfigItem_.nVar, _dsTotalizadores_ByLevel_)
                  End If
                  _newRow_("camposcrystal1") = _OperationConfigItem_.CampoCrystal1.ToString.Trim
                  _newRow_("camposcrystal2") = _OperationConfigItem_.CampoCrystal2.ToString.Trim
                  _newRow_("camposcrystal3") = _OperationConfigItem_.CampoCrystal3.ToString.Trim
                  _newRow_("CuentaContable") = _OperationConfigItem_.CuentaContable.ToString.Trim
                  _DataTablePresentation_.Rows.Add(_newRow_)
                End If
                Exit Select


              ' The first lookup fetches this line's values and the second fetches the ratio base.
              ' The line's values are then added to the running total. A printed row shows the
              ' line's own values, not the running total.
              Case "T"
                _By_Level_DtAcum_ = LoadSaldoDesempeno(_OperationConfigItem_.CNivelD.Trim, _OperationConfigItem_.Departamento.Trim, _dsTotalizadores_ByLevel_, _dsTotalizadores_ByDepartamento_, dt)
                Dim _By_Level_DtAcum_Desempeño_T_ As DataTable = LoadSaldoDesempeno(_OperationConfigItem_.C100.Trim, _OperationConfigItem_.D100.Trim, _dsTotalizadores_ByLevel_, _dsTotalizadores_ByDepartamento_, dt)
                ' For example, an accumulator holding 100 plus a line value of 40 leaves 140 in
                ' row 0.
                SumDtAcum2ValAcum(_By_Level_DtAcum_)
                '' Suma los saldos al acumulado de nivel
                If _OperationConfigItem_.nVar > 0 Then
                  LoadAcum(Acumulator, _OperationConfigItem_.nVar, _dsTotalizadores_ByLevel_)
                End If
                If _OperationConfigItem_.Print_Row Then
                  _newRow_ = _DataTablePresentation_.NewRow
                  _newRow_("Encabezado") = IIf(_OperationConfigItem_.Encabezado.Trim <> String.Empty, _OperationConfigItem_.Encabezado.Trim, _OperationConfigItem_.CNivelD.Trim)
                  _newRow_("Nivel") = _OperationConfigItem_.CNivelD.Trim
                  _newRow_("Depto") = _OperationConfigItem_.Departamento.Trim
                  _newRow_("Anexo") = _OperationConfigItem_.Anexo.Trim
                  If _newRow_("Anexo").ToString.Trim <> String.Empty Then
                    _newRow_("IsAnexo") = "S"
                  End If
                  '' Convierte todos los datos del renglon
                  AddDataRow2DashBoard(_newRow_, _By_Level_DtAcum_, _By_Level_DtAcum_Desempeño_T_)
                  _newRow_("camposcrystal1") = _OperationConfigItem_.CampoCrystal1.ToString.Trim
                  _newRow_("camposcrystal2") = _OperationConfigItem_.CampoCrystal2.ToString.Trim
                  _newRow_("camposcrystal3") = _OperationConfigItem_.CampoCrystal3.ToString.Trim
                  _newRow_("CuentaContable") = _OperationConfigItem_.CuentaContable.ToString.Trim
                  _DataTablePresentation_.Rows.Add(_newRow_)
                End If
                Exit Select


              ' Same flow as "T", but the line's values are subtracted. For example, 140 minus 40
              ' leaves 100.
              Case "TG"
                _By_Level_DtAcum_ = LoadSaldoDesempeno(_OperationConfigItem_.CNivelD.Trim, _OperationConfigItem_.Departamento.Trim, _dsTotalizadores_ByLevel_, _dsTotalizadores_ByDepartamento_, dt)
                Dim _By_Level_DtAcum_Desempeño_TG_ As DataTable = LoadSaldoDesempeno(_OperationConfigItem_.C100.Trim, _OperationConfigItem_.D100.Trim, _dsTotalizadores_ByLevel_, _dsTotalizadores_ByDepartamento_, dt)
                SubTracDsAcum2DsVal(_By_Level_DtAcum_)
                '' Suma los saldos al acumulado de nivel
                If _OperationConfigItem_.nVar > 0 Then
                  LoadAcum(Acumulator, _OperationConfigItem_.nVar, _dsTotalizadores_ByLevel_)
                End If
                If _OperationConfigItem_.Print_Row Then
                  _newRow_ = _DataTablePresentation_.NewRow
                  _newRow_("Encabezado") = IIf(_OperationConfigItem_.Encabezado.Trim <> String.Empty, _OperationConfigItem_.Encabezado.Trim, _OperationConfigItem_.CNivelD.Trim)
                  _newRow_("Nivel") = _OperationConfigItem_.CNivelD.Trim
                  _newRow_("Depto") = _OperationConfigItem_.Departamento.Trim
                  _newRow_("Anexo") = _OperationConfigItem_.Anexo.Trim
                  If _newRow_("Anexo").ToString.Trim <> String.Empty Then
                    _newRow_("IsAnexo") = "S"
                  End If
                  '' Convierte todos los datos del renglon
                  AddDataRow2DashBoard(_newRow_, _By_Level_DtAcum_, _By_Level_DtAcum_Desempeño_TG_)
                  _newRow_("camposcrystal1") = _OperationConfigItem_.CampoCrystal1.ToString.Trim
                  _newRow_("camposcrystal2") = _OperationConfigItem_.CampoCrystal2.ToString.Trim
                  _newRow_("camposcrystal3") = _OperationConfigItem_.CampoCrystal3.ToString.Trim
                  _newRow_("CuentaContable") = _OperationConfigItem_.CuentaContable.ToString.Trim
                  _DataTablePresentation_.Rows.Add(_newRow_)
                End If
                Exit Select


              ' Same flow, but the running total is multiplied by the line's values. When the
              ' accumulator is still empty, it is seeded with zeros rather than the line's values.
              Case "TA"
                _By_Level_DtAcum_ = LoadSaldoDesempeno(_OperationConfigItem_.CNivelD.Trim, _OperationConfigItem_.Departamento.Trim, _dsTotalizadores_ByLevel_, _dsTotalizadores_ByDepartamento_, dt)
                Dim _By_Level_DtAcum_Desempeño_TA_ As DataTable = LoadSaldoDesempeno(_OperationConfigItem_.C100.Trim, _OperationConfigItem_.D100.Trim, _dsTotalizadores_ByLevel_, _dsTotalizadores_ByDepartamento_, dt)
                MultiplyDtAcum2ValAcum(_By_Level_DtAcum_)
                '' Suma los saldos al acumulado de nivel
                If _OperationConfigItem_.nVar > 0 Then
                  LoadAcum(Acumulator, _OperationConfigItem_.nVar, _dsTotalizadores_ByLevel_)
                End If
                If _OperationConfigItem_.Print_Row Then
                  _newRow_ = _DataTablePresentation_.NewRow
                  _newRow_("Encabezado") = IIf(_OperationConfigItem_.Encabezado.Trim <> String.Empty, _OperationConfigItem_.Encabezado.Trim, _OperationConfigItem_.CNivelD.Trim)
                  _newRow_("Nivel") = _OperationConfigItem_.CNivelD.Trim
                  _newRow_("Depto") = _OperationConfigItem_.Departamento.Trim
                  _newRow_("Anexo") = _OperationConfigItem_.Anexo.Trim
                  If _newRow_("Anexo").ToString.Trim <> String.Empty Then
                    _newRow_("IsAnexo") = "S"
                  End If
                  '' Convierte todos los datos del renglon
                  AddDataRow2DashBoard(_newRow_, _By_Level_DtAcum_, _By_Level_DtAcum_Desempeño_TA_)
                  _newRow_("camposcrystal1") = _OperationConfigItem_.CampoCrystal1.ToString.Trim
                  _newRow_("camposcrystal2") = _OperationConfigItem_.CampoCrystal2.ToString.Trim
                  _newRow_("camposcrystal3") = _OperationConfigItem_.CampoCrystal3.ToString.Trim
                  _newRow_("CuentaContable") = _OperationConfigItem_.CuentaContable.ToString.Trim
                  _DataTablePresentation_.Rows.Add(_newRow_)
                End If
                Exit Select


              ' Same flow, but the running total is divided by the line's values. A zero divisor
              ' sets that cell to 0, and an accumulator of 50 divided by 200 becomes 0.25.
              Case "T%"
                _By_Level_DtAcum_ = LoadSaldoDesempeno(_OperationConfigItem_.CNivelD.Trim, _OperationConfigItem_.Departamento.Trim, _dsTotalizadores_ByLevel_, _dsTotalizadores_ByDepartamento_, dt)
                Dim _By_Level_DtAcum_Desempeño_TP_ As DataTable = LoadSaldoDesempeno(_OperationConfigItem_.C100.Trim, _OperationConfigItem_.D100.Trim, _dsTotalizadores_ByLevel_, _dsTotalizadores_ByDepartamento_, dt)
                CalculateDesempeno(_By_Level_DtAcum_)
                '' Suma los saldos al acumulado de nivel
                If _OperationConfigItem_.nVar > 0 Then
                  LoadAcum(Acumulator, _OperationConfigItem_.nVar, _dsTotalizadores_ByLevel_)
                End If
                If _OperationConfigItem_.Print_Row Then
                  _newRow_ = _DataTablePresentation_.NewRow
                  _newRow_("Encabezado") = IIf(_OperationConfigItem_.Encabezado.Trim <> String.Empty, _OperationConfigItem_.Encabezado.Trim, _OperationConfigItem_.CNivelD.Trim)
                  _newRow_("Nivel") = _OperationConfigItem_.CNivelD.Trim
                  _newRow_("Depto") = _OperationConfigItem_.Departamento.Trim
                  _newRow_("Anexo") = _OperationConfigItem_.Anexo.Trim
                  If _newRow_("Anexo").ToString.Trim <> String.Empty Then
                    _newRow_("IsAnexo") = "S"
                  End If
                  '' Convierte todos los datos del renglon
                  AddDataRow2DashBoard(_newRow_, _By_Level_DtAcum_, _By_Level_DtAcum_Desempeño_TP_)
                  _newRow_("camposcrystal1") = _OperationConfigItem_.CampoCrystal1.ToString.Trim
                  _newRow_("camposcrystal2") = _OperationConfigItem_.CampoCrystal2.ToString.Trim
                  _newRow_("camposcrystal3") = _OperationConfigItem_.CampoCrystal3.ToString.Trim
                  _newRow_("CuentaContable") = _OperationConfigItem_.CuentaContable.ToString.Trim
                  _DataTablePresentation_.Rows.Add(_newRow_)
                End If
                Exit Select


              ' Expands CNivelD into rows. The expansion uses either one matching snapshot or a
              ' query on the workspace table, and every row is measured against the C100/D100
              ' base. The expanded values are added to Acumulator inside that helper.
              Case "E"
                Dim _By_Level_DtAcum_Desempeño_E_ As DataTable = LoadSaldoDesempeno(_OperationConfigItem_.C100.Trim, _OperationConfigItem_.D100.Trim, _dsTotalizadores_ByLevel_, _dsTotalizadores_ByDepartamento_, dt)
                Dim _Encabezado_ As String = IIf(_OperationConfigItem_.Encabezado.Trim <> String.Empty, _OperationConfigItem_.Encabezado.Trim, _OperationConfigItem_.CNivelD.Trim)
                LoadAcumulatorTotalized(_OperationConfigItem_.CNivelD.Trim, _Encabezado_, _OperationConfigItem_.Departamento.Trim, _By_Level_DtAcum_Desempeño_E_, _dsTotalizadores_ByLevel_, _dsTotalizadores_ByDepartamento_)
                Exit Select


              ' Always prints, whatever Print_Row says. The row is filled from the line's values
              ' before they are added to the total. It is appended only after the snapshot.
              Case "M"
                _newRow_ = _DataTablePresentation_.NewRow
                _newRow_("Encabezado") = IIf(_OperationConfigItem_.Encabezado.Trim <> String.Empty, _OperationConfigItem_.Encabezado.Trim, _OperationConfigItem_.CNivelD.Trim)
                _newRow_("Nivel") = _OperationConfigItem_.CNivelD.Trim
                _newRow_("Depto") = _OperationConfigItem_.Departamento.Trim
                _newRow_("Anexo") = _OperationConfigItem_.Anexo.Trim
                If _newRow_("Anexo").ToString.Trim <> String.Empty Then
                  _newRow_("IsAnexo") = "S"
                End If
                _By_Level_DtAcum_ = LoadSaldoDesempeno(_OperationConfigItem_.CNivelD.Trim, _OperationConfigItem_.Departamento.Trim, _dsTotalizadores_ByLevel_, _dsTotalizadores_ByDepartamento_, dt)
                Dim _By_Level_DtAcum_Desempeño_M_ As DataTable = LoadSaldoDesempeno(_OperationConfigItem_.C100.Trim, _OperationConfigItem_.D100.Trim, _dsTotalizadores_ByLevel_, _dsTotalizadores_ByDepartamento_, dt)
                AddDataRow2DashBoard(_newRow_, _By_Level_DtAcum_, _By_Level_DtAcum_Desempeño_M_)
                SumDtAcum2ValAcum(_By_Level_DtAcum_)
                '' Suma los saldos al acumulado de nivel
                If _OperationConfigItem_.nVar > 0 Then
                  LoadAcum(Acumulator, _OperationConfigItem_.nVar, _dsTotalizadores_ByLevel_)
                End If
                _DataTablePresentation_.Rows.Add(_newRow_)
                Exit Select


              ' Always prints like "M", but subtracts the line's values from the running total.
              Case "P"
                _newRow_ = _DataTablePresentation_.NewRow
                _newRow_("Encabezado") = IIf(_OperationConfigItem_.Encabezado.Trim <> String.Empty, _OperationConfigItem_.Encabezado.Trim, _OperationConfigItem_.CNivelD.Trim)
                _newRow_("Nivel") = _OperationConfigItem_.CNivelD.Trim
                _newRow_("Depto") = _OperationConfigItem_.Departamento.Trim
                _newRow_("Anexo") = _OperationConfigItem_.Anexo.Trim
                If _newRow_("Anexo").ToString.Trim <> String.Empty Then
                  _newRow_("IsAnexo") = "S"
                End If
                _By_Level_DtAcum_ = LoadSaldoDesempeno(_OperationConfigItem_.CNivelD.Trim, _OperationConfigItem_.Departamento.Trim, _dsTotalizadores_ByLevel_, _dsTotalizadores_ByDepartamento_, dt)
                Dim _By_Level_DtAcum_Desempeño_P_ As DataTable = LoadSaldoDesempeno(_OperationConfigItem_.C100.Trim, _OperationConfigItem_.D100.Trim, _dsTotalizadores_ByLevel_, _dsTotalizadores_ByDepartamento_, dt)
                AddDataRow2DashBoard(_newRow_, _By_Level_DtAcum_, _By_Level_DtAcum_Desempeño_P_)
                SubTracDsAcum2DsVal(_By_Level_DtAcum_)
                '' Suma los saldos al acumulado de nivel
                If _OperationConfigItem_.nVar > 0 Then
                  LoadAcum(Acumulator, _OperationConfigItem_.nVar, _dsTotalizadores_ByLevel_)
                End If
                _DataTablePresentation_.Rows.Add(_newRow_)
                Exit Select


              ' Subtotal line. It adds the line's values, snapshots the total under nVar and
              ' prints the running total itself when Print_Row is set. It then empties the
              ' accumulator so the next group starts from nothing.
              Case "SD"
                SumDtAcum2ValAcum(LoadSaldoDesempeno(_OperationConfigItem_.CNivelD.Trim, _OperationConfigItem_.Departamento.Trim, _dsTotalizadores_ByLevel_, _dsTotalizadores_ByDepartamento_, dt))
                Dim _By_Level_DtAcum_Desempeño_SD_ As DataTable = LoadSaldoDesempeno(_OperationConfigItem_.C100.Trim, _OperationConfigItem_.D100.Trim, _dsTotalizadores_ByLevel_, _dsTotalizadores_ByDepartamento_, dt)
                '' Suma los saldos al acumulado de nivel
                If _OperationConfigItem_.nVar > 0 Then
                  LoadAcum(Acumulator, _OperationConfigItem_.nVar, _dsTotalizadores_ByLevel_)
                End If
                If _OperationConfigItem_.Print_Row Then
                  _newRow_ = _DataTablePresentation_.NewRow
                  _newRow_("Encabezado") = IIf(_OperationConfigItem_.Encabezado.Trim <> String.Empty, _OperationConfigItem_.Encabezado.Trim, _OperationConfigItem_.CNivelD.Trim)
                  _newRow_("Nivel") = _OperationConfigItem_.CNivelD.Trim
                  _newRow_("Depto") = _OperationConfigItem_.Departamento.Trim
                  _newRow_("Anexo") = _OperationConfigItem_.Anexo.Trim
                  If _newRow_("Anexo").ToString.Trim <> String.Empty Then
                    _newRow_("IsAnexo") = "S"
                  End If
                  ' Passes Acumulator instead of the looked-up values, so the printed figures are
                  ' the running total divided by the C100/D100 base.
                  AddDataRow2DashBoard(_newRow_, Acumulator, _By_Level_DtAcum_Desempeño_SD_)
                  _newRow_("camposcrystal1") = _OperationConfigItem_.CampoCrystal1.ToString.Trim
                  _newRow_("camposcrystal2") = _OperationConfigItem_.CampoCrystal2.ToString.Trim
                  _newRow_("camposcrystal3") = _OperationConfigItem_.CampoCrystal3.ToString.Trim
                  _newRow_("CuentaContable") = _OperationConfigItem_.CuentaContable.ToString.Trim
                  _DataTablePresentation_.Rows.Add(_newRow_)
                End If
                '' Limpia los datos del acumulado de Desempeño para que inicie nuevamente calculo
                Call LimpiarDatosDesemp()
                Exit Select


              ' Like "SD" but always prints, and adds a blank spacer row after the subtotal row.
              Case "ND"
                _newRow_ = _DataTablePresentation_.NewRow
                _newRow_("Encabezado") = IIf(_OperationConfigItem_.Encabezado.Trim <> String.Empty, _OperationConfigItem_.Encabezado.Trim, _OperationConfigItem_.CNivelD.Trim)
                _newRow_("Nivel") = _OperationConfigItem_.CNivelD.Trim
                _newRow_("Depto") = _OperationConfigItem_.Departamento.Trim
                _newRow_("Anexo") = _OperationConfigItem_.Anexo.Trim
                If _newRow_("Anexo").ToString.Trim <> String.Empty Then
                  _newRow_("IsAnexo") = "S"
                End If
                SumDtAcum2ValAcum(LoadSaldoDesempeno(_OperationConfigItem_.CNivelD.Trim, _OperationConfigItem_.Departamento.Trim, _dsTotalizadores_ByLevel_, _dsTotalizadores_ByDepartamento_, dt))
                Dim _By_Level_DtAcum_Desempeño_ND_ As DataTable = LoadSaldoDesempeno(_OperationConfigItem_.C100.Trim, _OperationConfigItem_.D100.Trim, _dsTotalizadores_ByLevel_, _dsTotalizadores_ByDepartamento_, dt)
                AddDataRow2DashBoard(_newRow_, Acumulator, _By_Level_DtAcum_Desempeño_ND_)
                '' Suma los saldos al acumulado de nivel
                If _OperationConfigItem_.nVar > 0 Then
                  LoadAcum(Acumulator, _OperationConfigItem_.nVar, _dsTotalizadores_ByLevel_)
                End If
                '' Limpia los datos del acumulado de Desempeño para que inicie nuevamente calculo
                Call LimpiarDatosDesemp()
                ' The row already holds copies of the totals taken before the accumulator was
                ' emptied, so adding it now keeps those values.
                _DataTablePresentation_.Rows.Add(_newRow_)
                _newRow_ = _DataTablePresentation_.NewRow
                _newRow_("Encabezado") = String.Empty
                _newRow_("Nivel") = String.Empty
                _DataTablePresentation_.Rows.Add(_newRow_)
                Exit Select


              ' Silent subtotal: it adds, snapshots and empties the accumulator without printing
              ' anything.
              Case "SG"
                SumDtAcum2ValAcum(LoadSaldoDesempeno(_OperationConfigItem_.CNivelD.Trim, _OperationConfigItem_.Departamento.Trim, _dsTotalizadores_ByLevel_, _dsTotalizadores_ByDepartamento_, dt))
                ' Only the lookup is performed; its result is not used.
                LoadSaldoDesempeno(_OperationConfigItem_.C100.Trim, _OperationConfigItem_.D100.Trim, _dsTotalizadores_ByLevel_, _dsTotalizadores_ByDepartamento_, dt)
                '' Suma los saldos al acumulado de nivel
                If _OperationConfigItem_.nVar > 0 Then
                  LoadAcum(Acumulator, _OperationConfigItem_.nVar, _dsTotalizadores_ByLevel_)
                End If
                '' Limpia los datos del acumulado de Desempeño para que inicie nuevamente calculo
                Call LimpiarDatosDesemp()

            End Select

          Next
        End If
      Catch ex As Exception
        Dim ErrStr As String = "CLS_DashBoard::Load_: " & ex.Message
        Console.WriteLine(ErrStr)
        Throw New Exception(ErrStr)
      End Try
    End Sub

    ''' <summary>
    ''' Stores a copy of the accumulator in ds under the name str, so later lookups by that name
    ''' return this state. A blank name, a Nothing table or a table without rows leaves any earlier
    ''' snapshot of that name unchanged.
    ''' </summary>
    Private Sub LoadAcum(ByVal dt As DataTable, ByVal str As String, ByVal ds As DataSet)
      Dim _tmp_ As DataTable

      Try
        If str.Trim <> String.Empty AndAlso dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
          ' The first time a name is used, the schema and rows are copied into a new named table.
          ' Later calls keep that table and replace its rows, so each name always holds only the
          ' latest snapshot.
          If Not ds.Tables.Contains(str) Then
            _tmp_ = dt.Copy
            _tmp_.TableName = str
            ds.Tables.Add(_tmp_)
          Else
            ds.Tables(str).Rows.Clear()
            For Each _accumulatorRow_ As DataRow In dt.Rows
              ds.Tables(str).ImportRow(_accumulatorRow_)
            Next
          End If
        End If
      Catch ex As Exception
        Dim ErrStr As String = "CLS_DashBoard::LoadAcum: " & ex.Message
        Console.WriteLine(ErrStr)
        Throw New Exception(ErrStr)
      End Try
    End Sub

    ''' <summary>
    ''' Returns an accumulator-shaped table for a line. The name is first looked up as a snapshot in
    ''' ds, then as a heading in the stored-procedure table TByDepto. A blank name gives a table
    ''' with no rows, which the arithmetic helpers and AddDataRow2DashBoard treat as nothing to
    ''' apply.
    ''' </summary>
    Private Function LoadSaldoDesempeno(ByVal nivel As String, ByVal Deptoamento As String, ByVal ds As DataSet, ByVal dsT As DataSet, ByVal TByDepto As DataTable) As DataTable
      Dim _saldos_ As DataTable = Nothing
      Dim _clone_ As DataTable '' Solo lleva los campos que son evaluables en linea
      Dim _newRow_ As DataRow
      Dim _DataColumns_ As DataColumn
      Try
        ' The escaped text is what gets matched, both as a dataset table name and inside the
        ' Select filter below.
        nivel = LORVAVEX.PROCNASA.Funciones.sqlEscape(nivel)
        Deptoamento = LORVAVEX.PROCNASA.Funciones.sqlEscape(Deptoamento)
        Dim _LevelsInData_ As String() = Split(nivel, "|")

        ' Clone copies only the schema. The result therefore has exactly the accumulator's value
        ' columns, whatever columns the source has.
        _clone_ = Acumulator.Clone

        '' Solo obtine datos si el nivel existe en el datatable de saldos
        If nivel <> String.Empty Then
          ' A snapshot name takes priority: when an earlier line stored nVar under this name, the
          ' source table is not consulted at all.
          If ds.Tables(nivel) IsNot Nothing AndAlso ds.Tables(nivel).Rows.Count > 0 Then
            '' Obtiene los datos del datatable de saldos x Nivel
            _clone_.ImportRow(ds.Tables(nivel).Rows(0))
            _saldos_ = _clone_
          Else
            Dim _rows_ As DataRow()
            _newRow_ = _clone_.NewRow
            If TByDepto IsNot Nothing Then
              ' LIKE '%name' matches headings that end with the name. For example, "VENTAS"
              ' matches both "VENTAS" and "10 VENTAS". The department condition is added only when
              ' a department is given, and only the first matching row is used.
              _rows_ = TByDepto.Select("Encabezado like '%" & nivel & "'" & IIf(Deptoamento.Trim <> String.Empty, "AND Depto like '%" & Deptoamento & "'", String.Empty))
              If _rows_.Length > 0 Then
                For Each _DataColumns_ In TByDepto.Columns
                  If _DataColumns_.ColumnName.ToUpper.Trim <> "ENCABEZADO" AndAlso _DataColumns_.ColumnName.ToUpper.Trim <> "DEPTO" Then
                    Try
                      ' DBNull becomes 0. Source columns that the clone lacks throw on assignment
                      ' and are skipped by the empty catch.
                      _newRow_(_DataColumns_.ColumnName.Trim) = IIf(Not IsDBNull(_rows_(0)(_DataColumns_.ColumnName.Trim)), _rows_(0)(_DataColumns_.ColumnName.Trim), 0)
                    Catch ex As Exception
                    End Try
                  End If
                Next
              End If
            End If
            ' The row is added even when nothing matched. An unknown name therefore yields one row
            ' whose cells are all DBNull.
            _clone_.Rows.Add(_newRow_)
          End If
        End If

        _saldos_ = _clone_

      Catch ex As Exception
        Dim ErrStr As String = "CLS_DashBoard::LoadSaldoDesempeno: " & ex.Message
        Console.WriteLine(ErrStr)
        Throw New Exception(ErrStr)
      End Try
      Return _saldos_
    End Function

    ''' <summary>
    ''' Adds row 0 of dt to row 0 of the accumulator, column by column. When the accumulator is
    ''' empty, it is seeded with dt's values. A dt that is Nothing or has no rows changes nothing.
    ''' </summary>
    Private Sub SumDtAcum2ValAcum(ByVal dt As DataTable)
      Dim _Row_ As DataRow
      Dim Column As DataColumn
      Try
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso Acumulator IsNot Nothing Then
          If Acumulator.Rows.Count > 0 Then
            For Each Column In Acumulator.Columns
              Try
                ' A column that cannot be added, such as one whose value is DBNull, is skipped by
                ' the empty catch and keeps its previous value.
                Acumulator.Rows(0)(Column.ColumnName.Trim) += dt.Rows(0)(Column.ColumnName.Trim)
              Catch ex As Exception
              End Try
            Next
          Else
            ' The first contribution becomes the whole total, with DBNull turned into 0.
            _Row_ = Acumulator.NewRow
            For Each Column In Acumulator.Columns
              Try
                _Row_(Column.ColumnName.Trim) = IIf(Not IsDBNull(dt.Rows(0)(Column.ColumnName.Trim)), dt.Rows(0)(Column.ColumnName.Trim), 0)
              Catch ex As Exception
              End Try
            Next
            Acumulator.Rows.Add(_Row_)
          End If
        End If
      Catch ex As Exception
        Dim ErrStr As String = "CLS_DashBoard::SumDtAcum2ValAcum: " & ex.Message
        Console.WriteLine(ErrStr)
        Throw New Exception(ErrStr)
      End Try
    End Sub

    ''' <summary>
    ''' Subtracts row 0 of dt from the running total. An empty accumulator is seeded with the
    ''' negated values, so a first line of 40 gives -40.
    ''' </summary>
    Private Sub SubTracDsAcum2DsVal(ByVal dt As DataTable)
      Dim _Row_ As DataRow
      Dim Column As DataColumn
      Try
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso Acumulator IsNot Nothing Then
          If Acumulator.Rows.Count > 0 Then
            For Each Column In Acumulator.Columns
              Try
                Acumulator.Rows(0)(Column.ColumnName.Trim) -= dt.Rows(0)(Column.ColumnName.Trim)
              Catch ex As Exception
              End Try
            Next
          Else
            _Row_ = Acumulator.NewRow
            For Each Column In Acumulator.Columns
              Try
                _Row_(Column.ColumnName.Trim) = dt.Rows(0)(Column.ColumnName.Trim) * -1
              Catch ex As Exception
              End Try
            Next
            Acumulator.Rows.Add(_Row_)
          End If
        End If
      Catch ex As Exception
        Dim ErrStr As String = "CLS_DashBoard::SubTracAcum2Acum: " & ex.Message
        Console.WriteLine(ErrStr)
        Throw New Exception(ErrStr)
      End Try
    End Sub

    ''' <summary>
    ''' Multiplies the running total by row 0 of dt. An empty accumulator is seeded with zeros
    ''' rather than with dt's values, so a multiply line that starts a group yields 0.
    ''' </summary>
    Private Sub MultiplyDtAcum2ValAcum(ByVal dt As DataTable)
      Dim _Row_ As DataRow
      Dim Column As DataColumn
      Try
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso Acumulator IsNot Nothing Then
          If Acumulator.Rows.Count > 0 Then
            For Each Column In Acumulator.Columns
              Try
                Acumulator.Rows(0)(Column.ColumnName.Trim) *= dt.Rows(0)(Column.ColumnName.Trim)
              Catch ex As Exception
              End Try
            Next
          Else
            _Row_ = Acumulator.NewRow
            For Each Column In Acumulator.Columns
              Try
                _Row_(Column.ColumnName.Trim) = 0
              Catch ex As Exception
              End Try
            Next
            Acumulator.Rows.Add(_Row_)
          End If
        End If
      Catch ex As Exception
        Dim ErrStr As String = "CLS_DashBoard::MultiplyDtAcum2ValAcum: " & ex.Message
        Console.WriteLine(ErrStr)
        Throw New Exception(ErrStr)
      End Try
    End Sub

    ''' <summary>
    ''' Divides the running total by row 0 of dt, cell by cell. A zero divisor sets the cell to 0
    ''' instead of dividing. An empty accumulator is seeded with zeros.
    ''' </summary>
    Private Sub CalculateDesempeno(ByVal dt As DataTable)
      Dim _Row_ As DataRow
      Dim Column As DataColumn
      Try
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso Acumulator IsNot Nothing Then
          If Acumulator.Rows.Count > 0 Then
            For Each Column In Acumulator.Columns
              Try
                If dt.Rows(0)(Column.ColumnName.Trim) = 0 Then
                  Acumulator.Rows(0)(Column.ColumnName.Trim) = 0
                Else
                  Acumulator.Rows(0)(Column.ColumnName.Trim) /= dt.Rows(0)(Column.ColumnName.Trim)
                End If
              Catch ex As Exception
              End Try
            Next
          Else
            _Row_ = Acumulator.NewRow
            For Each Column In Acumulator.Columns
              Try
                _Row_(Column.ColumnName.Trim) = 0
              Catch ex As Exception
              End Try
            Next
            Acumulator.Rows.Add(_Row_)
          End If
        End If
      Catch ex As Exception
        Dim ErrStr As String = "CLS_DashBoard::CalculateDesempeno: " & ex.Message
        Console.WriteLine(ErrStr)
        Throw New Exception(ErrStr)
      End Try
    End Sub

    ''' <summary>
    ''' Prints totalizer rows for a pipe-separated level path. When the path has one segment per
    ''' level column and a snapshot of that name exists, a single row is printed from the snapshot.
    ''' Otherwise rows are read from the workspace table, printed and added to Acumulator.
    ''' SaldoTotal is the base for every ratio column.
    ''' </summary>
    Private Sub LoadAcumulatorTotalized(ByVal nivel As String, ByVal Encabezado As String, ByVal Depto As String, ByVal SaldoTotal As DataTable, ByVal SaldoByLevelAcumulado As DataSet, ByVal SaldoTotalDepartamento As DataSet)
      Dim _buscar_ As String = String.Empty
      Dim i As Integer
      Dim _totalizerRow_ As DataRow
      Dim strNivel_ As String = String.Empty
      Dim _dtSaldoByLevelAcumulado_ As DataTable
      Dim _levels_ As String()
      Dim _column_ As DataColumn
      Dim strColumnDataType_ As String = String.Empty
      Dim _StrEncabezado_ As String
      Dim j As Integer
      Try
        If nivel.Trim <> String.Empty Then
          ' Segment i is paired with LevelColumns(i). For example, "4|01" sets the first two level
          ' columns.
          _levels_ = Split(nivel, "|")
          '' Clona la tabla dummy
          _dtSaldoByLevelAcumulado_ = Acumulator.Clone
          Dim _StructureTable_ As DataTable = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.getTableSchema(WorkSpace.TableName) 'Guarda el esquema de la tabla
          ' When there are more segments than level columns, or there are no level columns at all,
          ' nothing is printed.
          If LevelColumns IsNot Nothing AndAlso LevelColumns.Count > 0 AndAlso LevelColumns.Count >= _levels_.Length Then
            ''Si el num de niveles debuscar en config. es = num de niveles buscar en acumulador de niveles
            '' y SI existe en los saldos acumulados entonces exporta  los saldos acumulados y envia una tabla con ellos. 
            ''Esto es util para mostrar los subtotales que se han realizdo antes de la definicion
            ''en el DataSet ya contiene los importes que se restaron, no repite consulta.
            If LevelColumns.Count = _levels_.Length Then 'y son iguales
              ' Snapshot reuse avoids a query and shows totals that earlier lines have already
              ' adjusted. The method returns right after this single row.
              If SaldoByLevelAcumulado.Tables(nivel) IsNot Nothing AndAlso SaldoByLevelAcumulado.Tables(nivel).Rows.Count > 0 Then 'y existen saldos
                _dtSaldoByLevelAcumulado_.ImportRow(SaldoByLevelAcumulado.Tables(nivel).Rows(0))
                _totalizerRow_ = _DataTablePresentation_.NewRow
                _totalizerRow_("Encabezado") = Encabezado
                _totalizerRow_("Nivel") = nivel
                _totalizerRow_("Depto") = Depto
                AddDataRow2DashBoard(_totalizerRow_, _dtSaldoByLevelAcumulado_, SaldoTotal)
                _DataTablePresentation_.Rows.Add(_totalizerRow_)
                Exit Sub
              End If
            End If

            '' Obtiene los niveles de la instruccion CommandSQL
            For i = 0 To _levels_.Length - 1
              ' Each level column must exist in the workspace table's schema. A missing column
              ' gives Nothing here, and the DataType access then throws.
              _column_ = _StructureTable_.Columns(LevelColumns(i).ColumnName.Trim)
              strColumnDataType_ = _column_.DataType.ToString.Trim
              Select Case strColumnDataType_
                Case "System.String", "System.Char"
                  ' String and Char columns get a quoted literal with single quotes doubled. Other
                  ' types go through SqlValueLiteral.
                  _buscar_ &= IIf(_buscar_.Trim <> String.Empty, " And " & LevelColumns(i).ColumnName.Trim & " = '" & _levels_(i).Trim.Replace("'", "''") & "'", LevelColumns(i).ColumnName.Trim & " = '" & _levels_(i).Trim.Replace("'", "''") & "'")
                Case Else
                  _buscar_ &= IIf(_buscar_.Trim <> String.Empty, " And " & LevelColumns(i).ColumnName.Trim & " = " & SqlValueLiteral(_levels_(i)), LevelColumns(i).ColumnName.Trim & " = " & SqlValueLiteral(_levels_(i)))
              End Select
            Next

            '' Agrega la condicion de busqueda del departamento
            If Depto.Trim <> String.Empty AndAlso DepartmentColumns IsNot Nothing AndAlso DepartmentColumns.Count > 0 Then
              _column_ = _StructureTable_.Columns(DepartmentColumns(0).ColumnName.Trim)
              strColumnDataType_ = _column_.DataType.ToString.Trim
              Select Case strColumnDataType_
                Case "System.String", "System.Char"
                  _buscar_ &= IIf(_buscar_.Trim <> String.Empty, " And " & DepartmentColumns(0).ColumnName.Trim & " = '" & Depto.Trim.Replace("'", "''") & "'", DepartmentColumns(0).ColumnName.Trim & " = '" & Depto.Trim.Replace("'", "''") & "'")
                Case Else
                  _buscar_ &= IIf(_buscar_.Trim <> String.Empty, " And " & DepartmentColumns(0).ColumnName.Trim & " = " & SqlValueLiteral(Depto), DepartmentColumns(0).ColumnName.Trim & " = " & SqlValueLiteral(Depto))
              End Select
            End If
            '' Convierte el numero de nivel en un campo
            If LevelColumns(LevelColumns.Count - 1).DescriptionColumn.Trim <> String.Empty Then
              '' Concatena el nombre de la columna que le corresponde al nivel
              strNivel_ &= LevelColumns(LevelColumns.Count - 1).ColumnName.Trim & " + '. ' + " & LevelColumns(LevelColumns.Count - 1).DescriptionColumn.Trim & "  AS Nivel"
            Else
              strNivel_ &= LevelColumns(LevelColumns.Count - 1).ColumnName.Trim & "  AS Nivel"
            End If
            '' Crea la instruccion del renglon Encabezado
            _StrEncabezado_ = String.Empty
            ' Encabezado joins every level column with spaces. Three level columns A, B and C give
            ' A + ' '+ B + ' '+ C.
            For j = 0 To LevelColumns.Count - 1
              _StrEncabezado_ &= IIf(_StrEncabezado_.Trim = String.Empty, LevelColumns(j).ColumnName.Trim, " + ' '+ " & LevelColumns(j).ColumnName.Trim)
            Next
            If _StrEncabezado_.Trim <> String.Empty Then
              strNivel_ &= ", " & _StrEncabezado_ & " AS Encabezado "
            End If

            '' Concatena las columnas que son sumables 
            For Each _column_ In _dtSaldoByLevelAcumulado_.Columns
              strNivel_ &= IIf(strNivel_.Trim <> String.Empty, ", " & _column_.ColumnName, _column_.ColumnName)
            Next
            '' Obtiene los datos
            _dtSaldoByLevelAcumulado_ = LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable("SELECT DISTINCT " & strNivel_ & " FROM " & WorkSpace.TableName & " WHERE " & _buscar_, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

            If _dtSaldoByLevelAcumulado_ IsNot Nothing AndAlso _dtSaldoByLevelAcumulado_.Rows.Count > 0 Then
              For Each _Row_ As DataRow In _dtSaldoByLevelAcumulado_.Rows
                ' A fresh one-row table per result, so AddDataRow2DashBoard and SumDtAcum2ValAcum
                ' both read this record as row 0.
                Dim _NewTable_ As DataTable = Acumulator.Clone
                _NewTable_.ImportRow(_Row_)
                '' Crea el renglon de totalizadores
                _totalizerRow_ = _DataTablePresentation_.NewRow
                _totalizerRow_("Encabezado") = _Row_("Encabezado").ToString.Trim
                _totalizerRow_("Nivel") = _Row_("Nivel").ToString.Trim
                _totalizerRow_("Depto") = Depto
                AddDataRow2DashBoard(_totalizerRow_, _NewTable_, SaldoTotal)
                _DataTablePresentation_.Rows.Add(_totalizerRow_)
                ''Agrega los totales al datatable acumulador
                SumDtAcum2ValAcum(_NewTable_)
              Next
            End If

          End If
        End If
      Catch ex As Exception
        Dim ErrStr As String = "CLS_DashBoard::LoadAcumulatorTotalized: " & ex.Message
        Console.WriteLine(ErrStr)
        Throw New Exception(ErrStr)
      End Try
    End Sub

    ''' <summary>
    ''' Removes the rows but keeps the columns, so the next SumDtAcum2ValAcum or SubTracDsAcum2DsVal
    ''' seeds a new total.
    ''' </summary>
    Private Sub LimpiarDatosDesemp()
      Try
        If Acumulator IsNot Nothing Then
          Acumulator.Clear()
        End If
      Catch ex As Exception
        Dim ErrStr As String = "CLS_DashBoard: LimpiarDatosDesemp. " & ex.Message
        Console.WriteLine(ErrStr)
        Throw New Exception(ErrStr)
      End Try
    End Sub


    ''' <summary>
    ''' Fills the value columns of Destino from row 0 of SaldoOriginal. It fills each matching
    ''' "desempeño" column with that value divided by row 0 of SaldoAcumulado. Destino must have
    ''' both columns for every column of SaldoOriginal, and a SaldoOriginal with no rows leaves
    ''' Destino untouched.
    ''' </summary>
    Private Sub AddDataRow2DashBoard(ByVal Destino As DataRow, ByVal SaldoOriginal As DataTable, ByVal SaldoAcumulado As DataTable)
      Try
        If Not SaldoOriginal Is Nothing AndAlso SaldoOriginal.Rows.Count > 0 AndAlso Destino IsNot Nothing Then
          Dim COLORI As DataColumn
          For Each COLORI In SaldoOriginal.Columns
            Try
              ' DBNull and NaN are written as 0, so the output never shows those values.
              Destino(COLORI.ColumnName.Trim) = IIf(Not IsDBNull(SaldoOriginal.Rows(0)(COLORI.ColumnName.Trim)) AndAlso Not Double.IsNaN(SaldoOriginal.Rows(0)(COLORI.ColumnName.Trim)), SaldoOriginal.Rows(0)(COLORI.ColumnName.Trim), 0)
              ' The base is tested after CLng, which rounds half to even. Any base from -0.5 to
              ' 0.5 therefore counts as zero and gives a ratio of 0, while a base of 0.6 is
              ' divided by as 0.6.
              If Not IsDBNull(SaldoOriginal.Rows(0)(COLORI.ColumnName.Trim)) AndAlso
                IsNumeric(SaldoOriginal.Rows(0)(COLORI.ColumnName.Trim)) AndAlso
                SaldoAcumulado IsNot Nothing AndAlso
                SaldoAcumulado.Rows.Count > 0 AndAlso
                Not IsDBNull(SaldoAcumulado.Rows(0)(COLORI.ColumnName.Trim)) AndAlso
                IsNumeric(SaldoAcumulado.Rows(0)(COLORI.ColumnName.Trim)) AndAlso
                CLng(SaldoAcumulado.Rows(0)(COLORI.ColumnName.Trim)) <> 0 Then
                ' For example, a value of 50 over a base of 200 stores 0.25.
                Destino(COLORI.ColumnName.Trim & "desempeño") = SaldoOriginal.Rows(0)(COLORI.ColumnName.Trim) / SaldoAcumulado.Rows(0)(COLORI.ColumnName.Trim)
              Else
                Destino(COLORI.ColumnName.Trim & "desempeño") = 0
              End If
            Catch ex As Exception
              ' Any failure on a column zeroes both its value and its ratio, and the loop moves on
              ' to the next column.
              Destino(COLORI.ColumnName.Trim) = 0
              Destino(COLORI.ColumnName.Trim & "desempeño") = 0
            End Try
          Next
        End If
      Catch ex As Exception
        Dim ErrStr As String = "CLS_DashBoard::AddDataRow2DashBoard: " & ex.Message
        Console.WriteLine(ErrStr)
        Throw New Exception(ErrStr)
      End Try
    End Sub

    ''' <summary>
    ''' Turns a value into a SQL literal. Text that parses as a Decimal under invariant culture is
    ''' written as that number, for example " 1e3 " becomes 1000. Other text is quoted with single
    ''' quotes doubled, for example O'Neil becomes 'O''Neil' and "1,000" stays quoted. Nothing is
    ''' treated as empty text.
    ''' </summary>
    Private Shared Function SqlValueLiteral(ByVal value As String) As String
      Dim number As Decimal
      If value Is Nothing Then
        value = String.Empty
      End If
      If Decimal.TryParse(value.Trim, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, number) Then
        Return number.ToString(Globalization.CultureInfo.InvariantCulture)
      End If
      Return "'" & value.Trim.Replace("'", "''") & "'"
    End Function

    'Function publica solo para mostrar datos, extrae la informacion del dataset
    Public Function GetDrillDownTable(ByVal valAcum As String, ByVal Depto As String, ByVal saldoTotal As DataTable, ByVal ColDesc As String)
      ' The result is an Object. It can be a drill-down DataTable one level below valAcum, an
      ' Integer document id when valAcum names a full path and a details book is set, or Nothing.
      Dim _output_ As Object = Nothing
      Dim IX As Integer
      Dim _RowIX_TBL As DataRow
      Dim _FilterString_ As String = String.Empty
      Dim _TableOutput_ As DataTable
      Dim _levels_ As String()
      Dim _GroupBy_ As String = String.Empty
      Dim _Datatype_ As String
      Dim dr As DataRow
      Dim _LevelPathSql_ As String = String.Empty
      Dim _ResultInstr_() As DataRow
      Dim NivelDescripcionCol As String = String.Empty 'campo asociado al nivel, sirve para obeter los detalles del presupuesto
      Dim id_document_dt As DataTable
      Dim _By_Level_DtAcum_ As DataTable
      Dim tmpDT As DataTable
      Dim _CCodi_ As String = String.Empty
      Dim _CCodi2_ As String = String.Empty
      Dim _ResultTable_ As DataTable
      Dim _SaldoItem_ As DataTable
      Dim _SUM_ As String = String.Empty
      Dim acumColumn As DataColumn
      Dim flgDocumentIdColumnName As Boolean

      Try
        ' A blank path returns Nothing without querying.
        If valAcum.Trim <> String.Empty Then

          '' Obtiene el schema de la tabla
          tmpDT = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.getTableSchema(WorkSpace.TableName)
          _levels_ = Split(valAcum, "|")
          ' Partial path: the given segments become the filter and the grouping prefix, and the
          ' next level down is added after the loop.
          If _levels_.Length > 0 AndAlso LevelColumns.Count > 0 AndAlso
             _levels_.Length < LevelColumns.Count Then
            '' Si el array tiene mas de una dimension armar la condicion
            For IX = 0 To _levels_.Length - 1
              _GroupBy_ &= LevelColumns(IX).ColumnName.Trim & ", "
              ' Builds an SQL expression joining the level codes with "|". With columns A and B it
              ' yields A + '|' + B, the same path form this method accepts as valAcum.
              _LevelPathSql_ &= IIf(IX = 0, String.Empty, " + '|' + ") & LevelColumns(IX).ColumnName.Trim

              ' Obtiene los datos del Schema para establecer el tipo de dato
              _Datatype_ = tmpDT.Columns(LevelColumns(IX).ColumnName.Trim).DataType.ToString.Trim
              Select Case _Datatype_
                Case "System.String", "System.Char"
                  _FilterString_ &= LevelColumns(IX).ColumnName.Trim & " = '" & _levels_(IX).Replace("'", "''") & "' AND "
                Case Else
                  _FilterString_ &= LevelColumns(IX).ColumnName.Trim & " = " & SqlValueLiteral(_levels_(IX)) & " And "
              End Select
            Next
            ' Removes the trailing five-character separator, either " AND " or " And ", left by
            ' the last loop pass.
            _FilterString_ = Mid(_FilterString_, 1, _FilterString_.Length - 5)
          ElseIf _levels_.Length = LevelColumns.Count AndAlso DetailsBookId > 0 AndAlso Not String.IsNullOrEmpty(DocumentIdColumnName) Then

            'Validar si existe la columna, sino no continue
            flgDocumentIdColumnName = False
            For Each _col As DataColumn In tmpDT.Columns
              If _col.ColumnName.Trim.ToUpper = DocumentIdColumnName.Trim.ToUpper Then
                flgDocumentIdColumnName = True
                Exit For
              End If
            Next

            ' The document id column must exist in the workspace table, compared ignoring case and
            ' outer spaces. Otherwise Nothing is returned before any query.
            If Not flgDocumentIdColumnName Then
              _output_ = Nothing
              Return _output_
            End If

            For IX = 0 To _levels_.Length - 1
              _GroupBy_ &= LevelColumns(IX).ColumnName.Trim & ", "
              _LevelPathSql_ &= " + '|" & LevelColumns(IX).ColumnName.Trim & "' "
              ' Obtiene los datos del Schema para establecer el tipo de dato
              _Datatype_ = tmpDT.Columns(LevelColumns(IX).ColumnName.Trim).DataType.ToString.Trim
              Select Case _Datatype_
                Case "System.String", "System.Char"
                  _FilterString_ &= LevelColumns(IX).ColumnName.Trim & " = '" & _levels_(IX).Replace("'", "''") & "' AND "
                Case Else
                  _FilterString_ &= LevelColumns(IX).ColumnName.Trim & " = " & SqlValueLiteral(_levels_(IX)) & " And "
              End Select
            Next
            _FilterString_ = Mid(_FilterString_, 1, _FilterString_.Length - 5)

            id_document_dt = LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable("SELECT " & DocumentIdColumnName.Trim & " FROM " & WorkSpace.TableName & " WHERE " & _FilterString_, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            If id_document_dt.Rows.Count > 0 AndAlso
              Not IsDBNull(id_document_dt.Rows(0)(DocumentIdColumnName.Trim)) AndAlso
              IsNumeric(id_document_dt.Rows(0)(DocumentIdColumnName.Trim).ToString.Trim) AndAlso
              CInt(id_document_dt.Rows(0)(DocumentIdColumnName.Trim)) > 0 Then
              ' Only the first returned row is used, and only a numeric id greater than zero is
              ' returned.
              _output_ = CInt(id_document_dt.Rows(0)(DocumentIdColumnName.Trim))
            End If
            Return _output_

          Else
            Return _output_
          End If


          ''agrega columna para conocer el nivel
          If IX <= LevelColumns.Count - 1 Then
            _LevelPathSql_ &= " + '|' + " & LevelColumns(IX).ColumnName.Trim
            _GroupBy_ &= LevelColumns(IX).ColumnName.Trim

            _CCodi_ = LevelColumns(IX).ColumnName.Trim
            _CCodi2_ = LevelColumns(IX).DescriptionColumn.Trim
            If _CCodi2_ <> String.Empty Then
              ' The heading is the next level's code joined to its description, cut to
              ' VARCHAR(50). The description column is also added to GROUP BY so the query stays
              ' valid.
              NivelDescripcionCol &= _CCodi_ & " + '. ' + CONVERT(VARCHAR(50)," & _CCodi2_ & ") AS Encabezado, "
              _GroupBy_ &= ", " & _CCodi2_
            Else
              NivelDescripcionCol &= _CCodi_ & " AS Encabezado, "
            End If
          Else
            Return _output_
          End If


          ''verifica si el departamento ha sido definido, sino imprime todos los departamentos
          If Depto <> String.Empty AndAlso
          DepartmentColumns IsNot Nothing AndAlso DepartmentColumns.Count > 0 Then
            _Datatype_ = tmpDT.Columns(DepartmentColumns(0).ColumnName.Trim).DataType.ToString.Trim
            Select Case _Datatype_
              Case "System.String", "System.Char"
                _FilterString_ &= " And " & DepartmentColumns(0).ColumnName.Trim & " = '" & Depto.Replace("'", "''") & "'"
              Case Else
                _FilterString_ &= " And " & DepartmentColumns(0).ColumnName.Trim & " = " & SqlValueLiteral(Depto)
            End Select
          End If


          '' Crea el filtro para obtener las columnas numericas ya configuradas y establecidas para su sumatoria.
          If DataColumns IsNot Nothing AndAlso DataColumns.Count > 0 Then
            ' Each data column is summed and converted to FLOAT under its own name. The result
            ' then lines up with the accumulator's columns.
            For IX = 0 To DataColumns.Count - 1
              _SUM_ &= ", CONVERT(FLOAT,SUM(" & DataColumns(IX).ColumnName.Trim & ")) AS " & DataColumns(IX).ColumnName.Trim
            Next
          End If

          ' Groups by the path down to the next level. For valAcum "4" with level columns A, B and
          ' C, rows come back per A and B value, and Nivel and C100 hold paths like "4|01".
          _ResultTable_ = LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable("SELECT " & NivelDescripcionCol & _LevelPathSql_ & " AS Nivel, " & _LevelPathSql_ & " AS C100" & _SUM_ & " FROM " & WorkSpace.TableName & " WHERE " & _FilterString_ & " GROUP BY " & _GroupBy_, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
          If _ResultTable_.Rows.Count > 0 Then
            '' verifica si es un total por departamento
            If _ResultTable_.Rows.Count = 1 Then

              dr = _ResultTable_.Rows(0)

              If dr("Encabezado").ToString.Trim = String.Empty Then
                For Each acumColumn In Acumulator.Columns
                  If Not IsDBNull(dr(acumColumn.ColumnName.Trim)) AndAlso
                     IsNumeric(dr(acumColumn.ColumnName.Trim)) AndAlso
                     CInt(dr(acumColumn.ColumnName.Trim)) <> 0 Then
                    _SaldoItem_ = Acumulator.Clone
                    Dim rwTotal As DataRow = _SaldoItem_.NewRow
                    For Each _SaldoColumn_ As DataColumn In _SaldoItem_.Columns
                      rwTotal(_SaldoColumn_.ColumnName.Trim) = dr(_SaldoColumn_.ColumnName.Trim)
                    Next
                    _SaldoItem_.Rows.Add(rwTotal)
                    '' asigna el subtotal de cada c100
                    _output_ = GetDrillDownTable(dr("C100").ToString.Trim, Depto, _SaldoItem_, dr("Encabezado").ToString.Trim)
                    Return _output_
                  End If
                Next

              End If
            End If
            'Begin --> Formato

            'cabecerado
            _TableOutput_ = _DataTablePresentation_.Clone
            _RowIX_TBL = _TableOutput_.NewRow
            _RowIX_TBL("Encabezado") = ColDesc.Trim
            _RowIX_TBL("Nivel") = ColDesc.Trim
            _RowIX_TBL("Depto") = Depto.Trim
            _TableOutput_.Rows.Add(_RowIX_TBL)


            'detallado
            _RowIX_TBL = _TableOutput_.NewRow
            _By_Level_DtAcum_ = Acumulator.Clone
            ' Detail rows are ordered by heading text.
            _ResultInstr_ = _ResultTable_.Select(String.Empty, "Encabezado")
            For IX = 0 To _ResultInstr_.Length - 1
              ' Emptied on each pass so the current group is always row 0 when
              ' AddDataRow2DashBoard reads it.
              _By_Level_DtAcum_.Clear()
              _RowIX_TBL = _TableOutput_.NewRow
              ' A blank heading is shown as "Sin definir".
              _RowIX_TBL("Encabezado") = IIf(_ResultInstr_(IX)("Encabezado").ToString.Trim <> String.Empty, _ResultInstr_(IX)("Encabezado").ToString.Trim, "Sin definir")
              _RowIX_TBL("Nivel") = _ResultInstr_(IX)("Nivel").ToString.Trim
              _RowIX_TBL("Depto") = Depto.Trim

              '' Crea un nuevo registro de Acumulado por Nivel
              Dim dr1 As DataRow = _By_Level_DtAcum_.NewRow
              For Each _DataColumns_ As DataColumn In _By_Level_DtAcum_.Columns
                Try
                  ' Result columns that the accumulator lacks are skipped by the empty catch.
                  dr1(_DataColumns_.ColumnName) = _ResultInstr_(IX)(_DataColumns_.ColumnName)
                Catch ex As Exception
                End Try
              Next
              _By_Level_DtAcum_.Rows.Add(dr1)

              ' Agrega la conversion al dato y formulas
              AddDataRow2DashBoard(_RowIX_TBL, _By_Level_DtAcum_, saldoTotal)
              _TableOutput_.Rows.Add(_RowIX_TBL)
            Next

            'footer
            _RowIX_TBL = _TableOutput_.NewRow
            _RowIX_TBL("Encabezado") = String.Empty
            _RowIX_TBL("Nivel") = String.Empty
            _RowIX_TBL("Depto") = String.Empty
            _TableOutput_.Rows.Add(_RowIX_TBL)

            _RowIX_TBL = _TableOutput_.NewRow
            _RowIX_TBL("Encabezado") = "Total " & ColDesc.Trim
            _RowIX_TBL("Nivel") = valAcum
            _RowIX_TBL("Depto") = Depto
            ' The total row divides saldoTotal by itself. Each ratio is therefore 1 where the
            ' total is non-zero and 0 where it is zero, per the CLng rule.
            AddDataRow2DashBoard(_RowIX_TBL, saldoTotal, saldoTotal)
            _TableOutput_.Rows.Add(_RowIX_TBL)

            'End --> Formato

            _output_ = _TableOutput_
          End If
        End If
      Catch ex As Exception
        Dim ErrStr As String = "CLS_DashBoard::GetDrillDownTable(): " & ex.Message
        Console.WriteLine(ErrStr)
        Throw New Exception(ErrStr)
      End Try
      Return _output_
    End Function

    ''' <summary>
    ''' Returns a local path to the formatted spreadsheet. With a path configured and the published
    ''' flag set, the attachment stored for this Id is downloaded into a fixed folder under the
    ''' current directory. Otherwise the configured path is returned unchanged. With no path
    ''' configured, the attachment goes into a per-login folder. The result is empty when nothing is
    ''' found.
    ''' </summary>
    Public Function DownloadFormattedExcelFile() As String
      Dim _output_ As String = String.Empty
      Dim Directory As String = System.Environment.CurrentDirectory & "\gensegbios"
      Try
        Dim objFileInfo As IO.FileInfo
        Dim fileAttacheClass As CLS_FileAttach
        Dim FileAttacheObj As CoreFoundation.eBook.EntityObjects.CLS_FileAttachInfo

        If Not String.IsNullOrEmpty(Me.FormattedXlsFullPath) Then
          objFileInfo = New IO.FileInfo(Me.FormattedXlsFullPath)
          If Me.FormattedXlsIsPublished Then
            fileAttacheClass = New CLS_FileAttach
            FileAttacheObj = fileAttacheClass.GetFileAttach("Documento", Me.Id, False)
            If FileAttacheObj.Id > 0 Then
              If Not IO.Directory.Exists(Directory) Then
                IO.Directory.CreateDirectory(Directory)
              End If
              _output_ = fileAttacheClass.DownloadFileData(FileAttacheObj, Directory)
              ' Exit Try skips the fallback below, so the downloaded path is the one returned.
              Exit Try
            End If
          End If
          ' Reached when the file is not published or no attachment exists.
          _output_ = Me.FormattedXlsFullPath

        Else
          ' With no configured path, the download goes to a folder named after the current login
          ' under the current directory.
          Directory = System.Environment.CurrentDirectory & "\" & LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login & "\"
          fileAttacheClass = New CLS_FileAttach
          FileAttacheObj = fileAttacheClass.GetFileAttach("Documento", Me.Id, False)
          If FileAttacheObj.Id > 0 Then
            _output_ = fileAttacheClass.DownloadFileData(FileAttacheObj, Directory)
          End If
        End If

      Catch ex As Exception
        Dim ErrStr As String = "CLS_DashBoard.DownloadFormattedExcelFile(): " & ex.Message
        Console.WriteLine(ErrStr)
        Throw New Exception(ErrStr)
      End Try
      Return _output_
    End Function

    ''' <summary>
    ''' Returns every row of a fixed help table through the shared system connection.
    ''' </summary>
    Public Function GetSimpleHelpTable() As DataTable
      Dim _output_ As DataTable
      Try
        _output_ = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("SELECT * FROM CONSTXBL18", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
      Catch ex As Exception
        Dim errstr As String = String.Format("CLS_DashBoard.GetSimpleHelpTable(): {0}", ex.Message)
        Console.WriteLine(errstr)
        Throw New Exception(errstr)
      End Try
      Return _output_
    End Function

    ''' <summary>
    ''' Writes the same table twice: once into the current user's login folder and once into the
    ''' fixed folder under the current directory. Each folder is created when missing. A Nothing or
    ''' empty table, or a blank file name, writes nothing.
    ''' </summary>
    Public Shared Function ExportDashBoardPresentation2Excel(dt As DataTable, FileName As String) As Integer
      Try
        If dt IsNot Nothing _
   AndAlso dt.Rows.Count > 0 _
   AndAlso FileName IsNot Nothing _
   AndAlso FileName.Trim <> String.Empty Then
          Dim FilePath As String = LORVAVEX.PROCNASA.Funciones.mod_path_(System.Environment.CurrentDirectory & "\" & LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login & "\")
          If Not IO.Directory.Exists(FilePath) Then
            IO.Directory.CreateDirectory(FilePath)
          End If
          LORVAVEX.PROCNASA.BusinessLayer.CLS_Excel.Save2ExcelFile(dt, FilePath, FileName)

          FilePath = LORVAVEX.PROCNASA.Funciones.mod_path_(System.Environment.CurrentDirectory & "\gensegbios")
          If Not IO.Directory.Exists(FilePath) Then
            IO.Directory.CreateDirectory(FilePath)
          End If
          LORVAVEX.PROCNASA.BusinessLayer.CLS_Excel.Save2ExcelFile(dt, FilePath, FileName)
        End If

      Catch ex As Exception
        Dim ErrStr As String = String.Format("ExportDashBoardPresentation2Excel(): {0}", ex.Message)
        Console.WriteLine(ErrStr)
        ' Unlike the other methods, this rethrows the caught exception itself rather than a new
        ' one.
        Throw ex
      End Try
    End Function

    Private Shared Sub SC_DashBoard(dt As DataTable)
      Try
        If dt IsNot Nothing Then
          Dim tmpTable As DataTable = dt.Clone
          tmpTable.Rows.Add(tmpTable.NewRow)
        End If
      Catch ex As Exception
        Dim ErrStr As String = "CLS_DashBoard::SC_DashBoard: " & ex.Message
        Console.WriteLine(ErrStr)
        Throw New Exception(ErrStr)
      End Try
    End Sub

    ''' <summary>
    ''' Searches stored records using the non-default properties of DashBoard as filters. It wraps
    ''' each non-Nothing match in a new CLS_DashBoard. It returns Nothing when DashBoard is Nothing
    ''' or when nothing matches, never an empty list.
    ''' </summary>
    Public Shared Function FindBy(DashBoard As CLS_DashBoard) As List(Of CLS_DashBoard)
      Dim _output_ As List(Of CLS_DashBoard) = Nothing
      Try
        If DashBoard IsNot Nothing Then
          Dim _NDash As CLS_DashBoard '' auxiliar
          ' A fresh instance supplies the default values. A property equal to its default is
          ' treated as unset and adds no filter.
          Dim _DefaultDash As New CLS_DashBoard
          Dim _FilterDash_ As New CLS_EFCONF20
          Dim _ResultsWhere As List(Of CLS_EFCONF20)
          _NDash = DashBoard '' Convierte al tipo nuevo requerido (Datos de Busqueda)
          With _NDash
            ' String properties are compared ignoring case and outer spaces. Because defaults mean
            ' unset, an Id of 0, MenuType Menu, Status Active or a blank string cannot be searched
            ' for. Status Deleted, for example, adds Estatus "E", but Status Active adds nothing.
            If .ConfigurationTable.Trim.ToUpper <> _DefaultDash.ConfigurationTable.Trim.ToUpper Then
              _FilterDash_.NomRep20 = .ConfigurationTable
            End If
            If .DetailsBookId <> _DefaultDash.DetailsBookId Then
              _FilterDash_.BloqDet20 = .DetailsBookId
            End If
            If .DetailViewId <> _DefaultDash.DetailViewId Then
              _FilterDash_.VistaDet20 = .DetailViewId
            End If
            If .DocumentIdColumnName.Trim.ToUpper <> _DefaultDash.DocumentIdColumnName.Trim.ToUpper Then
              _FilterDash_.ColNumDoc20 = .DocumentIdColumnName
            End If
            If .ExcelPath.Trim.ToUpper <> _DefaultDash.ExcelPath.Trim.ToUpper Then
              _FilterDash_.RutaXls20 = .ExcelPath
            End If
            If .FormattedXlsFullPath.Trim.ToUpper <> _DefaultDash.FormattedXlsFullPath.Trim.ToUpper Then
              _FilterDash_.XlsFormateado20 = .FormattedXlsFullPath
            End If
            If .Id <> _DefaultDash.Id Then
              _FilterDash_.Id = .Id
            End If
            If .Name.Trim.ToUpper <> _DefaultDash.Name.Trim.ToUpper Then
              _FilterDash_.Nombre20 = .Name
            End If
            If .ParentId <> _DefaultDash.ParentId Then
              _FilterDash_.Menu20 = .ParentId
            End If
            If .StoredProcedureName.Trim.ToUpper <> _DefaultDash.StoredProcedureName.Trim.ToUpper Then
              _FilterDash_.Procedure20 = .StoredProcedureName
            End If
            If .WorkSpaceId <> _DefaultDash.WorkSpaceId Then
              _FilterDash_.Cvebloq20 = .WorkSpaceId
            End If
            If .MenuType <> _DefaultDash.MenuType Then
              ' Mirrors Load_'s mapping in reverse: Menu becomes "M" and anything else becomes
              ' "P". Since Menu is the default, only "P" can actually reach the filter here.
              _FilterDash_.ForRep20 = IIf(.MenuType = eMenuType.Menu, "M", "P")
            End If
            If .Status <> _DefaultDash.Status Then
              _FilterDash_.Estatus = IIf(.Status = eStatus.Active, "A", "E")
            End If
          End With

          ' Each match goes through the record constructor, so its properties are loaded exactly
          ' as Load_ maps them.
          _ResultsWhere = CLS_EFCONF20.FindBy(_FilterDash_)
          If _ResultsWhere IsNot Nothing AndAlso _ResultsWhere.Count > 0 Then
            _output_ = New List(Of CLS_DashBoard)
            For Each Item In _ResultsWhere
              If Item IsNot Nothing Then
                _output_.Add(New CLS_DashBoard(Item))
              End If
            Next
          End If
        End If
      Catch ex As Exception
        Dim ErrStr As String = "CLS_DashBoard::FindBy: " & ex.Message
        Console.WriteLine(ErrStr)
        Throw New Exception(ErrStr)
      End Try

      Return _output_
    End Function

#End Region

#Region "Enums"

    ''' <summary>
    ''' Menu, the zero value, is what a new instance holds and what Load_ keeps for any code other
    ''' than "M" or "P".
    ''' </summary>
    Public Enum eMenuType
      Menu = 0
      DashBoard = 1
    End Enum

    ''' <summary>
    ''' Active, the zero value, is the default and is kept for any status code other than "A" or
    ''' "E".
    ''' </summary>
    Public Enum eStatus
      Active = 0
      Deleted = 1
    End Enum
#End Region

  End Class


End Namespace
