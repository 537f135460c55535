Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports Column = LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_DashBoard_ColumnConfiguration
Imports LORVAVEX.PROCNASA.Classes
Imports OfficeOpenXml

Public Class ReportsDashboardTests
    Implements IDisposable

    ''' <summary>
    ''' Every workspace report built from this statement copies the three MOVS rows with only these
    ''' three columns.
    ''' </summary>
    Private Const Sql As String = "SELECT Cuenta, Depto, Importe FROM MOVS"

    Public Sub New()
        ' Sets the global current user for the test, so user-dependent lookups see it. The
        ' session-info test relies on the initials "AN", and the export folder name relies on the
        ' login.
        [GLOBAL].gUsuario = New CLS_USUARIO With {.ID = 5, .Login = "ana", .Iniciales = "AN"}
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Replaces the global user with an empty one, so a later test does not inherit this user.
        [GLOBAL].gUsuario = New CLS_USUARIO
    End Sub

    ''' <summary>The source table of the workspace reports: accounts, sub-accounts and amounts by department.</summary>
    Private Shared Sub Movements(db As TestDatabase)
        ' Three rows: account 4000 has sub-accounts 01 and 02 (Importe 100 and 50, Presupuesto 80
        ' and 70), and account 5000 has Importe 30 and Presupuesto 40. All three are in department
        ' A, and DocId 11 to 13 identifies each row.
        SqlHelper.ExecuteNonQuery("CREATE TABLE MOVS (Cuenta nvarchar(10), SubCuenta nvarchar(10), Descripcion nvarchar(50), Depto nvarchar(10), Importe float, Presupuesto float, DocId int);" &
            "INSERT INTO MOVS VALUES ('4000', '01', 'Mostrador', 'A', 100, 80, 11);" &
            "INSERT INTO MOVS VALUES ('4000', '02', 'Web', 'A', 50, 70, 12);" &
            "INSERT INTO MOVS VALUES ('5000', '01', 'Sueldos', 'A', 30, 40, 13)", db.ConnectionString)
    End Sub

    Private Shared Function Count(table As String) As Integer
        ' Counts through the system connection string rather than a test database's string. The
        ' brackets let generated names such as CONS_WS_n or CONS_WS_n_AN be used as they are.
        Return CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM [" & table & "]", [GLOBAL].CONFIG.SystemConnectionString))
    End Function

    ''' <summary>A new workspace report over MOVS; returns the report as stored.</summary>
    Private Shared Function NewWorkspaceReport(name As String, sqlStatement As String, ParamArray questions As CLS_ReportQuestionInfo()) As CLS_ReportInfo
        Dim report As New CLS_ReportInfo With {.Name = name, .Description = name & " por cuenta", .SQLStatement = sqlStatement}
        ' Save returns only the new report's Id, so the report is read back to get the values
        ' assigned when storing, such as BookWorkSpaceId and ReportType.
        Dim id = New CLS_WorkSpace().Save(report, questions.ToList, Nothing)
        Return New CLS_ReportBAL().GetReport(id)
    End Function

    ' ---- Report workspaces ----

    <Fact>
    Public Sub NewWorkspaceReportGetsItsTableBookTemplateAndQuestions()
        Using db As New TestDatabase
            Movements(db)
            Dim report = NewWorkspaceReport("Ventas", Sql, New CLS_ReportQuestionInfo With {.FilterName = "Cuenta", .FilterPrompt = "Cuenta", .CompareOperator = "=", .FieldType = "Id"})
            Dim book = New CLS_Book().GetBook(report.BookWorkSpaceId)
            Assert.True(book.IsWorkSpace)
            ' A workspace book's header table is named after the book Id, so book 3 would use
            ' CONS_WS_3.
            Assert.Equal("CONS_WS_" & book.Id, book.HeaderTableName)
            Assert.Equal(CLS_TemplateInfo.eType.Workspace, New CLS_Template(book.TemplateId).TemplateType)
            Assert.Equal(CLS_ReportInfo.eReportType.WorkSpace, report.ReportType)
            ' The header table holds the three MOVS rows copied when the report was saved.
            Assert.Equal(3, Count(book.HeaderTableName))
            Assert.Equal("Cuenta", New CLS_ReportBAL().GetReportVariables(report.Id).Single.FilterName)

            Dim ws As New CLS_WorkSpace(book.Id)
            ' Before any rebuild, the current and original table names are the same header table.
            Assert.Equal({book.HeaderTableName, book.HeaderTableName, Sql}, {ws.TableName, ws.OriginalWSTableName, ws.SqlStatement})
            Assert.Equal(report.Id, ws.ReportId)
        End Using
    End Sub

    <Fact>
    Public Sub ExistingWorkspaceReportIsRebuiltAndItsTemplateGrows()
        Using db As New TestDatabase
            Movements(db)
            Dim report = NewWorkspaceReport("Ventas", Sql)
            Dim table = New CLS_Book().GetBook(report.BookWorkSpaceId).HeaderTableName
            ' A fourth movement is added after the first build, so the rebuild must rerun the
            ' statement to pick it up.
            SqlHelper.ExecuteNonQuery("INSERT INTO MOVS VALUES ('6000', '01', 'Renta', 'B', 20, 20, 14)", db.ConnectionString)

            Dim ws As New CLS_WorkSpace(report.BookWorkSpaceId)
            ws.ReBuildTable(Sql)
            ' After the rebuild, both the original table and the _AN copy hold all four rows.
            Assert.Equal({4, 4}, {Count(table), Count(table & "_AN")})
            ' A freshly loaded workspace now reports the _AN table as its current table.
            Assert.Equal(table & "_AN", New CLS_WorkSpace(report.BookWorkSpaceId).TableName)

            ' The new statement adds Presupuesto and aliases DocId as cve_doc.
            report.SQLStatement = "SELECT DocId AS cve_doc, Cuenta, Depto, Importe, Presupuesto FROM MOVS"
            Assert.Equal(report.Id, ws.Save(report, Nothing, Nothing))
            Dim fields = New CLS_Template(New CLS_Book().GetBook(report.BookWorkSpaceId).TemplateId).Fields
            Assert.True(fields.Contains("Presupuesto"))
            ' The template gains Presupuesto, but the cve_doc alias does not become a template
            ' field.
            Assert.False(fields.Contains("cve_doc"))
            ' COUNT ignores nulls, so 4 means every row of the rebuilt header table has a
            ' Presupuesto value.
            Assert.Equal(4, CInt(SqlHelper.ExecuteScalar("SELECT COUNT(Presupuesto) FROM " & table, db.ConnectionString)))
        End Using
    End Sub

    <Fact>
    Public Sub WorkspaceIsListedAndDeletedWithItsBook()
        Using db As New TestDatabase
            Movements(db)
            Dim report = NewWorkspaceReport("Ventas", Sql)
            Dim ws As New CLS_WorkSpace(report.BookWorkSpaceId)
            ' Single also asserts that exactly one workspace book is listed.
            Assert.Equal(report.BookWorkSpaceId, CInt(ws.GetSimpleHelpTable.Rows.Cast(Of DataRow).Single()("Id")))
            Dim available = CLS_WorkSpace.GetWorkSpacesAvailable.Rows.Cast(Of DataRow).Single
            Assert.Equal({report.Id, report.BookWorkSpaceId}, {CInt(available("Id")), CInt(available("BookId"))})

            Assert.True(ws.Delete(report.Id))
            Assert.Null(New CLS_ReportBAL().GetReport(report.Id))
            Assert.Null(New CLS_Book().GetBook(report.BookWorkSpaceId))
            ' Adding the two counts checks in one assertion that both lists are empty after the
            ' delete.
            Assert.Equal(0, ws.GetSimpleHelpTable.Rows.Count + CLS_WorkSpace.GetWorkSpacesAvailable.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub SessionInfoIsTheCurrentUsersForTheReport()
        Using db As New TestDatabase
            Dim ws As New CLS_WorkSpace With {.ReportId = 7}
            ' Before any session is saved, the lookup yields an info object with Id 0 rather than
            ' Nothing.
            Assert.Equal(0, ws.GetSessionWorkSpaceInfo.Id)
            Call New CLS_SessionWorkSpace With {.ReportId = 7, .UserInitials = "LU", .Chain = "otro"}.Save()
            ' Two sessions exist for report 7, and the one with the constructor user's initials
            ' "AN" is the one expected back.
            Call New CLS_SessionWorkSpace With {.ReportId = 7, .UserInitials = "AN", .Chain = "mio"}.Save()
            Assert.Equal("mio", ws.SessionWorkSpaceInfo.Chain)
        End Using
    End Sub

    <Fact>
    Public Sub WorkspaceRefusesMissingReportsBooksAndNothing()
        Using db As New TestDatabase
            Dim ws As New CLS_WorkSpace
            ' Deleting an unknown report fails with a message that names its Id.
            Assert.Equal("El Reporte con Id '99', no existe.", Assert.Throws(Of Exception)(Function() ws.Delete(99)).Message)
            Dim book = New CLS_Book().Save(New CLS_BookInfo With {.Name = "Clientes"})
            ' This report points at an ordinary book that is not a workspace. The delete must
            ' refuse it and leave the book in place.
            Dim report = New CLS_ReportBAL().Save(New CLS_ReportInfo With {.Name = "Suelto", .BookWorkSpaceId = book}, Nothing)
            Assert.Equal(String.Format("El Libro de WorkSpace '{0}' asociado con el Reporte '{1}', no existe.", book, report), Assert.Throws(Of Exception)(Function() ws.Delete(report)).Message)
            Assert.NotNull(New CLS_Book().GetBook(book))
            Assert.Null(New CLS_ReportBAL().GetReport(0))
            ' A logical delete of Id 0 reports 0 affected rows instead of throwing.
            Assert.Equal(0, New CLS_ReportBAL().DeleteLogic(0))
            Assert.Equal("No se puede guardar un reporte nulo.", Assert.Throws(Of Exception)(Function() ws.Save(Nothing, Nothing, Sql)).Message)
            ' A statement over a missing table fails, and the message keeps this prefix ahead of
            ' the underlying error.
            Assert.StartsWith("Error al Regenerar la Tabla del Reporte, ", Assert.Throws(Of Exception)(Sub() ws.ReBuildTable("SELECT Nada FROM Falta")).Message)
        End Using
    End Sub

    ' ---- Dashboards ----

    ''' <summary>
    ''' A dashboard over a workspace of MOVS, with its operation list, its summing procedure, a
    ''' formatted workbook and its five columns stored (their type codes hidden).
    ''' </summary>
    Private Shared Function NewDashboard(db As TestDatabase) As Integer
        Movements(db)
        ' The report copies all seven MOVS columns, so the summing procedure can read Importe and
        ' Presupuesto from the header table.
        Dim report = NewWorkspaceReport("Resultados", "SELECT Cuenta, SubCuenta, Descripcion, Depto, Importe, Presupuesto, DocId FROM MOVS")
        Dim table = New CLS_Book().GetBook(report.BookWorkSpaceId).HeaderTableName
        SqlHelper.ExecuteNonQuery("CREATE TABLE OPER_RESULTADOS (Id int IDENTITY(1,1) PRIMARY KEY, Oper1 nvarchar(2), Print_Row bit, Encabezado nvarchar(50), CNivelD nvarchar(50), Departamento nvarchar(10), " &
            "C100 nvarchar(50), D100 nvarchar(10), Anexo nvarchar(10), nVar int, CampoCrystal1 nvarchar(10), CampoCrystal2 nvarchar(10), CampoCrystal3 nvarchar(10), CuentaContable nvarchar(20))", db.ConnectionString)
        ' Each entry is split on "|" into Oper1, Print_Row, Encabezado, CNivelD, nVar and C100.
        ' For example, "T|1|Ingresos|4000|0|4000" stores operation T, printed, header Ingresos,
        ' level 4000, nVar 0 and C100 4000.
        For Each op In {"PR|1|Resultados||0|", "T|1|Ingresos|4000|0|4000", "TG|1|Gastos|5000|0|", "SD|1|Utilidad||1|", "E|0||4000|0|4000", "ND|1|Total ingresos||0|", "M|0|Utilidad anterior|1|0|"}
            Dim f = op.Split("|"c)
            ' Print_Row is True only when the second field is "1", and nVar is parsed as an
            ' integer.
            SqlHelper.ExecuteNonQuery("INSERT INTO OPER_RESULTADOS (Oper1, Print_Row, Encabezado, CNivelD, nVar, C100) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)", db.ConnectionString,
                New SqlParameter("@p0", f(0)), New SqlParameter("@p1", f(1) = "1"), New SqlParameter("@p2", f(2)), New SqlParameter("@p3", f(3)), New SqlParameter("@p4", CInt(f(4))), New SqlParameter("@p5", f(5)))
        Next
        ' The procedure ignores @Columnas and returns rows only for a positive @IdTablero. Over
        ' MOVS it yields account 4000 with 150/150 and account 5000 with 30/40, all in department
        ' A.
        SqlHelper.ExecuteNonQuery("CREATE PROCEDURE sp_Resultados @IdTablero int, @Columnas nvarchar(max) AS SELECT Cuenta AS Encabezado, Depto, SUM(Importe) AS Importe, SUM(Presupuesto) AS Presupuesto " &
            "FROM " & table & " WHERE @IdTablero > 0 GROUP BY Cuenta, Depto", db.ConnectionString)
        ' Both Cvebloq20 and BloqDet20 point at the workspace book. ColNumDoc20 names DocId as the
        ' document column, and the formatted workbook is configured as published.
        SqlHelper.ExecuteNonQuery("INSERT INTO EFCONF20 (Nombre20, NomRep20, ForRep20, Estatus, Cvebloq20, Procedure20, BloqDet20, ColNumDoc20, XlsFormateado20, AttachFormateado20) " &
            "VALUES ('Resultados', 'OPER_RESULTADOS', 'P', 'A', @Ws, 'sp_Resultados', @Ws, 'DocId', 'formato.xlsx', 1)", db.ConnectionString, New SqlParameter("@Ws", report.BookWorkSpaceId))
        ' Reads back the dashboard just inserted as the largest Id in EFCONF20.
        Dim id = CInt(SqlHelper.ExecuteScalar("SELECT MAX(Id) FROM EFCONF20", db.ConnectionString))
        Dim order As Integer
        ' Each entry holds the column name, a numeric code that is passed through ea.aox before
        ' storing, and an optional description column. Orden numbers the columns 1 to 5 in this
        ' order.
        For Each c In {"Cuenta|1960376623|", "SubCuenta|1960376623|Descripcion", "Depto|1960376627|", "Importe|1960376647|", "Presupuesto|1960376647|"}
            Dim f = c.Split("|"c)
            order += 1
            SqlHelper.ExecuteNonQuery("INSERT INTO CONF_NIVEL (Tablero, Columna, Tipo, Col_Descri, Orden) VALUES (@p0, @p1, @p2, @p3, @p4)", db.ConnectionString, New SqlParameter("@p0", id),
                New SqlParameter("@p1", f(0)), New SqlParameter("@p2", ea.aox(CInt(f(1)))), New SqlParameter("@p3", f(2)), New SqlParameter("@p4", order))
        Next
        Return id
    End Function

    ''' <summary>The dashboard's columns as a caller sets them, each with its type.</summary>
    Private Shared Function TypedColumns(id As Integer) As List(Of Column)
        ' Six columns: two Level, one Department, two Data, and a Formula column whose expression
        ' is Importe - Presupuesto.
        Return New List(Of Column) From {
            New Column With {.DashBoardId = id, .ColumnName = "Cuenta", .ColumnType = Column.eConfigurationType.Level},
            New Column With {.DashBoardId = id, .ColumnName = "SubCuenta", .DescriptionColumn = "Descripcion", .ColumnType = Column.eConfigurationType.Level},
            New Column With {.DashBoardId = id, .ColumnName = "Depto", .ColumnType = Column.eConfigurationType.Department},
            New Column With {.DashBoardId = id, .ColumnName = "Importe", .ColumnType = Column.eConfigurationType.Data},
            New Column With {.DashBoardId = id, .ColumnName = "Presupuesto", .ColumnType = Column.eConfigurationType.Data},
            New Column With {.DashBoardId = id, .ColumnName = "Diferencia", .DescriptionColumn = "Importe - Presupuesto", .ColumnType = Column.eConfigurationType.Formula}}
    End Function

    Private Shared Function Values(row As DataRow, ParamArray columns As String()) As String
        ' Nulls print as "-" and numbers use the invariant culture. An empty string still adds its
        ' separator, which gives double spaces as in "Resultados  - - - -".
        Return String.Join(" ", columns.Select(Function(c) If(IsDBNull(row(c)), "-", Convert.ToString(row(c), Globalization.CultureInfo.InvariantCulture))))
    End Function

    <Fact>
    Public Sub DashboardIsLoadedFoundAndListsItsColumnsByType()
        Using db As New TestDatabase
            Dim id = NewDashboard(db)
            Dim dash As New CLS_DashBoard(id)
            Assert.Equal({"Resultados", "OPER_RESULTADOS", "sp_Resultados", "DocId"}, {dash.Name, dash.ConfigurationTable, dash.StoredProcedureName, dash.DocumentIdColumnName})
            Assert.Equal(CLS_DashBoard.eMenuType.DashBoard, dash.MenuType)
            ' The name "resultados" still finds "Resultados", so the name match ignores case.
            Assert.Equal(id, CLS_DashBoard.FindBy(New CLS_DashBoard With {.Name = "resultados"}).Single.Id)
            ' A search that matches nothing returns Nothing rather than an empty list.
            Assert.Null(CLS_DashBoard.FindBy(New CLS_DashBoard With {.Status = CLS_DashBoard.eStatus.Deleted}))
            Assert.Equal("Resultados", dash.GetSimpleHelpTable.Rows(0)("Nombre20"))

            ' The stored type codes are hidden: the columns load, and are found by type, but none gets a type.
            Assert.Equal(5, dash.ColumnsConfiguration.Count)
            Assert.Equal(0, dash.LevelColumns.Count + dash.DepartmentColumns.Count + dash.FormulaColumns.Count)
            Assert.Empty(dash.DataColumns)
            ' Filtering by the Data type still returns Importe and Presupuesto in their Orden
            ' order, even though the loaded columns carry no usable type.
            Dim data = Column.FindBy(New Column With {.DashBoardId = id, .ColumnType = Column.eConfigurationType.Data})
            Assert.Equal({"Importe", "Presupuesto"}, data.Select(Function(c) c.ColumnName))
            Assert.Equal(CType(-1, Column.eConfigurationType), data(0).ColumnType)
            ' Without typed columns, the presentation has no Importe data column.
            Assert.False(New CLS_DashBoard(id).GetInitialPresentation.Columns.Contains("Importe"))

            ' Replacing ColumnsConfiguration with the typed list is what sorts the columns into
            ' the four type groups.
            Dim typed As New CLS_DashBoard(id) With {.ColumnsConfiguration = TypedColumns(id)}
            Assert.Equal({"Cuenta", "SubCuenta"}, typed.LevelColumns.Select(Function(c) c.ColumnName))
            Assert.Equal({"Depto"}, typed.DepartmentColumns.Select(Function(c) c.ColumnName))
            Assert.Equal({"Importe", "Presupuesto"}, typed.DataColumns.Select(Function(c) c.ColumnName))
            Assert.Equal({"Diferencia"}, typed.FormulaColumns.Select(Function(c) c.ColumnName))
        End Using
    End Sub

    <Fact>
    Public Sub InitialPresentationRunsTheOperationList()
        Using db As New TestDatabase
            Dim id = NewDashboard(db)
            Dim dash As New CLS_DashBoard(id) With {.ColumnsConfiguration = TypedColumns(id)}
            Dim rows = dash.GetInitialPresentation.Rows.Cast(Of DataRow).Select(Function(r) Values(r, "Encabezado", "Nivel", "Importe", "Presupuesto", "Diferencia", "Importedesempeño")).ToList
            ' Ingresos sums account 4000: 100+50 = 150 and 80+70 = 150, so Diferencia is 0.
            ' Utilidad is 150-30 = 120 and 150-40 = 110. Each detail row's Importedesempeño is its
            ' Importe over 150, so 100/150 ≈ 0.667 and 50/150 ≈ 0.333.
            Assert.Equal({"Resultados  - - - -", "Ingresos 4000 150 150 0 1", "Gastos 5000 30 40 -10 0", "Utilidad  120 110 10 0",
                          "4000 01 01. Mostrador 100 80 20 0.666666666666667", "4000 02 02. Web 50 70 -20 0.333333333333333",
                          "Total ingresos  150 150 0 0", "  - - - -", "Utilidad anterior 1 120 110 10 0"}, rows)
        End Using
    End Sub

    <Fact>
    Public Sub DrillDownGoesOneLevelDownThenToTheDocument()
        Using db As New TestDatabase
            Dim id = NewDashboard(db)
            Dim dash As New CLS_DashBoard(id) With {.ColumnsConfiguration = TypedColumns(id)}
            ' The initial presentation must run first, so the accumulator exists before it is
            ' cloned.
            dash.GetInitialPresentation()
            Dim total As DataTable = dash.Acumulator.Clone
            ' Clone keeps only the accumulator's columns. The added row supplies the Importe and
            ' Presupuesto base, 150 and 150, for the drill-down ratios.
            total.Rows.Add(150, 150)
            Dim down As DataTable = dash.GetDrillDownTable("4000", String.Empty, total, "Ingresos")
            ' Drilling into 4000 lists its sub-accounts with keys such as "4000|01", then a total
            ' row. The ratios are 100/150 and 50/150, and the total's ratio is 1.
            Assert.Equal({"Ingresos Ingresos - - -", "01. Mostrador 4000|01 100 80 0.666666666666667", "02. Web 4000|02 50 70 0.333333333333333", "  - - -", "Total Ingresos 4000 150 150 1"},
                         down.Rows.Cast(Of DataRow).Select(Function(r) Values(r, "Encabezado", "Nivel", "Importe", "Presupuesto", "Importedesempeño")))
            ' A full two-level key reaches a single row, so the call returns that row's DocId:
            ' "4000|02" is Web, DocId 12.
            Assert.Equal(12, dash.GetDrillDownTable("4000|02", String.Empty, Nothing, String.Empty))
            ' A base past the 32-bit range still gives a ratio.
            total.Rows(0)(0) = 3000000000.0
            ' The 12 is the number of decimal places compared, so 100/3000000000 must match to
            ' twelve places.
            Assert.Equal(100 / 3000000000.0, CDbl(dash.GetDrillDownTable("4000", String.Empty, total, "Ingresos").Rows(1)("Importedesempeño")), 12)
        End Using
    End Sub

    <Fact>
    Public Sub FormattedWorkbookIsDownloadedAndThePresentationExported()
        ' A unique temp root with a "w" subfolder as the current directory keeps the downloaded
        ' and exported files isolated and removable afterwards.
        Dim root = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))).FullName
        Dim cwd = Directory.CreateDirectory(Path.Combine(root, "w")).FullName
        Dim previous = Environment.CurrentDirectory
        Environment.CurrentDirectory = cwd
        Try
            Using db As New TestDatabase
                Dim id = NewDashboard(db)
                ' The workbook source sits in the root, one level above the working directory.
                File.WriteAllText(Path.Combine(root, "formato.xlsx"), "libro")
                ' The file is attached under the dashboard's Id, which is where the published
                ' download looks for it.
                Call New CLS_FileAttach().UploadFileData(New CLS_FileAttachInfo With {.ProgramSec = "Documento", .IdSec = id}, Path.Combine(root, "formato.xlsx"))
                Dim dash As New CLS_DashBoard(id)
                Dim downloaded = dash.DownloadFormattedExcelFile
                ' A published workbook is written under the gensegbios folder of the current
                ' directory, with the attached content.
                Assert.StartsWith(cwd & "\gensegbios", downloaded)
                Assert.Equal("libro", File.ReadAllText(downloaded))
                dash.FormattedXlsIsPublished = False
                ' An unpublished workbook returns the configured file name from XlsFormateado20
                ' without downloading anything.
                Assert.Equal("formato.xlsx", dash.DownloadFormattedExcelFile)

                Dim presentation = New CLS_DashBoard(id) With {.ColumnsConfiguration = TypedColumns(id)}.GetInitialPresentation
                ' A return of 0 goes with a successful export.
                Assert.Equal(0, CLS_DashBoard.ExportDashBoardPresentation2Excel(presentation, "tablero.xlsx"))
                ' The same workbook is expected both in a subfolder named after the login set in
                ' the constructor and in gensegbios.
                For Each folder In {cwd & "\ana\", cwd & "\gensegbios"}
                    Using package As New ExcelPackage(New FileInfo(Path.Combine(folder, "tablero.xlsx")))
                        Dim sheet = package.Workbook.Worksheets(1)
                        ' Row 1 holds the headers and row 2 the Resultados heading, so Ingresos is
                        ' on row 3. Worksheet columns start at 1, so the Importe cell is at its
                        ' ordinal plus 1.
                        Assert.Equal({"Encabezado", "Ingresos", "150"}, {sheet.Cells(1, 1).Text, sheet.Cells(3, 1).Text, sheet.Cells(3, presentation.Columns("Importe").Ordinal + 1).Text})
                    End Using
                Next
                ' DataTable.Clone copies the structure without rows, so this export has no data.
                CLS_DashBoard.ExportDashBoardPresentation2Excel(presentation.Clone, "vacio.xlsx")
                ' An export with no rows writes no file to the user folder.
                Assert.False(File.Exists(Path.Combine(cwd & "\ana\", "vacio.xlsx")))
            End Using
        Finally
            ' Restores the working directory before deleting the temp tree, so the directory being
            ' deleted is no longer the current one.
            Environment.CurrentDirectory = previous
            Directory.Delete(root, True)
        End Try
    End Sub

    <Fact>
    Public Sub DashboardRefusesBadFormulasAndLeavesUnknownPathsEmpty()
        Using db As New TestDatabase
            Dim id = NewDashboard(db)
            ' A dashboard built without an Id yields no presentation.
            Assert.Null(New CLS_DashBoard().GetInitialPresentation)
            Dim columns = TypedColumns(id)
            ' The formula names a column that does not exist, and the error message ends with that
            ' formula.
            columns.Last.DescriptionColumn = "Importe - Falta"
            Assert.EndsWith("La formula: Importe - Falta", Assert.Throws(Of Exception)(Function() New CLS_DashBoard(id) With {.ColumnsConfiguration = columns}.GetInitialPresentation).Message)

            Dim dash As New CLS_DashBoard(id) With {.ColumnsConfiguration = TypedColumns(id)}
            dash.GetInitialPresentation()
            ' A blank key finds nothing to drill into and returns Nothing.
            Assert.Null(dash.GetDrillDownTable(" ", String.Empty, Nothing, String.Empty))
            ' A three-part key goes past the two level columns and returns Nothing.
            Assert.Null(dash.GetDrillDownTable("4000|01|9", String.Empty, Nothing, String.Empty))
            dash.DocumentIdColumnName = "NoExiste"
            ' With the document column renamed to one that does not exist, even a valid two-level
            ' key returns Nothing.
            Assert.Null(dash.GetDrillDownTable("4000|01", String.Empty, Nothing, String.Empty))

            ' A published workbook without an attachment: the configured path, or nothing without one.
            Assert.Equal("formato.xlsx", dash.DownloadFormattedExcelFile)
            ' With no configured path, the published download has nothing to return and yields an
            ' empty string.
            dash.FormattedXlsFullPath = String.Empty
            Assert.Equal(String.Empty, dash.DownloadFormattedExcelFile)
        End Using
    End Sub

    ' ---- CRM master link ----

    Private Shared Function NewBook(name As String, internal As Boolean, field As String) As CLS_BookInfo
        Dim template As New CLS_Template With {.Description = name}
        ' The template has a single text field in section "E".
        template.Fields.Add(New CLS_Template_Fields With {.FieldName = field, .FieldType = CLS_FIELD_TYPES.TEXTO, .SectionType = "E"c})
        Dim books As New CLS_Book, changed As Boolean
        ' VerifyBookStruct returns the book Id, and GetBook then reads the stored book.
        Return books.GetBook(books.VerifyBookStruct(New CLS_BookInfo With {.Name = name, .IsInternalBook = internal}, template, changed))
    End Function

    <Fact>
    Public Sub CrmListFindsItsMasterBookDocumentAndFields()
        Using db As New TestDatabase
            Dim list = NewBook("Prospectos", False, "Telefono")
            ' Before any catalog rows link the book, the CRM is not considered installed.
            Assert.False(New CLS_CRM(list).isCRMInstalled)

            Dim master = NewBook("Maestro_CRM", True, "RazonSocial")
            ' The catalog makes the Prospectos book a list whose master is Maestro_CRM. The field
            ' rows tie each key to a book name in langvalue.
            SqlHelper.ExecuteNonQuery("INSERT INTO CRM_LISTCATALOG (ListId, MasterBookId) VALUES (@List, @Master);" &
                "INSERT INTO CRM_LISTMASTERFIELDS (ListId, [key], langvalue) VALUES (@List, 'RazonSocial', 'maestro_crm');" &
                "INSERT INTO CRM_LISTMASTERFIELDS (ListId, [key], langvalue) VALUES (@List, 'Telefono', 'Prospectos');" &
                "INSERT INTO CRM_LISTMASTERFIELDS (ListId, [key], langvalue) VALUES (@List, 'DESTINO', 'Maestro_CRM')", db.ConnectionString,
                New SqlParameter("@List", list.Id), New SqlParameter("@Master", master.Id))
            Dim crm As New CLS_CRM(list)
            Assert.True(crm.isCRMInstalled AndAlso crm.CurrentBookisCRMList)
            Assert.Equal(master.Id, crm.GetMasterBook(list.Id).Id)
            Assert.NotNull(crm.MasterDocument)
            ' Only RazonSocial counts, and its langvalue matches the master name despite the
            ' different case. Telefono is tagged with the list book, "destino" does not match the
            ' "DESTINO" key, and Otro has no row.
            Assert.Equal({True, False, False, False}, {crm.FieldisinParentBook("RazonSocial"), crm.FieldisinParentBook("Telefono"), crm.FieldisinParentBook("destino"), crm.FieldisinParentBook("Otro")})

            Dim notAList As New CLS_CRM(master)
            ' The master book itself is not listed as a CRM list, so it has no master document and
            ' none of its fields count.
            Assert.False(notAList.CurrentBookisCRMList)
            Assert.Null(notAList.MasterDocument)
            Assert.False(notAList.FieldisinParentBook("RazonSocial"))
        End Using
    End Sub

End Class
