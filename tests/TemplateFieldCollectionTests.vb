Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects

''' <summary>
''' Tests the template field collection's lookups, filters and sorting, and its loading from the
''' template tables.
''' </summary>
Public Class TemplateFieldCollectionTests

    ''' <summary>
    ''' Fields default to section "E" and tab index 0.
    ''' </summary>
    Private Shared Function Field(name As String, Optional section As Char = "E"c, Optional tab As Integer = 0) As CLS_Template_Fields
        Return New CLS_Template_Fields With {.FieldName = name, .SectionType = section, .TabIndex = tab}
    End Function

    <Fact>
    Public Sub FindsFieldsByTrimmedCaseInsensitiveNameAndBySection()
        Dim c As New CLS_Template_Field_Collection
        c.Add(Field("Nombre"))
        ' The same name in another section is a separate field.
        c.Add(Field("Nombre", "D"c))
        Assert.Same(c(1), c.Item(1))
        ' Contains trims the name and ignores case.
        Assert.True(c.Contains(" NOMBRE "))
        Assert.False(c.Contains("Apellido"))
        ' GetField matches both the name, trimmed and case-insensitive, and the section. An
        ' unknown section gives Nothing.
        Assert.Same(c(1), c.GetField("nombre ", "D"c))
        Assert.Null(c.GetField("Nombre", "X"c))
    End Sub

    <Fact>
    Public Sub PageAndEmailViewsAreNothingOnlyWhenEmpty()
        Dim c As New CLS_Template_Field_Collection
        Assert.Null(c.GetEmailFields())
        ' An empty collection gives Nothing for both views rather than an empty collection.
        Assert.Null(c.GetPageFields(0))
        c.Add(Field("A"))
        Dim mail = Field("Correo")
        mail.IsEmail = True
        mail.PageIndex = 1
        c.Add(mail)
        Assert.Same(mail, c.GetEmailFields().Cast(Of CLS_Template_Fields).Single)
        Assert.Same(mail, c.GetPageFields(1).Cast(Of CLS_Template_Fields).Single)
        ' On a non-empty collection, a page with no fields gives an empty view, not Nothing.
        Assert.Equal(0, c.GetPageFields(2).Count)
    End Sub

    <Fact>
    Public Sub PlusJoinsBothOrHandsBackTheNonEmptySide()
        Dim a As New CLS_Template_Field_Collection, b As New CLS_Template_Field_Collection
        a.Add(Field("A"))
        ' When one side is empty, the other operand itself is returned, not a copy.
        Assert.Same(a, a + b)
        Assert.Same(a, b + a)
        b.Add(Field("A"))
        ' With both sides non-empty, the result holds both fields, even with the same name.
        Assert.Equal(2, (a + b).Count)
    End Sub

    <Fact>
    Public Sub SortsByTabAndFiltersBaseAndMandatoryFields()
        Dim c As New CLS_Template_Field_Collection
        c.Add(Field("C", tab:=3))
        c.Add(Field("A", tab:=1))
        c.Add(Field("B", tab:=2))
        ' Fields are ordered by ascending TabIndex, whatever their insertion order.
        Assert.Equal({"A", "B", "C"}, CLS_Template_Field_Collection.SortFieldsByTabIndex(c).Cast(Of CLS_Template_Fields).Select(Function(f) f.FieldName))
        ' Nothing is returned when no field qualifies, and the sort also returns Nothing for an
        ' empty collection.
        Assert.Null(CLS_Template_Field_Collection.getBaseFields(c))
        Assert.Null(CLS_Template_Field_Collection.getMadatoryFields(c))
        Assert.Null(CLS_Template_Field_Collection.SortFieldsByTabIndex(New CLS_Template_Field_Collection))
        Dim twins As New CLS_Template_Field_Collection From {Field("A", tab:=1), Field("A", tab:=1)}
        ' Fields with equal tab indexes are both kept.
        Assert.Equal(2, CLS_Template_Field_Collection.SortFieldsByTabIndex(twins).Cast(Of CLS_Template_Fields).Distinct.Count)
        c(0).BaseField = 2
        c(2).BaseField = 1
        c(1).isMandatory = True
        ' Both fields with a non-zero BaseField are returned, B before C, and A, with BaseField 0,
        ' is left out.
        Assert.Equal({"B", "C"}, CLS_Template_Field_Collection.getBaseFields(c).Cast(Of CLS_Template_Fields).Select(Function(f) f.FieldName))
        Assert.Equal("A", CLS_Template_Field_Collection.getMadatoryFields(c)(0).FieldName)
    End Sub

    Private Shared Sub StoreTemplate(db As TestDatabase)
        ' Template 7 header field: a date of length 10, mandatory, with Multiple "1".
        Dim g1 As New CLS_DOC_GRL01 With {.Cve_Doc = 7, .Tipo_Sec = "E", .Nombre = "Fecha", .Dato_Gen = "Fecha", .F_Obs = "1"c, .Idx_Tab = 0, .Multiple = "1", .Tipo_Campo = CLS_FIELD_TYPES.FECHA, .Longitud = 10, .Obligatorio = True}
        g1.Insert(db.ConnectionString)
        Call New CLS_DOC_GRL01 With {.Cve_Doc = 7, .Tipo_Sec = "D", .Nombre = "Perfil", .Dato_Gen = "Perfil", .F_Obs = "2"c, .Idx_Tab = 4}.Insert(db.ConnectionString)
        ' This field belongs to template 8, so loads for template 7 never include it.
        Call New CLS_DOC_GRL01 With {.Cve_Doc = 8, .Tipo_Sec = "E", .Nombre = "Otro"}.Insert(db.ConnectionString)
        Dim cve As New CLS_DOC_CVE02 With {.ConnectionString = db.ConnectionString}
        cve.Insert(New CLS_TemplateFieldInfo With {.TemplateId = 7, .SectionType = "E", .FieldName = "Script", .Description = "Guion", .TabIndex = 8})
        ' "FECHA" repeats the general field's name in different case.
        cve.Insert(New CLS_TemplateFieldInfo With {.TemplateId = 7, .SectionType = "E", .FieldName = "FECHA", .Description = "repetido", .TabIndex = 9})
        Call New CLS_Doc_Num03 With {.Cve_Doc = 7, .Tipo_Sec = "E", .Nombre = "Folio", .Dato_Num = "Folio", .Idx_Tab = 12}.Insert(db.ConnectionString)
    End Sub

    <Fact>
    Public Sub LoadsGeneralExtendedAndNumericFieldsMergedByName()
        Using db As New TestDatabase
            StoreTemplate(db)
            Dim all = CLS_Template_Field_Collection.getTemplateFields(db.ConnectionString, 7)
            ' The merged load drops "FECHA" because it matches "Fecha" without regard to case. The
            ' order is general, then extended, then numeric fields.
            Assert.Equal({"Fecha", "Perfil", "Script", "Folio"}, all.Cast(Of CLS_Template_Fields).Select(Function(f) f.FieldName))
            Assert.Equal(CLS_FIELD_TYPES.FECHA, all(0).FieldType)
            Assert.True(all(0).isMandatory AndAlso all(0).Multiple)
            Assert.Equal(10, all(0).Length)
            Assert.Equal("D"c, all(1).SectionType)
            Assert.Equal("TTS_ScriptsExtendedT", all(2).FieldType)
            ' The overload without a connection string finds the same four fields.
            Assert.Equal(4, CLS_Template_Field_Collection.getTemplateFields(7).Count)
            Assert.Equal({"Perfil"}, CLS_Template_Field_Collection.getTemplateFields(7, "D").Cast(Of CLS_Template_Fields).Select(Function(f) f.FieldName))
            ' Section "E" gives Fecha, Script and Folio.
            Assert.Equal(3, CLS_Template_Field_Collection.getTemplateFields(7, "E", db.ConnectionString).Count)
        End Using
    End Sub

    <Fact>
    Public Sub SimpleHelpLoadKeepsEveryFieldAndMapsItsType()
        Using db As New TestDatabase
            StoreTemplate(db)
            Dim all = CLS_Template_Field_Collection.getTemplateFields_SimpleHelp(db.ConnectionString, 7)
            ' This load keeps the duplicate "FECHA" and maps each source to a type name.
            Assert.Equal({"Fecha", "Perfil", "Script", "FECHA", "Folio"}, all.Cast(Of CLS_Template_Fields).Select(Function(f) f.FieldName))
            Assert.Equal({"DateTime", "TDE_Perfil", "TTS_ScriptsExtendedT", "TTS_ScriptsExtendedT", "TTTF_ReadNumberT"}, all.Cast(Of CLS_Template_Fields).Select(Function(f) f.FieldType))
            Assert.True(all(0).Multiple)
            Assert.Equal(5, CLS_Template_Field_Collection.getTemplateFields_SimpleHelp(7).Count)
            Assert.Equal("Perfil", CLS_Template_Field_Collection.getTemplateFields_SimpleHelp(7, "D")(0).FieldName)
            ' Section "E" now gives four fields, duplicate included.
            Assert.Equal(4, CLS_Template_Field_Collection.getTemplateFields_SimpleHelp(7, "E", db.ConnectionString).Count)
        End Using
    End Sub

    <Fact>
    Public Sub LoadErrorsComeBackWrapped()
        ' Opening a file that does not exist fails, and the error is wrapped with the method name
        ' as a prefix.
        Dim ex = Assert.Throws(Of Exception)(Function() CLS_Template_Field_Collection.getTemplateFields("Data Source=" & Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".db"), 1))
        Assert.StartsWith("getTemplateFields(SystemConnectionString):", ex.Message)
    End Sub

End Class
