Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports DAL = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

Public Class EbookCoreTests

    ''' <summary>
    ''' Builds a template field whose Description repeats its name. The section defaults to "E",
    ''' which lands in the header table, and the length defaults to 0.
    ''' </summary>
    Private Shared Function Field(name As String, type As String, Optional section As Char = "E"c, Optional length As Integer = 0) As CLS_Template_Fields
        Return New CLS_Template_Fields With {.FieldName = name, .Description = name, .FieldType = type, .SectionType = section, .Length = length}
    End Function

    ''' <summary>
    ''' Spreads fields over both sections and over several field kinds. Cliente, Fecha and Folio are
    ''' header fields; Importe and Guion are detail fields. The template's fields are therefore
    ''' stored across more than one field table.
    ''' </summary>
    Private Shared Function SalesTemplate() As CLS_Template
        Dim template As New CLS_Template With {.Description = "Ventas", .Version = "1.0"}
        template.Fields.Add(Field("Cliente", CLS_FIELD_TYPES.TEXTO, length:=50))
        template.Fields.Add(Field("Fecha", CLS_FIELD_TYPES.FECHA))
        template.Fields.Add(Field("Folio", "TTTF_ReadNumberT"))
        template.Fields.Add(Field("Importe", CLS_FIELD_TYPES.NUMERO, "D"c))
        template.Fields.Add(Field("Guion", "TTS_ScriptsExtendedT", "D"c))
        Return template
    End Function

    ''' <summary>
    ''' Sorts the field names so that assertions do not depend on the order in which fields were
    ''' stored or read back.
    ''' </summary>
    Private Shared Function Names(fields As CLS_Template_Field_Collection) As String()
        Return fields.Cast(Of CLS_Template_Fields).Select(Function(f) f.FieldName).OrderBy(Function(n) n).ToArray
    End Function

    ''' <summary>
    ''' Runs a scalar COUNT directly against the test database, bypassing the engine, so the tests
    ''' see the raw table contents.
    ''' </summary>
    Private Shared Function Count(db As TestDatabase, sql As String) As Integer
        Return CInt(SqlHelper.ExecuteScalar(sql, db.ConnectionString))
    End Function

    <Fact>
    Public Sub CreateABook()
        Using db As New TestDatabase
            Dim books As New CLS_Book, changed As Boolean
            Dim template = SalesTemplate()
            ' VerifyBookStruct saves the book record and the template, builds the tables, sets
            ' changed through its ByRef argument and returns the new book id.
            Dim id = books.VerifyBookStruct(New CLS_BookInfo With {.Name = "Ventas", .Description = "Libro de ventas"}, template, changed)
            Assert.True(changed)
            Assert.Equal(id, books.GetId("Ventas"))
            Dim book = books.GetBook(id)
            ' Table names are derived from the id: a book with id 5 gets HEADER5 and DETAIL5.
            Assert.Equal({"Ventas", "Libro de ventas", "HEADER" & id, "DETAIL" & id}, {book.Name, book.Description, book.HeaderTableName, book.DetailTableName})
            Assert.Equal(template.Id, book.TemplateId)
            Assert.Equal(id, books.GetBook("Ventas").Id)
            Assert.Equal({"Cliente", "Fecha", "Folio", "Guion", "Importe"}, Names(CLS_Template_Field_Collection.getTemplateFields(template.Id)))
            ' Fields are filed by kind. The three plain fields (Cliente, Fecha, Importe) go to
            ' DOC_GRL01, the read-number field goes to DOC_NUM03 and the script field goes to
            ' DOC_CVE02.
            Assert.Equal({3, 1, 1}, {Count(db, "SELECT COUNT(*) FROM DOC_GRL01"), Count(db, "SELECT COUNT(*) FROM DOC_NUM03"), Count(db, "SELECT COUNT(*) FROM DOC_CVE02")})
            Dim header = DAL.Functions.getTableSchema(book.HeaderTableName), detail = DAL.Functions.getTableSchema(book.DetailTableName)
            Assert.Equal(GetType(Date), header.Columns("Fecha").DataType)
            ' Beside its E fields, the header table carries the nu_doc_enc key column. Beside its
            ' D fields, the detail table carries cve_doc. A D field never appears in the header
            ' table.
            Assert.True(header.Columns.Contains("Cliente") AndAlso header.Columns.Contains("Folio") AndAlso header.Columns.Contains(DAL.eBOOKFields.nu_doc_enc))
            Assert.False(header.Columns.Contains("Importe"))
            Assert.True(detail.Columns.Contains("Importe") AndAlso detail.Columns.Contains("Guion") AndAlso detail.Columns.Contains(DAL.eBOOKFields.cve_doc))

            ' Inserts a row before the template changes, so the test can check that altering the
            ' table keeps existing data.
            SqlHelper.ExecuteNonQuery("INSERT INTO " & book.HeaderTableName & " (nu_doc_enc, Cliente) VALUES (1, 'ACME')", db.ConnectionString)
            Dim version2 = SalesTemplate()
            version2.Version = "2.0"
            version2.Fields(0).Length = 80
            version2.Fields.Add(Field("Notas", CLS_Template_Fields.TipoMemo))
            ' The second version differs in its version number, a longer Cliente (80) and a new
            ' memo field. The book id stays the same and a change is reported.
            Assert.Equal(id, books.VerifyBookStruct(books.GetBook(id), version2, changed))
            Assert.True(changed)
            ' The unsaved version2 takes on the stored template's id, so the existing template is
            ' updated rather than a second one saved.
            Assert.Equal(template.Id, version2.Id)
            Assert.Equal("2.0", New CLS_Template(template.Id).Version)
            Dim fields = CLS_Template_Field_Collection.getTemplateFields(template.Id)
            Assert.Equal({"Cliente", "Fecha", "Folio", "Guion", "Importe", "Notas"}, Names(fields))
            Assert.Equal(80, fields.GetField("Cliente", "E"c).Length)
            Assert.True(DAL.Functions.getTableSchema(book.HeaderTableName).Columns.Contains("Notas"))
            ' Widening Cliente and adding Notas leaves the earlier ACME row intact and readable.
            Assert.Equal("ACME", SqlHelper.ExecuteScalar("SELECT Cliente FROM " & book.HeaderTableName & " WHERE nu_doc_enc = 1", db.ConnectionString))

            ' Verifying against the first template again reports no change, even though its
            ' version is older, Cliente is shorter and Notas is missing.
            books.VerifyBookStruct(books.GetBook(id), SalesTemplate(), changed)
            Assert.False(changed)
            ' Across all three verifications there is still only one book record and one template
            ' row.
            Assert.Equal({1, 1}, {Count(db, "SELECT COUNT(*) FROM CONF_BLOQ"), Count(db, "SELECT COUNT(*) FROM TEMPLATES")})
        End Using
    End Sub

    <Fact>
    Public Sub TemplateKeepsFieldsApartBySectionAndKind()
        Using db As New TestDatabase
            Dim template As New CLS_Template With {.Description = "Pedidos"}
            template.Fields.Add(Field("Nombre", CLS_FIELD_TYPES.TEXTO))
            ' Two fields with the same name but different sections are stored as separate fields.
            template.Fields.Add(Field("Nombre", CLS_FIELD_TYPES.TEXTO, "D"c))
            ' A field with no SectionType is read back among the E (header) fields.
            template.Fields.Add(New CLS_Template_Fields With {.FieldName = "Sin seccion", .FieldType = CLS_FIELD_TYPES.TEXTO})
            template.Save()
            Assert.Equal({"Nombre", "Sin seccion"}, Names(CLS_Template_Field_Collection.getTemplateFields(template.Id, "E", db.ConnectionString)))
            Assert.Equal({"Nombre"}, Names(CLS_Template_Field_Collection.getTemplateFields(template.Id, "D", db.ConnectionString)))
            ' A field that changes kind is added to the table of its new kind, not written over another row.
            template.Fields(0).FieldType = "TTTF_ReadNumberT"
            ' Saves the template after Nombre's kind has changed.
            template.Save()
            Assert.Equal(1, Count(db, "SELECT COUNT(*) FROM DOC_NUM03"))
            ' DOC_GRL01 still holds all three rows, so the field's former text row is left in
            ' place.
            Assert.Equal(3, Count(db, "SELECT COUNT(*) FROM DOC_GRL01"))
            ' Loading an id that has no template leaves Id at 0 instead of throwing.
            Assert.Equal(0, New CLS_Template(template.Id + 1).Id)
        End Using
    End Sub

    <Fact>
    Public Sub FieldsAreFoundAndRewrittenInTheirOwnTable()
        Using db As New TestDatabase
            Dim template As New CLS_Template With {.Description = "Clientes"}
            template.Fields.Add(Field("Pais", CLS_FIELD_TYPES.TEXTO))
            template.Fields.Add(Field("Guion", "TTS_ScriptsExtendedT"))
            template.Save()
            ' FindBy matches on the properties set in the example object: name, section and
            ' template.
            Dim found = CLS_Template_Fields.FindBy(New CLS_Template_Fields With {.FieldName = "Pais", .SectionType = "E"c, .TemplateId = template.Id})
            Assert.Equal(1, found.Count)
            found(0).HelpId = 9
            found(0).Save()
            Assert.Equal(9, CLS_Template_Fields.FindBy(New CLS_Template_Fields With {.HelpId = 9})(0).HelpId)
            ' A search by name alone does not find the script field; the search below finds it
            ' only once its FieldType is given.
            Assert.Equal(0, CLS_Template_Fields.FindBy(New CLS_Template_Fields With {.FieldName = "Guion"}).Count)
            Dim script = CLS_Template_Fields.FindBy(New CLS_Template_Fields With {.FieldName = "Guion", .FieldType = "TTS_ScriptsExtendedT"})(0)
            script.Description = "Guion de llamada"
            ' Saving rewrites the script field's own row. DOC_GRL01 keeps only the Pais row, and
            ' the new description is read back through the template.
            script.Save()
            Assert.Equal("Guion de llamada", New CLS_Template(template.Id).Fields.GetField("Guion", "E"c).Description)
            Assert.Equal(1, Count(db, "SELECT COUNT(*) FROM DOC_GRL01"))
        End Using
    End Sub

    <Fact>
    Public Sub SchemaColumnsBecomeTypedHeaderFields()
        Dim table As New DataTable
        table.Columns.Add("Nombre", GetType(String)).MaxLength = 40
        table.Columns.Add("Alta", GetType(Date))
        table.Columns.Add("Saldo", GetType(Decimal))
        table.Columns.Add("Activo", GetType(Boolean))
        ' The schema table from DataTableReader describes each column. GetFieldCollection maps
        ' String to TEXTO, Date to FECHA, Decimal to NUMERO and Boolean to SINO.
        Dim fields = CLS_Template_Fields.GetFieldCollection(New DataTableReader(table).GetSchemaTable())
        Assert.Equal({CLS_FIELD_TYPES.TEXTO, CLS_FIELD_TYPES.FECHA, CLS_FIELD_TYPES.NUMERO, CLS_FIELD_TYPES.SINO}, fields.Cast(Of CLS_Template_Fields).Select(Function(f) f.FieldType))
        ' A column's MaxLength becomes the field Length. The fourth column gets TabIndex 3 and
        ' section E.
        Assert.Equal(40, fields(0).Length)
        Assert.Equal(3, fields(3).TabIndex)
        Assert.Equal("E"c, fields(3).SectionType)
    End Sub

    <Fact>
    Public Sub BookRecordsNameTheirTablesAndDeletionHidesThem()
        Using db As New TestDatabase
            Dim books As New CLS_Book, changed As Boolean
            ' A workspace book supplies its own header table name instead of taking HEADER<id>.
            Dim workspace As New CLS_BookInfo With {.Name = "Consulta", .HeaderTableName = "CONS_WS_1", .IsWorkSpace = True}
            Dim id = books.VerifyBookStruct(workspace, New CLS_Template With {.TemplateType = CLS_TemplateInfo.eType.Workspace}, changed)
            ' A workspace book gets no detail table.
            Assert.Null(books.GetBook(id).DetailTableName)
            ' The table is found under a lowercase name although it was created as CONS_WS_1.
            Assert.True(SQLDisconectedSchema.TableExists("cons_ws_1", db.ConnectionString))
            Assert.Equal(id, books.GetBookId("CONS_WS_1"))
            Assert.Equal("Consulta", books.GetBookName(id))
            ' GetBookId resolves a book by its header table name. The default HEADER<id> name is
            ' not registered for this book, so it yields 0.
            Assert.Equal(0, books.GetBookId("HEADER" & id))

            ' DeleteLogic returns 1. Afterwards GetBook and GetId no longer see the book, but its
            ' table remains.
            Assert.Equal(1, books.DeleteLogic(id))
            Assert.Null(books.GetBook(id))
            Assert.Equal(0, books.GetId("Consulta"))
            Assert.True(SQLDisconectedSchema.TableExists("CONS_WS_1", db.ConnectionString))
            ' A new book with the deleted book's name gets a fresh id and the default HEADER<id>
            ' table.
            Dim other = books.VerifyBookStruct(New CLS_BookInfo With {.Name = "Consulta"}, New CLS_Template, changed)
            Assert.NotEqual(id, other)
            Assert.Equal("HEADER" & other, New DAL.CLS_MAESTRA().GetHeaderTableName("Consulta"))
        End Using
    End Sub

    <Fact>
    Public Sub HelpsAreAddedRewrittenAndFoundByDescriptionOrId()
        Using db As New TestDatabase
            Dim helps As New CLS_HELP
            Dim help As New CLS_TabEstInfo With {.Description = "AyudaPaises", .TableName = "HEADER1", .Field1 = "Clave"}
            ' Save returns the help id. Saving the same object again updates that help and returns
            ' the same id.
            Dim id = helps.Save(help)
            help.Field2 = "Nombre"
            Assert.Equal(id, helps.Save(help))
            ' The description lookup ignores case, and a Nothing description yields 0.
            Assert.Equal(id, helps.GetHelpId("ayudapaises"))
            Assert.Equal(0, helps.GetHelpId(Nothing))
            Assert.Equal("Nombre", helps.GetHelp(id).Field2)
            ' An unknown id returns an info object with empty fields, not Nothing.
            Assert.Null(helps.GetHelp(id + 1).TableName)
            Assert.Single(helps.FindBy(New CLS_TabEstInfo With {.TableName = "HEADER1"}))
        End Using
    End Sub

    <Fact>
    Public Sub DocumentRowsAreNumberedAndWrittenByState()
        Using db As New TestDatabase
            Dim book As New CLS_BookInfo With {.Name = "Notas"}
            Dim template As New CLS_Template
            template.Fields.Add(Field("Texto", CLS_FIELD_TYPES.TEXTO))
            Dim changed As Boolean
            Call New CLS_Book().VerifyBookStruct(book, template, changed)
            ' Works on the book's header rows through CLS_Book_Document, bound to the test
            ' connection.
            Dim rows As New DAL.CLS_Book_Document(book.HeaderTableName, db.ConnectionString)
            For Each value In {"uno", "dos"}
                Dim row = rows.dtDocument.NewRow
                row("Texto") = value
                rows.dtDocument.Rows.Add(row)
            Next
            ' Update(True) returns the number of rows written. It numbers new rows nu_doc_enc 1
            ' and 2 in the order they were added.
            Assert.Equal(2, rows.Update(True))
            Assert.Equal({1, 2}, rows.dtDocument.Rows.Cast(Of DataRow).Select(Function(r) CInt(r(DAL.eBOOKFields.nu_doc_enc))))
            ' PredefinedFilter is combined with Num_Doc. Document 1 holds "uno", so the filter
            ' "Texto = 'dos'" leaves no rows; document 2 matches it.
            rows.PredefinedFilter = "Texto = 'dos'"
            rows.Num_Doc = 1
            Assert.Equal(0, rows.dtDocument.Rows.Count)
            rows.Num_Doc = 2
            Dim second = rows.GetCve_Enc
            ' Renumbering an existing row to -2 is written as an update; the row keeps the ID
            ' captured above.
            rows.dtDocument.Rows(0)(DAL.eBOOKFields.nu_doc_enc) = -2
            Assert.Equal(1, rows.Update(True))
            rows.PredefinedFilter = Nothing
            rows.Num_Doc = 1
            ' One deletion plus one new row count as 2 written rows. The new row gets 3, so number
            ' 2 is not reused after that document moved to -2.
            rows.dtDocument.Rows(0).Delete()
            rows.dtDocument.Rows.Add(rows.dtDocument.NewRow)
            Assert.Equal(2, rows.Update(True))
            Assert.Equal(3, rows.dtDocument.Rows(0)(DAL.eBOOKFields.nu_doc_enc))
            Assert.Equal(second, CInt(SqlHelper.ExecuteScalar("SELECT ID FROM " & book.HeaderTableName & " WHERE nu_doc_enc = -2", db.ConnectionString)))
            ' The deleted "uno" row is gone, leaving the renumbered row and the new one.
            Assert.Equal(2, Count(db, "SELECT COUNT(*) FROM " & book.HeaderTableName))
            ' The reserved-name check ignores case.
            Assert.True(DAL.Functions.isReservedName("NU_DOC_ENC"))
            Assert.False(DAL.Functions.isReservedName("Texto"))
        End Using
    End Sub

    <Fact>
    Public Sub ADocumentIsUsedWhileAnotherBookHoldsItsKeyThroughAHelp()
        Using db As New TestDatabase
            Dim books As New CLS_Book, changed As Boolean
            Dim countries As New CLS_Template
            countries.Fields.Add(Field("Clave", CLS_FIELD_TYPES.TEXTO))
            Dim countryBook = books.GetBook(books.VerifyBookStruct(New CLS_BookInfo With {.Name = "Paises"}, countries, changed))
            ' MX is document 1 and AR is document 2 in the country book.
            SqlHelper.ExecuteNonQuery("INSERT INTO " & countryBook.HeaderTableName & " (nu_doc_enc, Clave) VALUES (1, 'MX'), (2, 'AR')", db.ConnectionString)
            Dim helpId = New CLS_HELP().Save(New CLS_TabEstInfo With {.Description = "AyudaPaises", .TableName = countryBook.HeaderTableName, .Field1 = "Clave"})
            Dim clients As New CLS_Template
            ' The client detail field Pais is linked through the help to the country header's
            ' Clave column.
            clients.Fields.Add(New CLS_Template_Fields With {.FieldName = "Pais", .FieldType = CLS_FIELD_TYPES.TEXTO, .SectionType = "D"c, .HelpId = helpId})
            Dim clientBook = books.GetBook(books.VerifyBookStruct(New CLS_BookInfo With {.Name = "Clientes"}, clients, changed))
            ' MX is held by a client row numbered 1; AR is held only by a row numbered -2.
            SqlHelper.ExecuteNonQuery("INSERT INTO " & clientBook.DetailTableName & " (nu_doc_enc, Pais) VALUES (1, 'MX'), (-2, 'AR')", db.ConnectionString)
            ' Document 1 counts as used because a client row holds its Clave through the help.
            ' Document 2 does not count, since its only holder has nu_doc_enc -2.
            Assert.True(DAL.CLS_IDRELACIONAL.DocumentisUsedinHelp(countryBook.HeaderTableName, 1))
            Assert.False(DAL.CLS_IDRELACIONAL.DocumentisUsedinHelp(countryBook.HeaderTableName, 2))

            ' The two filters are joined with AND: Clave equals "ar" and nu_doc_enc is greater
            ' than 1. Only the AR row matches, although it is stored as "AR".
            Dim filters = {New CLS_GENERAL_FILTER(CLS_GENERAL_FILTER.JoinFilterOperator.AND_, "Clave", CLS_GENERAL_FILTER.Comparators.Equal, "ar"),
                           New CLS_GENERAL_FILTER(CLS_GENERAL_FILTER.JoinFilterOperator.AND_, DAL.eBOOKFields.nu_doc_enc, CLS_GENERAL_FILTER.Comparators.Greater_Than, 1)}
            Assert.Equal("AR", DAL.Functions.GetSimpleQueryTable(Nothing, countryBook.HeaderTableName, filters).Rows.Cast(Of DataRow).Single()("Clave"))
        End Using
    End Sub

End Class
