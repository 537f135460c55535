Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.Classes

Public Class ReportsDashboardTests
    Implements IDisposable

    Private Const Sql As String = "SELECT Cuenta, Depto, Importe FROM MOVS"

    Public Sub New()
        [GLOBAL].gUsuario = New CLS_USUARIO With {.ID = 5, .Login = "ana", .Iniciales = "AN"}
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        [GLOBAL].gUsuario = New CLS_USUARIO
    End Sub

    ''' <summary>The source table of the workspace reports: accounts, sub-accounts and amounts by department.</summary>
    Private Shared Sub Movements(db As TestDatabase)
        SqlHelper.ExecuteNonQuery("CREATE TABLE MOVS (Cuenta nvarchar(10), SubCuenta nvarchar(10), Descripcion nvarchar(50), Depto nvarchar(10), Importe float, Presupuesto float, DocId int);" &
            "INSERT INTO MOVS VALUES ('4000', '01', 'Mostrador', 'A', 100, 80, 11);" &
            "INSERT INTO MOVS VALUES ('4000', '02', 'Web', 'A', 50, 70, 12);" &
            "INSERT INTO MOVS VALUES ('5000', '01', 'Sueldos', 'A', 30, 40, 13)", db.ConnectionString)
    End Sub

    Private Shared Function Count(table As String) As Integer
        Return CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM [" & table & "]", [GLOBAL].CONFIG.SystemConnectionString))
    End Function

    ''' <summary>A new workspace report over MOVS; returns the report as stored.</summary>
    Private Shared Function NewWorkspaceReport(name As String, sqlStatement As String, ParamArray questions As CLS_ReportQuestionInfo()) As CLS_ReportInfo
        Dim report As New CLS_ReportInfo With {.Name = name, .Description = name & " por cuenta", .SQLStatement = sqlStatement}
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
            Assert.Equal("CONS_WS_" & book.Id, book.HeaderTableName)
            Assert.Equal(CLS_TemplateInfo.eType.Workspace, New CLS_Template(book.TemplateId).TemplateType)
            Assert.Equal(CLS_ReportInfo.eReportType.WorkSpace, report.ReportType)
            Assert.Equal(3, Count(book.HeaderTableName))
            Assert.Equal("Cuenta", New CLS_ReportBAL().GetReportVariables(report.Id).Single.FilterName)

            Dim ws As New CLS_WorkSpace(book.Id)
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
            SqlHelper.ExecuteNonQuery("INSERT INTO MOVS VALUES ('6000', '01', 'Renta', 'B', 20, 20, 14)", db.ConnectionString)

            Dim ws As New CLS_WorkSpace(report.BookWorkSpaceId)
            ws.ReBuildTable(Sql)
            Assert.Equal({4, 4}, {Count(table), Count(table & "_AN")})
            Assert.Equal(table & "_AN", New CLS_WorkSpace(report.BookWorkSpaceId).TableName)

            report.SQLStatement = "SELECT DocId AS cve_doc, Cuenta, Depto, Importe, Presupuesto FROM MOVS"
            Assert.Equal(report.Id, ws.Save(report, Nothing, Nothing))
            Dim fields = New CLS_Template(New CLS_Book().GetBook(report.BookWorkSpaceId).TemplateId).Fields
            Assert.True(fields.Contains("Presupuesto"))
            Assert.False(fields.Contains("cve_doc"))
            Assert.Equal(4, CInt(SqlHelper.ExecuteScalar("SELECT COUNT(Presupuesto) FROM " & table, db.ConnectionString)))
        End Using
    End Sub

    <Fact>
    Public Sub WorkspaceIsListedAndDeletedWithItsBook()
        Using db As New TestDatabase
            Movements(db)
            Dim report = NewWorkspaceReport("Ventas", Sql)
            Dim ws As New CLS_WorkSpace(report.BookWorkSpaceId)
            Assert.Equal(report.BookWorkSpaceId, CInt(ws.GetSimpleHelpTable.Rows.Cast(Of DataRow).Single()("Id")))
            Dim available = CLS_WorkSpace.GetWorkSpacesAvailable.Rows.Cast(Of DataRow).Single
            Assert.Equal({report.Id, report.BookWorkSpaceId}, {CInt(available("Id")), CInt(available("BookId"))})

            Assert.True(ws.Delete(report.Id))
            Assert.Null(New CLS_ReportBAL().GetReport(report.Id))
            Assert.Null(New CLS_Book().GetBook(report.BookWorkSpaceId))
            Assert.Equal(0, ws.GetSimpleHelpTable.Rows.Count + CLS_WorkSpace.GetWorkSpacesAvailable.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub SessionInfoIsTheCurrentUsersForTheReport()
        Using db As New TestDatabase
            Dim ws As New CLS_WorkSpace With {.ReportId = 7}
            Assert.Equal(0, ws.GetSessionWorkSpaceInfo.Id)
            Call New CLS_SessionWorkSpace With {.ReportId = 7, .UserInitials = "LU", .Chain = "otro"}.Save()
            Call New CLS_SessionWorkSpace With {.ReportId = 7, .UserInitials = "AN", .Chain = "mio"}.Save()
            Assert.Equal("mio", ws.SessionWorkSpaceInfo.Chain)
        End Using
    End Sub

    <Fact>
    Public Sub WorkspaceRefusesMissingReportsBooksAndNothing()
        Using db As New TestDatabase
            Dim ws As New CLS_WorkSpace
            Assert.Equal("El Reporte con Id '99', no existe.", Assert.Throws(Of Exception)(Function() ws.Delete(99)).Message)
            Dim book = New CLS_Book().Save(New CLS_BookInfo With {.Name = "Clientes"})
            Dim report = New CLS_ReportBAL().Save(New CLS_ReportInfo With {.Name = "Suelto", .BookWorkSpaceId = book}, Nothing)
            Assert.Equal(String.Format("El Libro de WorkSpace '{0}' asociado con el Reporte '{1}', no existe.", book, report), Assert.Throws(Of Exception)(Function() ws.Delete(report)).Message)
            Assert.NotNull(New CLS_Book().GetBook(book))
            Assert.Equal("No se puede guardar un reporte nulo.", Assert.Throws(Of Exception)(Function() ws.Save(Nothing, Nothing, Sql)).Message)
        End Using
    End Sub

End Class
