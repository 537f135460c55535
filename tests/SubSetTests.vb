Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks

Public Class SubSetTests

    <Fact>
    Public Sub SubSetIsSavedFoundAndDeletedWithItsProcesses()
        Using db As New TestDatabase
            Dim subsets As New CLS_SubSet
            Dim info As New CLS_SubsetInfo With {.Code = "VENTAS", .Title = "Ventas", .SourceType = CLS_SubsetInfo.eSubSetSourceType.Book, .SourceId = 4,
                .Processes = New List(Of CLS_SubsetProcessInfo) From {New CLS_SubsetProcessInfo With {.ProcessId = 7}, New CLS_SubsetProcessInfo With {.ProcessId = 8}}}
            Dim id = subsets.Save(info)
            Assert.True(id > 0)
            Assert.Equal({7, 8}, subsets.GetSubsetProcessList(id).Select(Function(p) p.ProcessId))
            ' The lowercase code "ventas" still finds the subset stored as "VENTAS".
            info = subsets.GetSubSetConfiguration("ventas")
            Assert.Equal(id, info.Id)
            info.Title = String.Empty
            info.Processes = New List(Of CLS_SubsetProcessInfo)
            ' A save that fails validation, here because the title is empty, leaves the stored
            ' processes unchanged, as the count of 2 below shows.
            Assert.Throws(Of Exception)(Function() subsets.Save(info))
            Assert.Equal(2, subsets.GetSubsetProcessList(id).Count)
            info.Title = "Ventas del mes"
            info.Processes = New List(Of CLS_SubsetProcessInfo)
            ' Saving again keeps the same Id, and an empty process list removes the stored
            ' processes.
            Assert.Equal(id, subsets.Save(info))
            Assert.Empty(subsets.GetSubsetProcessList(id))
            Assert.Equal("Ventas del mes", subsets.GetSubSetConfiguration(id).Title)
            Assert.Single(subsets.FindBy(New CLS_SubsetInfo With {.SourceId = 4}))
            Assert.Equal(1, subsets.GetSimpleHelpTable().Rows.Count)
            ' The parameter options map the caption "Nombre" to the SubSet_Name field.
            Assert.Equal("SubSet_Name", subsets.GetParameterOptions()("Nombre"))
            subsets.Delete(id)
            ' FindBy with empty criteria matches every subset, so an empty result shows the delete
            ' removed it.
            Assert.Empty(subsets.FindBy(New CLS_SubsetInfo))
        End Using
    End Sub

    <Fact>
    Public Sub SaveNamesTheFirstMissingPart()
        Dim subsets As New CLS_SubSet
        ' Validation refuses Nothing outright with its own message.
        Assert.Equal("No se Puede Validar un objeto NORMA NULO", Assert.Throws(Of Exception)(Function() subsets.ConfigurationIsValid(Nothing)).Message)
        ' Each case leaves out exactly one of code, source or title, so each message names the
        ' part that is missing. A SourceId left at 0 counts as no source.
        Assert.Equal("No puede estar sin el codigo de Subset", Assert.Throws(Of Exception)(Function() subsets.Save(New CLS_SubsetInfo With {.SourceId = 1, .Title = "t"})).Message)
        Assert.Equal("Debe seleccionar una fuente", Assert.Throws(Of Exception)(Function() subsets.Save(New CLS_SubsetInfo With {.Code = "c", .Title = "t"})).Message)
        Assert.Equal("Debe Digitar titulo del SubSet", Assert.Throws(Of Exception)(Function() subsets.Save(New CLS_SubsetInfo With {.Code = "c", .SourceId = 1})).Message)
    End Sub

    <Fact>
    Public Sub SourceIdsComeFromBooksReportsAndViews()
        Using db As New TestDatabase
            Dim template As New CLS_Template With {.Description = "Pedidos"}
            template.Fields.Add(New CLS_Template_Fields With {.FieldName = "Cliente", .FieldType = CLS_FIELD_TYPES.TEXTO, .SectionType = "E"c})
            Dim changed As Boolean
            ' Creates the book from the one-field template, then a report and a view on that book,
            ' so each source type has a named row to find.
            Dim bookId = New CLS_Book().VerifyBookStruct(New CLS_BookInfo With {.Name = "Pedidos"}, template, changed)
            Dim reportId = New CLS_ReportBAL().Save(New CLS_ReportInfo With {.Name = "Cartera", .Description = "Cartera", .SQLStatement = "SELECT 1", .ReportType = CLS_ReportInfo.eReportType.Standard}, New List(Of CLS_ReportQuestionInfo))
            Dim viewId = New CLS_View With {.Description = "Vista pedidos", .BookId = bookId}.Save()
            Dim subsets As New CLS_SubSet
            Assert.Equal(bookId, subsets.GetSourceId_BySourceTypeSourceName(CLS_SubsetInfo.eSubSetSourceType.Book, "Pedidos"))
            Assert.Equal(reportId, subsets.GetSourceId_BySourceTypeSourceName(CLS_SubsetInfo.eSubSetSourceType.Report, "Cartera"))
            Assert.Equal(viewId, subsets.GetSourceId_BySourceTypeSourceName(CLS_SubsetInfo.eSubSetSourceType.view, "Vista pedidos"))
            ' The None type resolves to 0, even though a book named Pedidos exists.
            Assert.Equal(0, subsets.GetSourceId_BySourceTypeSourceName(CLS_SubsetInfo.eSubSetSourceType.None, "Pedidos"))
        End Using
    End Sub

End Class

Public Class CrmBaseReportsTests

    <Fact>
    Public Sub BaseReportsAndTheirQuestionsAreCreatedOnce()
        Using db As New TestDatabase
            Dim created As Boolean
            Dim passwords As New InternalBooks.CLS_PasswordsTable
            ' Creates the internal passwords book before the base reports are verified.
            CLS_InternalBook_StructVerification.VerifyBookStruct(passwords.BookName, passwords.BookDescription, passwords.GetTemplateFieldStruct(), passwords.Version, passwords.FixedHeaderTable, created)
            Assert.True(CRM.BusinessLayer.CLS_BasicReportsBAL.VerifyBaseReports())
            Dim reports = CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM CONF_REPORTES", db.ConnectionString))
            Dim questions = CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM ReportQuestions", db.ConnectionString))
            ' The first verification creates seven base reports and at least one question.
            Assert.Equal(7, reports)
            Assert.True(questions > 0)
            Assert.Equal(0, CRM.BusinessLayer.CLS_BasicReportsBAL.VerifyPendingActivitiesReport())
            ' Verifying again adds no reports or questions, as the unchanged counts below confirm.
            Assert.True(CRM.BusinessLayer.CLS_BasicReportsBAL.VerifyBaseReports())
            Assert.Equal(reports, CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM CONF_REPORTES", db.ConnectionString)))
            Assert.Equal(questions, CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM ReportQuestions", db.ConnectionString)))
            ' Runs each stored report statement against the test database, so any statement that
            ' fails makes the test fail.
            For Each statement As DataRow In SqlHelper.ExecuteDatatable("SELECT SentenciaSql FROM CONF_REPORTES", db.ConnectionString).Rows
                SqlHelper.ExecuteDatatable(CStr(statement(0)), db.ConnectionString)
            Next
        End Using
    End Sub

End Class
