Imports System.Reflection
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer

''' <summary>
''' Checks the header layouts that internal book classes declare through their shared
''' GetTemplateFieldStruct and getBookName methods. The classes are found by reflection rather than
''' listed by hand.
''' </summary>
Public Class BookLayoutTests

    ''' <summary>
    ''' Finds every type in the assembly of CLS_InternalBook that derives from it and has a
    ''' getBookName method. Each yields a one-element row holding the class name, the row shape that
    ''' xUnit MemberData expects.
    ''' </summary>
    Public Shared ReadOnly Iterator Property LayoutBooks As IEnumerable(Of Object())
        Get
            For Each t In GetType(CLS_InternalBook).Assembly.GetTypes().Where(Function(x) x.IsSubclassOf(GetType(CLS_InternalBook)) AndAlso x.GetMethod("getBookName") IsNot Nothing)
                Yield New Object() {t.Name}
            Next
        End Get
    End Property

    <Fact>
    Public Sub EveryHrIndicatorAndCopyBookHasALayout()
        Dim names = LayoutBooks.Select(Function(o) CStr(o(0))).ToList
        ' The expected count is 59 in total. Adding or removing a qualifying class changes the
        ' count and fails here until this sum is updated.
        Assert.Equal(43 + 7 + 3 + 6, names.Count)
        Assert.Contains("CLS_RH_Materia", names)
        Assert.Contains("CLS_IND_HIST_EMBUDO", names)
        Assert.Contains(CLS_RH_FORMACION_ACADEMICA.GetTemplateFieldStruct().Cast(Of CLS_Template_Fields), Function(f) f.Description = "Promedio" AndAlso f.FieldName = "Promedio")
    End Sub

    <Theory, MemberData(NameOf(LayoutBooks))>
    Public Sub LayoutGivesNamedHeaderFieldsAndTheBookName(className As String)
        Dim t = GetType(CLS_InternalBook).Assembly.GetTypes().Single(Function(x) x.Name = className)
        Dim fields = CType(t.GetMethod("GetTemplateFieldStruct").Invoke(Nothing, Nothing), CLS_Template_Field_Collection)
        Dim bookName = CStr(t.GetMethod("getBookName").Invoke(Nothing, Nothing))
        Assert.False(String.IsNullOrEmpty(bookName))
        Assert.Equal(bookName, CStr(t.GetProperty("BookName").GetValue(Activator.CreateInstance(t))))
        Assert.True(fields.Count > 0)
        ' Comparing the count of distinct names with the total count means no two fields of one
        ' layout may share a name.
        Assert.Equal(fields.Count, fields.Cast(Of CLS_Template_Fields).Select(Function(f) f.FieldName).Distinct.Count)
        For Each f As CLS_Template_Fields In fields
            Assert.False(String.IsNullOrWhiteSpace(f.FieldName))
            Assert.False(String.IsNullOrEmpty(f.FieldType))
            ' Every field must be in header section E. Because each field is checked, a layout
            ' with any field in another section fails.
            Assert.Equal("E"c, f.SectionType)
        Next
        Assert.True(fields(0).isMandatory)
    End Sub

    <Fact>
    Public Sub HistAcademicoLaysOutItsFourFieldsInOneColumn()
        Dim fields = CLS_RH_HIST_ACADEMICO.GetTemplateFieldStruct()
        Assert.Equal("RH_HistAcad_Sist", CLS_RH_HIST_ACADEMICO.getBookName())
        Assert.Equal({"Nombre", "Apellido", "Fecha", "Dependencia"}, fields.Cast(Of CLS_Template_Fields).Select(Function(f) f.FieldName).ToArray)
        For i = 0 To 3
            Assert.Equal(5, fields(i).Coord_X)
            ' Fields stack in one column 20 units apart. For i = 0 to 3, Y is 5, 25, 45, 65 while
            ' X stays 5, and TabIndex steps by 4 as 0, 4, 8, 12.
            Assert.Equal(5 + 20 * i, fields(i).Coord_Y)
            Assert.Equal(4 * i, fields(i).TabIndex)
            Assert.True(fields(i).isMandatory)
        Next
        Assert.Equal(Constantes.TipoCampo.FechaHora, fields(2).FieldType)
        Assert.Equal("Nombre", fields(0).Description)
    End Sub

    <Fact>
    Public Sub IndicatorAndCopyBooksCarryTheirTypes()
        Dim llamadas = CLS_IND_LLAMADAS.GetTemplateFieldStruct()
        Assert.Equal("IND_LLAMADAS", CLS_IND_LLAMADAS.getBookName())
        ' FieldType is text: the Texto enum value taken as an integer, then converted to a string.
        Assert.Equal(CStr(CInt(FieldTypeEnum.Texto)), llamadas(0).FieldType)
        Dim hist = CLS_IND_CONF_HIST01.GetTemplateFieldStruct()
        Assert.Equal("No_de_Envio", hist(0).FieldName)
        Assert.Equal(CLS_Template_Fields.TipoCaracter, hist(0).FieldType)
        Assert.Equal(50, hist(0).Length)
    End Sub

End Class
