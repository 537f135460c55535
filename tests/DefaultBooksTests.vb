Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.DefaultBooks.BookDeAyudas
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports DAL = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

''' <summary>
''' Default books: the foreign-trade (CCE) lookup books, the yearly Sinfonía books and the invoice
''' master's data origins.
''' </summary>
Public Class DefaultBooksTests

    ''' <summary>
    ''' Reads a book's header rows by book name through CLS_BookDataset. The tests use it to check
    ''' what the seeding wrote to the tables, not what the lookup classes report about themselves.
    ''' </summary>
    Private Shared Function Rows(bookName As String) As DataRow()
        Return New CLS_BookDataset(bookName).HeaderTable.Rows.Cast(Of DataRow).ToArray
    End Function

    <Fact>
    Public Sub CceLookupBooksAreCreatedSeededOnceAndGetTheirHelp()
        Using db As New TestDatabase
            Dim books As New CLS_Book, changed As Boolean
            ' Pairs each lookup book with the row count its FillHelpBook should leave: three for
            ' ccePais and four for each of the others. The keys are typed Object, so the loop
            ' below calls their members late-bound.
            Dim seeded As New Dictionary(Of Object, Integer) From {{New cceCodigosPostales, 4}, {New cceColonias, 4}, {New cceEstado, 4},
                {New cceLocalidades, 4}, {New cceMunicipio, 4}, {New ccePais, 3}}
            For Each pair In seeded
                Dim cceBook As Object = pair.Key
                ' Before the book structure exists, GetorCreateHelp returns 0 and creates no help.
                Assert.Equal(0, cceBook.GetorCreateHelp())
                ' The book is registered from its own structure; its id must then resolve from its
                ' m_BookName.
                Dim id = books.VerifyBookStruct(cceBook.GetBookStructure("CCE"), changed)
                Assert.Equal(id, books.GetId(cceBook.m_BookName))
                ' FillHelpBook is called twice, and the row count must not double, so seeding
                ' skips rows that are already present.
                cceBook.FillHelpBook()
                cceBook.FillHelpBook()
                Assert.Equal(pair.Value, Rows(cceBook.m_BookName).Length)
                Dim helpId As Integer = cceBook.GetorCreateHelp()
                Dim help = New CLS_HELP().GetHelp(helpId)
                ' The help's code is the fixed prefix followed by the book id, and the help points
                ' at the book's header table.
                Assert.Equal({"{00000000}" & id, books.GetBook(id).HeaderTableName}, {help.Code, help.TableName})
                ' Calling GetorCreateHelp again returns the existing help id instead of adding a
                ' second help.
                Assert.Equal(helpId, cceBook.GetorCreateHelp())
            Next
            Assert.True(New cceCodigosPostales().BookIsCreated())
            Assert.Equal("Jalisco", Rows(cce.getEstado).Single(Function(r) CStr(r(cce.getCodigo)) = "JAL")(cce.getDescripcionCampo))
            ' From index 14 on, the first postal-code row holds the four seeded values in column
            ' order.
            Assert.Equal({"01000", "DIF", "010", "01"}, Rows("Codigos_Postales")(0).ItemArray.Skip(14).Select(Function(v) CStr(v)))
            Dim colonia = Rows("Colonias").Single(Function(r) CStr(r("Código Postal")) = "44100")
            ' Each seeded row carries its own book's id in cve_libro, so the value read back from
            ' the Colonias book must equal that book's id.
            Assert.Equal({"Guadalajara Centro", CStr(books.GetId("Colonias"))}, {CStr(colonia("Descripción")), CStr(colonia("cve_libro"))})
            ' Six helps remain after all the repeated calls, one for each lookup book.
            Assert.Equal(6, New CLS_HELP().FindBy(New CLS_TabEstInfo).Count)
        End Using
    End Sub

    <Fact>
    Public Sub CceLookupBooksWithoutTheirBookDoNothing()
        Using db As New TestDatabase
            ' No lookup book tables exist here. BookIsCreated is False, and the FillHelpBook calls
            ' return without throwing and without creating any help.
            Assert.False(New cceCodigosPostales().BookIsCreated())
            Call New cceColonias().FillHelpBook()
            Call New ccePais().FillHelpBook()
            Assert.Empty(New CLS_HELP().FindBy(New CLS_TabEstInfo))
        End Using
    End Sub

    <Fact>
    Public Sub YearlySinfoniaBooksAreMadeFromTheInvoicesTemplate()
        Using db As New TestDatabase
            Dim sinf As New CLS_sinfEF_BAL
            sinf.Create_sinfEF_BooksPHR("EMP")
            ' Until a Facturas book exists to copy from, Create_sinfEF_BooksPHR creates no yearly
            ' book.
            Assert.Equal(0, New CLS_Book().GetId("PHR_EMP_" & Now.Year))

            Dim template As New CLS_Template With {.Description = "Facturas"}
            template.Fields.Add(New CLS_Template_Fields With {.FieldName = "UUID", .FieldType = CLS_FIELD_TYPES.TEXTO, .SectionType = "E"c, .Length = 40})
            Dim changed As Boolean
            ' Registers the invoices book with a template that has a UUID header field; the yearly
            ' books must reuse this template.
            Call New CLS_Book().VerifyBookStruct(New CLS_BookInfo With {.Name = Facturas.BookName}, template, changed)
            sinf.Create_sinfEF_BooksPHR("EMP")
            ' The call is made twice, and the result must still hold each yearly book only once.
            sinf.Create_sinfEF_BooksPHR("EMP")

            Dim made = New DAL.CLS_Conf_Bloq().SimpleHelp_FindBy(New CLS_BookInfo).Where(Function(b) b.Name.StartsWith("PHR_")).ToList
            ' Expects nine names: for the previous, current and next year, a base book plus
            ' _Facturas and _DatosAduana variants, shaped PHR_EMP_<year>_Facturas.
            Dim expected = From y In {Now.Year - 1, Now.Year, Now.Year + 1} From t In {"", "_Facturas", "_DatosAduana"} Select "PHR_EMP_" & y & t
            Assert.Equal(expected.OrderBy(Function(n) n), made.Select(Function(b) b.Name).OrderBy(Function(n) n))
            ' Every yearly book shares the invoices template id, and each one's header table has
            ' the UUID column.
            Assert.All(made, Sub(b)
                                 Assert.Equal(template.Id, b.TemplateId)
                                 Assert.True(DAL.Functions.getTableSchema(b.HeaderTableName).Columns.Contains("UUID"))
                             End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub InvoiceDataOriginsAreKnownWhateverTheirCase()
        ' The three name checks use lower, mixed and upper case, and all of them match.
        Assert.True(CLS_gMaestraInfo.OrigenDatos.Exist("proveedores"))
        Assert.True(CLS_gMaestraInfo.OrigenDatos.Exist("Clientes"))
        Assert.True(CLS_gMaestraInfo.OrigenDatos.Exist("RECIBOS DE NÓMINA"))
        Assert.False(CLS_gMaestraInfo.OrigenDatos.Exist("Empleados"))
        ' A Nothing name is not reported as unknown; Exist throws NullReferenceException instead.
        Assert.Throws(Of NullReferenceException)(Function() CLS_gMaestraInfo.OrigenDatos.Exist(Nothing))
    End Sub

End Class
