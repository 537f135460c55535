Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.Classes

''' <summary>
''' The document engine reads the signed-in user from [GLOBAL].gUsuario for its register, modify and
''' release stamps, so every test signs a user in first. Dispose resets that user after each test,
''' so a login never carries into the next test; the assembly runs these tests one at a time.
''' </summary>
Public Class BookDocumentTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        [GLOBAL].gUsuario = New CLS_USUARIO
    End Sub

    ''' <summary>Adds the user through the user administration and signs it in.</summary>
    Private Shared Sub SignIn(login As String)
        ' The user is created only when the login is unknown, so signing the same login in twice
        ' reuses the stored user; initials are the upper-cased login.
        If CLS_USUARIO.GetUsuaurioByLogin_(login) Is Nothing Then Call New CLS_User().Save(New CLS_UserInfo With {.Initials = login.ToUpper, .Login = login, .Name = login})
        [GLOBAL].gUsuario = CLS_USUARIO.GetUsuaurioByLogin_(login)
    End Sub

    ''' <summary>A book made by the engine whose text fields are given as name and section (E header, D detail).</summary>
    Private Shared Function NewBook(name As String, ParamArray fields As String()) As CLS_BookInfo
        Dim template As New CLS_Template With {.Description = name}
        For Each f In fields
            ' Each spec is split on the colon: "Importe:D" gives field Importe in section D, the
            ' first character after the colon. A spec without a colon throws an
            ' IndexOutOfRangeException.
            template.Fields.Add(New CLS_Template_Fields With {.FieldName = f.Split(":"c)(0), .FieldType = CLS_FIELD_TYPES.TEXTO, .SectionType = f.Split(":"c)(1)(0)})
        Next
        Dim books As New CLS_Book, changed As Boolean
        ' VerifyBookStruct returns the new book's id; GetBook reloads it so HeaderTableName and
        ' DetailTableName are filled.
        Return books.GetBook(books.VerifyBookStruct(New CLS_BookInfo With {.Name = name}, template, changed))
    End Function

    ''' <summary>A new document of a Cliente (header) / Importe (detail) book, not saved yet.</summary>
    Private Shared Function NewDocument(book As CLS_BookInfo, client As String, ParamArray amounts As String()) As CLS_Book_Document
        ' The book must have a Cliente header field and an Importe detail field; the document gets
        ' one header row and one detail row per amount.
        Dim doc As New CLS_Book_Document(book)
        Dim header = doc.dtEnc.NewRow
        header("Cliente") = client
        doc.dtEnc.Rows.Add(header)
        For Each amount In amounts
            Dim row = doc.dtDet.NewRow
            row("Importe") = amount
            doc.dtDet.Rows.Add(row)
        Next
        Return doc
    End Function

    Private Shared Function Rows(db As TestDatabase, table As String) As DataRow()
        ' Ordering by ID returns rows in insertion order, which the positional asserts rely on.
        Return SqlHelper.ExecuteDatatable("SELECT * FROM " & table & " ORDER BY ID", db.ConnectionString).Rows.Cast(Of DataRow).ToArray
    End Function

    Private Shared Function LastLogMessage(db As TestDatabase) As String
        ' The newest log row has the highest ID, so this reads the last message written.
        Return CStr(SqlHelper.ExecuteScalar("SELECT Message FROM Bitacora ORDER BY ID DESC LIMIT 1", db.ConnectionString))
    End Function

    <Fact>
    Public Sub SaveNumbersAndStampsANewDocumentThenStampsItsChanges()
        Using db As New TestDatabase
            SignIn("ana")
            Dim book = NewBook("Ventas", "Cliente:E", "Importe:D")
            Dim doc = NewDocument(book, "ACME", "10", "20")
            ' ParentBook ends up in the header's NU_TEMPLATE column, as the next assert checks.
            doc.ParentBook = 7
            ' Save returns the document number; the first document of a book gets 1.
            Assert.Equal(1, doc.Save())
            Dim header = Rows(db, book.HeaderTableName).Single
            Assert.Equal({1, book.Id, 0, 7, 1, doc.HDRId}, {header("nu_doc_enc"), header("cve_libro"), header("estado"), header("NU_TEMPLATE"), header("STAT_REC"), header("ID")}.Select(Function(v) CInt(v)))
            Assert.Equal("ana", header("FC_USER_REGISTER"))
            Assert.IsType(Of Date)(header("FE_REGISTER"))
            For Each det In Rows(db, book.DetailTableName)
                ' Each detail row carries the header's ID as cve_doc, the same document number,
                ' the book id and status 1.
                Assert.Equal({doc.HDRId, 1, book.Id, 1}, {det("cve_doc"), det("nu_doc_enc"), det("cve_libro"), det("status")}.Select(Function(v) CInt(v)))
                Assert.Equal("ana", det("FC_USER_REGISTER"))
            Next
            ' Saving once writes exactly one IDRELACIONAL row tying the book, the number and the
            ' header ID together.
            Dim relation = Rows(db, "IDRELACIONAL").Single
            Assert.Equal({book.Id, 1, doc.HDRId}, {relation("cve_libro"), relation("nu_doc_enc"), relation("cve_doc")}.Select(Function(v) CInt(v)))
            Assert.Equal("Guardar Documento eBook [Ventas] No. [1]", LastLogMessage(db))

            ' Saved again: an existing document gets the modified stamps, an edited detail row too, an added one only the register stamps.
            doc.dtEnc.Rows(0)("Cliente") = "ACME SA"
            doc.dtDet.Rows(0)("Importe") = "15"
            ' A blank detail row added to an existing document.
            doc.dtDet.Rows.Add(doc.dtDet.NewRow)
            ' Saving an existing document keeps its number, 1.
            Assert.Equal(1, doc.Save())
            header = Rows(db, book.HeaderTableName).Single
            Assert.Equal({"ACME SA", "ana", "0"}, {header("Cliente"), header("FC_USER_LAST_MODIFIED"), header("ID_USUARIO_LIBERA")})
            Assert.IsType(Of Date)(header("FE_LAST_MODIFIED"))
            Dim details = Rows(db, book.DetailTableName)
            Assert.Equal({"15", "20", Nothing}, details.Select(Function(r) If(IsDBNull(r("Importe")), Nothing, r("Importe"))))
            ' Only the edited first row gets FE_LAST_MODIFIED; the untouched 20 row and the added
            ' row do not.
            Assert.Equal({True, False, False}, details.Select(Function(r) TypeOf r("FE_LAST_MODIFIED") Is Date))
            ' The added row inherits the document's number 1.
            Assert.Equal({1, 1, 1}, details.Select(Function(r) CInt(r("nu_doc_enc"))))
            Assert.Single(Rows(db, "IDRELACIONAL"))
            ' The next new document of the book gets number 2.
            Assert.Equal(2, NewDocument(book, "Beta").Save())
        End Using
    End Sub

    <Fact>
    Public Sub SetNumDoctoLoadsTheDocumentThroughTheFiltersOfEachTable()
        Using db As New TestDatabase
            SignIn("ana")
            Dim book = NewBook("Ventas", "Cliente:E", "Importe:D")
            NewDocument(book, "ACME", "10", "20").Save()
            NewDocument(book, "Beta", "30").Save()
            Dim doc As New CLS_Book_Document(book)
            ' Loads document 1: its single header and both detail rows.
            doc.SetNumDocto(1)
            Assert.Equal("ACME", doc.dtEnc.Rows.Cast(Of DataRow).Single()("Cliente"))
            Assert.Equal(2, doc.dtDet.Rows.Count)
            doc.SetNumDocto(1, "Cliente = 'Beta'")
            ' The header filter excludes ACME's header but leaves its two details, so the two
            ' filters work independently.
            Assert.Equal({0, 2}, {doc.dtEnc.Rows.Count, doc.dtDet.Rows.Count})
            doc.SetNumDocto(1, "Cliente = 'ACME'", "Importe = '20'")
            ' Both filters now match: the ACME header and the single 20 detail.
            Assert.Equal({1, 1}, {doc.dtEnc.Rows.Count, doc.dtDet.Rows.Count})
            ' The header-only overload leaves the detail filter in place.
            doc.SetNumDocto(2, Nothing)
            ' Document 2's only detail is 30, which the kept Importe = '20' filter excludes.
            Assert.Equal({1, 0}, {doc.dtEnc.Rows.Count, doc.dtDet.Rows.Count})
        End Using
    End Sub

    <Fact>
    Public Sub UpdateWritesHeaderAndDetailAndReturnsTheDetailCount()
        Using db As New TestDatabase
            SignIn("ana")
            Dim book = NewBook("Ventas", "Cliente:E", "Importe:D")
            NewDocument(book, "ACME", "10", "20").Save()
            Dim doc As New CLS_Book_Document(book)
            doc.SetNumDocto(1)
            doc.dtEnc.Rows(0)("Cliente") = "ACME SA"
            doc.dtDet.Rows(1)("Importe") = "25"
            ' Returns 1 here, with one of the two detail rows changed.
            Assert.Equal(1, doc.Update())
            Assert.Equal("ACME SA", Rows(db, book.HeaderTableName).Single()("Cliente"))
            Assert.Equal({"10", "25"}, Rows(db, book.DetailTableName).Select(Function(r) r("Importe")))
        End Using
    End Sub

    <Fact>
    Public Sub DeleteNegatesTheNumbersStampsTheReleaseAndLogsIt()
        Using db As New TestDatabase
            SignIn("ana")
            Dim book = NewBook("Ventas", "Cliente:E", "Importe:D")
            NewDocument(book, "ACME", "10", "20").Save()
            Dim doc As New CLS_Book_Document(book)
            doc.SetNumDocto(1)
            ' Returns 2 for a document with one header and two detail rows.
            Assert.Equal(2, doc.Delete())
            Dim header = Rows(db, book.HeaderTableName).Single
            ' The header and both details all have their number set to -1 rather than being
            ' removed.
            Assert.Equal({-1, -1, -1}, Rows(db, book.HeaderTableName).Concat(Rows(db, book.DetailTableName)).Select(Function(r) CInt(r("nu_doc_enc"))))
            ' The releasing user column holds the login of the user who deleted.
            Assert.Equal("ana", header("ID_USUARIO_LIBERA"))
            Assert.True(Rows(db, book.HeaderTableName).Concat(Rows(db, book.DetailTableName)).All(Function(r) TypeOf r("fe_libera") Is Date))
            Assert.Equal("Eliminación Documento eBook [1]", LastLogMessage(db))
            ' A second delete leaves the negated rows as they are.
            Assert.Equal(0, doc.Delete())
            Assert.Equal(-1, CInt(Rows(db, book.HeaderTableName).Single()("nu_doc_enc")))
        End Using
    End Sub

    <Fact>
    Public Sub ImportDocumentTakesAnotherBooksDocumentAsANewOne()
        Using db As New TestDatabase
            SignIn("ana")
            Dim quotes = NewBook("Cotizaciones", "Cliente:E", "Vigencia:E", "Importe:D")
            NewDocument(quotes, "ACME", "10", "20").Save()
            Dim sales = NewBook("Ventas", "Cliente:E", "Importe:D")
            NewDocument(sales, "Beta").Save()
            Dim doc As New CLS_Book_Document(sales)
            doc.SetNumDocto(1)
            ' The quote's header replaces the loaded one with an empty number, so the next Save
            ' creates a new document instead of overwriting Beta's number 1.
            doc.ImportDocument(quotes.Id, 1)
            Assert.True(IsDBNull(doc.dtEnc.Rows.Cast(Of DataRow).Single()("nu_doc_enc")))
            ' The imported document becomes number 2 in Ventas.
            Assert.Equal(2, doc.Save())
            Assert.Equal({"Beta", "ACME"}, Rows(db, sales.HeaderTableName).Select(Function(r) r("Cliente")))
            Assert.Equal({"10", "20"}, Rows(db, sales.DetailTableName).Select(Function(r) r("Importe")))
            ' Both imported details are tied to the new header ID and number 2.
            Assert.True(Rows(db, sales.DetailTableName).All(Function(r) CInt(r("nu_doc_enc")) = 2 AndAlso CInt(r("cve_doc")) = doc.HDRId))
        End Using
    End Sub

    <Fact>
    Public Sub CopyAndMoveWriteTheCommonColumnsIntoANewDocumentOfTheOtherBook()
        Using db As New TestDatabase
            SignIn("ana")
            Dim sales = NewBook("Ventas", "Cliente:E", "Vendedor:E", "Importe:D")
            Dim source = NewDocument(sales, "ACME", "10", "20")
            source.dtEnc.Rows(0)("Vendedor") = "Luis"
            source.Save()
            Dim archive = NewBook("Archivo", "Cliente:E", "Nota:E", "Importe:D", "Cantidad:D")
            ' Returns the new document's number in the archive book, 1 here.
            Assert.Equal(1, source.CopyDocumentTo(archive.Id))
            Dim copied = Rows(db, archive.HeaderTableName).Single
            ' Nota has no source column and stays null; Vendedor has no target column and is not
            ' copied.
            Assert.Equal({"ACME", Nothing}, {copied("Cliente"), If(IsDBNull(copied("Nota")), Nothing, copied("Nota"))})
            Assert.Equal({"10", "20"}, Rows(db, archive.DetailTableName).Select(Function(r) r("Importe")))
            Assert.Equal(archive.Id, CInt(copied("cve_libro")))
            ' Copying leaves the source document numbered 1.
            Assert.Equal(1, CInt(Rows(db, sales.HeaderTableName).Single()("nu_doc_enc")))

            ' Moving creates document 2 in the archive and negates the source's number, as Delete
            ' does.
            Assert.Equal(2, source.MoveDocumentTo(archive.Id))
            Assert.Equal(2, Rows(db, archive.HeaderTableName).Length)
            Assert.Equal(-1, CInt(Rows(db, sales.HeaderTableName).Single()("nu_doc_enc")))
        End Using
    End Sub

    <Fact>
    Public Sub ADocumentIsUsedWhileALiveDocumentHoldsItsKeyThroughAHelp()
        Using db As New TestDatabase
            SignIn("ana")
            Dim countries = NewBook("Paises", "Cliente:E", "Importe:D")
            NewDocument(countries, "MX").Save()
            NewDocument(countries, "AR").Save()
            ' The help lists the countries book's header table keyed on Cliente, whose values are
            ' MX and AR.
            Dim helpId = New CLS_HELP().Save(New CLS_TabEstInfo With {.Description = "AyudaPaises", .TableName = countries.HeaderTableName, .Field1 = "Cliente"})
            Dim template As New CLS_Template
            template.Fields.Add(New CLS_Template_Fields With {.FieldName = "Cliente", .FieldType = CLS_FIELD_TYPES.TEXTO, .SectionType = "E"c})
            ' The Clientes book has a detail field Pais looked up through that help.
            template.Fields.Add(New CLS_Template_Fields With {.FieldName = "Pais", .FieldType = CLS_FIELD_TYPES.TEXTO, .SectionType = "D"c, .HelpId = helpId})
            Dim changed As Boolean
            Dim clients = New CLS_Book().GetBook(New CLS_Book().VerifyBookStruct(New CLS_BookInfo With {.Name = "Clientes"}, template, changed))
            Dim client As New CLS_Book_Document(clients)
            client.dtEnc.Rows.Add(client.dtEnc.NewRow)
            client.dtDet.Rows.Add(client.dtDet.NewRow)
            client.dtDet.Rows(0)("Pais") = "MX"
            client.Save()

            Dim country As New CLS_Book_Document(countries)
            country.SetNumDocto(1)
            ' Document 1 holds MX, which the client detail references; document 2, AR, is not
            ' referenced.
            Assert.True(country.DocumentisUsedbyAnother())
            country.SetNumDocto(2)
            Assert.False(country.DocumentisUsedbyAnother())
            ' A deleted document is not looked for.
            country.SetNumDocto(1)
            country.Delete()
            Assert.False(country.DocumentisUsedbyAnother())
        End Using
    End Sub

    <Fact>
    Public Sub OnlyTheRegisteringUserOrOneWithThePermissionMayModify()
        Using db As New TestDatabase
            SignIn("ana")
            Dim book = NewBook("Ventas", "Cliente:E", "Importe:D")
            NewDocument(book, "ACME").Save()
            Dim doc As New CLS_Book_Document(book)
            doc.SetNumDocto(1)
            ' The user who registered the document may modify it.
            Assert.Equal(1, doc.ValidateDocumentforModification())
            SignIn("luis")
            doc = New CLS_Book_Document(book)
            doc.SetNumDocto(1)
            ' Another user without the permission gets 0.
            Assert.Equal(0, doc.ValidateDocumentforModification())
            doc.UserInfo.Permisos(eFuncion.Modificar) = True
            ' Granting Modificar on that user's permissions is enough to get 1.
            Assert.Equal(1, doc.ValidateDocumentforModification())
        End Using
    End Sub

    <Fact>
    Public Sub BindingFillsTheFieldsThatFollowTheKeyFromTheHelpsMasterRow()
        Using db As New TestDatabase
            SignIn("ana")
            Dim countries = NewBook("Paises", "Clave:E", "Nombre:E", "Capital:E")
            For Each c In {({"MX", "México", "CDMX"}), ({"AR", "Argentina", "Buenos Aires"})}
                Dim doc As New CLS_Book_Document(countries)
                Dim row = doc.dtEnc.NewRow
                row("Clave") = c(0) : row("Nombre") = c(1) : row("Capital") = c(2)
                doc.dtEnc.Rows.Add(row)
                doc.Save()
            Next
            Dim helps As New CLS_HELP
            ' Three helps: two over the countries header table, keyed by Clave and by document
            ' number, and one over another table.
            Dim byKey = helps.Save(New CLS_TabEstInfo With {.Description = "Paises", .TableName = countries.HeaderTableName, .Field1 = "Clave"})
            Dim byNumber = helps.Save(New CLS_TabEstInfo With {.Description = "PaisesNum", .TableName = countries.HeaderTableName, .Field1 = "nu_doc_enc"})
            Dim other = helps.Save(New CLS_TabEstInfo With {.Description = "Otra", .TableName = "OTRA", .Field1 = "Clave"})
            ' The key sits at TabIndex 1, so only fields after it are candidates for filling.
            Dim key As New CLS_Template_Fields With {.FieldName = "Pais", .isKeyField = True, .BindingTable = byKey, .BindingField = "Clave", .TabIndex = 1}
            Dim fields As New CLS_Template_Field_Collection
            ' TabIndex 0 comes before the key and is left out even though it uses the same help.
            fields.Add(New CLS_Template_Fields With {.FieldName = "Antes", .BindingTable = byKey, .BindingField = "Nombre", .TabIndex = 0})
            fields.Add(key)
            fields.Add(New CLS_Template_Fields With {.FieldName = "NombrePais", .BindingTable = byKey, .BindingField = "Nombre", .TabIndex = 2})
            ' Bound to a different help, so it is left out even though it comes after the key.
            fields.Add(New CLS_Template_Fields With {.FieldName = "Ajeno", .BindingTable = other, .BindingField = "Nombre", .TabIndex = 3})
            fields.Add(New CLS_Template_Fields With {.FieldName = "CapitalPais", .BindingTable = byKey, .BindingField = "Capital", .TabIndex = 4})
            Dim Pairs = Function(t As DataTable) t.Rows.Cast(Of DataRow).Select(Function(r) r("NameofCol") & "=" & r("RealField")).ToArray

            ' Only NombrePais and CapitalPais come back, and the lower-case key mx still finds the
            ' MX row.
            Assert.Equal({"NombrePais=México", "CapitalPais=CDMX"}, Pairs(CLS_Book_Document.Binding(fields, key, "mx", Nothing)))
            ' A V4 key on a help keyed by the document number looks the master row up by number.
            Dim numberKey As New CLS_Template_Fields With {.FieldName = "Pais", .FieldType = "V4", .HelpId = byNumber, .isKeyField = True, .BindingTable = byNumber, .BindingField = "nu_doc_enc", .TabIndex = 1}
            ' The key value MX is not used; document number 2 selects Argentina.
            Assert.Equal({"NombrePais=Argentina", "CapitalPais=Buenos Aires"}, Pairs(CLS_Book_Document.Binding(fields, numberKey, "MX", 2)))
            Dim argentina As New CLS_Book_Document(countries)
            argentina.SetNumDocto(2)
            argentina.Delete()
            ' Once AR's document is deleted and numbered -1, no master row is found and the table
            ' is empty.
            Assert.Empty(Pairs(CLS_Book_Document.Binding(fields, key, "AR", Nothing)))
            key.isKeyField = False
            ' A field that is not a key gives Nothing instead of a table.
            Assert.Null(CLS_Book_Document.Binding(fields, key, "MX", Nothing))
        End Using
    End Sub

    <Fact>
    Public Sub MissingTablesDocumentsAndDestinationAreReported()
        Using db As New TestDatabase
            SignIn("ana")
            Dim sales = NewBook("Ventas", "Cliente:E", "Importe:D")
            Dim doc = NewDocument(sales, "ACME", "10")
            doc.Save()
            ' Runs an action that must throw a plain Exception and returns its message.
            Dim Message = Function(action As Action) Assert.Throws(Of Exception)(action).Message

            Assert.Equal("Error al actualizar el documento: El Documento a Copiar NO tiene definido el Libro de Destino ", Message(Sub() doc.MoveDocumentTo(0)))
            ' The failed move does not negate the source document.
            Assert.Equal(1, CInt(Rows(db, sales.HeaderTableName).Single()("nu_doc_enc")))
            ' A document that was never saved or loaded has no header to copy.
            Assert.Equal("Error al actualizar el documento: Documento a IMPORTAR, no tiene definido el Encabezado de Documentos", Message(Sub() Call New CLS_Book_Document(sales).CopyDocumentTo(sales.Id)))
            Dim target As New CLS_Book_Document(sales)
            ' Document 99 does not exist in the source book.
            Assert.Equal("Error al actualizar el documento:  Documento a IMPORTAR, no tiene definido el Encabezado de Documentos", Message(Sub() target.ImportDocument(sales.Id, 99)))
            target.dtDet = Nothing
            Assert.Equal("Error al actualizar el documento:  El eBook Actual NO tiene configurado Detalles de Documentos", Message(Sub() target.ImportDocument(sales.Id, 1)))
            target.dtEnc = Nothing
            ' With both tables missing, the header message is the one raised, so the header is
            ' checked before the detail.
            Assert.Equal("Error al actualizar el documento:  El eBook Actual NO tiene configurado Encabezado de Documentos", Message(Sub() target.ImportDocument(sales.Id, 1)))
            ' A deleted document cannot be saved again.
            doc.Delete()
            ' After Delete, saving the same document is refused.
            Assert.Equal("Error al actualizar el documento: La configuración del  eBook, NO permite realizar registros.", Message(Sub() doc.Save()))
        End Using
    End Sub

End Class
