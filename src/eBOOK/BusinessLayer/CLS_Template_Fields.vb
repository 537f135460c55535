Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects

Namespace eBook.BusinessLayer

    ''' <summary>
    ''' One field of a book template: its column, its place on the form and its behaviour.
    ''' </summary>
    Public Class CLS_Template_Fields

        ''' <summary>
        ''' These are compile-time constants, copied into callers when they are built; TipoCaracter
        ''' is the same string as CLS_FIELD_TYPES.TEXTO, the type GetFieldCollection gives a column
        ''' by default.
        ''' </summary>
        Public Const TipoCaracter As String = CLS_FIELD_TYPES.TEXTO
        Public Const TipoMemo As String = "MEMO"
        Public Const TipoDropDownList As String = "LISTA"

        ''' <summary>Field types of the extended (DOC_CVE02) and numeric (DOC_NUM03) fields.</summary>
        Friend Shared ReadOnly ExtendedType As String = String.Format("T{0}T", enumTypeScripts.TS_ScriptsExtended.ToString)
        ''' <summary>
        ''' Each string is "T", then the enum member's name, then "T"; for example, NumericType is
        ''' "TTTF_ReadNumberT". Kind tells the two tagged tables apart only by these exact strings.
        ''' </summary>
        Friend Shared ReadOnly NumericType As String = String.Format("T{0}T", enumTypeTemplateField.TTF_ReadNumber.ToString)

        ''' <summary>Section codes as CLS_SECTION_TYPES writes them.</summary>
        Public Class eSectionType
            ''' <summary>
            ''' SectionType holds one of these chars; ChrW(0), the Char default, means no section,
            ''' and Section writes it as Nothing.
            ''' </summary>
            Public Const eHeader As Char = "E"c
            Public Const eDetail As Char = "D"c
        End Class

        Public Enum eFieldsType
            eString
            eText
            eBoolean
            eFile
        End Enum

        ''' <summary>
        ''' A value of 0 means the field is not stored yet: Save inserts it and keeps the returned
        ''' key here, and any later Save updates that row.
        ''' </summary>
        Public Property Id As Integer
        Public Property TemplateId As Integer
        Public Property FieldName As String
        Public Property Description As String
        Public Property Documentation As String
        Public Property FieldType As String
        Public Property SectionType As Char
        Public Property TabIndex As Integer
        Public Property Coord_X As Integer
        Public Property Coord_Y As Integer
        Public Property Length As Integer
        Public Property Width As Integer
        Public Property Letter As String
        Public Property isMandatory As Boolean
        Public Property Read_Only As Boolean
        Public Property Hide As Boolean
        Public Property Multiple As Boolean
        Public Property Unique As Boolean
        Public Property IsEmail As Boolean
        Public Property isKeyField As Boolean
        Public Property isPassword As Boolean
        Public Property PasswordTable As Integer
        Public Property DefaultValue As String
        Public Property HelpId As Integer
        Public Property BindingTable As Integer
        Public Property BindingField As String
        Public Property ParentField As String
        Public Property FilterField As String
        Public Property BaseField As Integer
        Public Property PageIndex As eFieldPageIndex
        Public Property View As eFieldView
        Public Property SpecialValidation As String
        Public Property Validation As String
        Public Property WebService As String
        Public Property ActualizaChecka As Boolean
        Public Property Formula As String
        Public Property CalculationOrder As Integer
        Public Property Definitive As Boolean
        Public Property SpecialFunction As String
        Public Property AutomaticSpecialFunction As Boolean
        Public Property HourType As Boolean
        Public Property isTotalizable As Boolean
        Public Property MultiLine As Boolean

        Public Sub New()
        End Sub

        ''' <summary>A general field as the template tables hold it.</summary>
        Public Sub New(Field As CLS_DOC_GRL01)
            ' Only the properties mapped here and in ToGeneral make the round trip through the
            ' general table; others such as Formula, Validation, Unique, isPassword and View are
            ' neither read nor written by this class.
            Id = Field.Id_Dato01
            TemplateId = Field.Cve_Doc
            FieldName = Field.Nombre
            Description = Field.Dato_Gen
            FieldType = Field.Tipo_Campo
            SectionType = Field.Tipo_Sec
            TabIndex = Field.Idx_Tab
            ' Only the stored text "1" reads as True; any other value, or none, gives False, and
            ' ToGeneral writes Nothing back for False.
            Multiple = Field.Multiple = "1"
            Coord_X = Field.Coord_X
            Coord_Y = Field.Coord_Y
            Length = Field.Longitud
            Width = Field.Ancho
            Letter = Field.Letra
            isMandatory = Field.Obligatorio
            Read_Only = Field.Solo_Lectura
            Hide = Field.Oculto
            DefaultValue = Field.Valor_Def
            HelpId = Field.Id_Ayuda
            BindingTable = Field.Tabla_Ayuda
            BindingField = Field.Campo_Ayuda
            ParentField = Field.Campo_Padre
            FilterField = Field.Campo_Filtro
            isKeyField = Field.Campo_Llave
            BaseField = Field.Campo_Base
            IsEmail = Field.Es_Email
            PageIndex = Field.Pagina
            Documentation = Field.Documentacion
        End Sub

        ''' <summary>An extended field.</summary>
        Public Sub New(Field As CLS_TemplateFieldInfo)
            ' The extended table keeps only identity, section, name, description and tab order, so
            ' layout and behaviour stay at their defaults.
            Id = Field.Id
            TemplateId = Field.TemplateId
            FieldName = Field.FieldName
            Description = Field.Description
            ' Tagging the type makes Kind route the field back to the extended table in FindBy and
            ' Save.
            FieldType = ExtendedType
            SectionType = Field.SectionType
            TabIndex = Field.TabIndex
        End Sub

        ''' <summary>A numeric field.</summary>
        Public Sub New(Field As CLS_Doc_Num03)
            Id = Field.Id_Num
            TemplateId = Field.Cve_Doc
            FieldName = Field.Nombre
            Description = Field.Dato_Num
            ' As with the extended field, the tagged type is what sends later saves to the numeric
            ' table.
            FieldType = NumericType
            SectionType = Field.Tipo_Sec
            TabIndex = Field.Idx_Tab
        End Sub

        ''' <summary>
        ''' The template table that keeps the field: its type names it for the extended and numeric
        ''' fields (Nothing for a general field).
        ''' </summary>
        Friend Function Kind() As String
            ' For example, "TTTF_ReadNumberT" gives NumericType, while CLS_FIELD_TYPES.TEXTO gives
            ' Nothing, which every Select Case on Kind sends to the general table.
            Return If(FieldType = ExtendedType OrElse FieldType = NumericType, FieldType, Nothing)
        End Function

        Private Function Section() As String
            ' An unset section is written as Nothing instead of a null character; "E"c becomes
            ' "E".
            Return If(SectionType = ChrW(0), Nothing, CStr(SectionType))
        End Function

        Private Function ToGeneral() As CLS_DOC_GRL01
            ' This is the inverse of the general-field constructor; Multiple goes back to "1", or
            ' to Nothing when False.
            Return New CLS_DOC_GRL01 With {.Id_Dato01 = Id, .Cve_Doc = TemplateId, .Nombre = FieldName, .Dato_Gen = Description, .Tipo_Campo = FieldType,
                .Tipo_Sec = Section(), .Idx_Tab = TabIndex, .Multiple = If(Multiple, "1", Nothing), .Coord_X = Coord_X, .Coord_Y = Coord_Y, .Longitud = Length,
                .Ancho = Width, .Letra = Letter, .Obligatorio = isMandatory, .Solo_Lectura = Read_Only, .Oculto = Hide, .Valor_Def = DefaultValue,
                .Id_Ayuda = HelpId, .Tabla_Ayuda = BindingTable, .Campo_Ayuda = BindingField, .Campo_Llave = isKeyField, .Campo_Base = BaseField,
                .Es_Email = IsEmail, .Pagina = PageIndex, .Documentacion = Documentation, .Campo_Padre = ParentField, .Campo_Filtro = FilterField}
        End Function

        Private Function ToExtended() As CLS_TemplateFieldInfo
            ' Only these six values reach the extended table; Section turns an unset section into
            ' Nothing.
            Return New CLS_TemplateFieldInfo With {.Id = Id, .TemplateId = TemplateId, .SectionType = Section(), .FieldName = FieldName, .Description = Description, .TabIndex = TabIndex}
        End Function

        Private Function ToNumeric() As CLS_Doc_Num03
            Return New CLS_Doc_Num03 With {.Id_Num = Id, .Cve_Doc = TemplateId, .Tipo_Sec = Section(), .Nombre = FieldName, .Dato_Num = Description, .Idx_Tab = TabIndex}
        End Function

        ''' <summary>
        ''' Fields of the table the filter's type names (the general fields by default) that match
        ''' every property the filter sets.
        ''' </summary>
        Public Shared Function FindBy(ByVal Filter As CLS_Template_Fields) As CLS_Template_Field_Collection
            ' Filter.Kind picks the table: ExtendedType or NumericType searches that table, and
            ' any other type, including Nothing, searches the general one. Each row found is
            ' wrapped by the matching constructor, so every result has the same Kind as the
            ' filter.
            Dim result As New CLS_Template_Field_Collection
            Select Case Filter.Kind
                Case ExtendedType
                    For Each field As CLS_TemplateFieldInfo In New CLS_DOC_CVE02().FindBy(Filter.ToExtended)
                        result.Add(New CLS_Template_Fields(field))
                    Next
                Case NumericType
                    For Each field As CLS_Doc_Num03 In CLS_Doc_Num03.FindBy(Filter.ToNumeric)
                        result.Add(New CLS_Template_Fields(field))
                    Next
                Case Else
                    For Each field As CLS_DOC_GRL01 In CLS_DOC_GRL01.FindBy(Filter.ToGeneral)
                        result.Add(New CLS_Template_Fields(field))
                    Next
            End Select
            Return result
        End Function

        ''' <summary>Adds the field to its template when its Id is 0, else rewrites it; returns its Id.</summary>
        Public Function Save(Optional ByVal ConnectionString As String = Nothing) As Integer
            ' Only Nothing selects the system connection string; any other string is used as
            ' given.
            If ConnectionString Is Nothing Then ConnectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            ' The table is chosen from FieldType at save time. CLS_Template.Save sets Id to 0 when
            ' the stored field with the same name and section has another Kind, so the field is
            ' inserted into its new table instead.
            Select Case Kind()
                Case ExtendedType
                    Dim fields As New CLS_DOC_CVE02 With {.ConnectionString = ConnectionString}
                    ' The insert returns the new key, which is kept in Id so that the next Save
                    ' updates the row instead of adding another.
                    If Id > 0 Then fields.Update(ToExtended) Else Id = fields.Insert(ToExtended)
                Case NumericType
                    ' ToNumeric builds a new row object on each call, filled from the current
                    ' properties, including Id.
                    If Id > 0 Then ToNumeric.Update(ConnectionString) Else Id = ToNumeric.Insert(ConnectionString)
                Case Else
                    If Id > 0 Then ToGeneral.Update(ConnectionString) Else Id = ToGeneral.Insert(ConnectionString)
            End Select
            Return Id
        End Function

        ''' <summary>
        ''' Header fields for the columns a schema table describes (a row per column with ColumnName,
        ''' ColumnSize and DataType), typed after each column's data type.
        ''' </summary>
        Public Shared Function GetFieldCollection(ByVal SchemaTable As DataTable) As CLS_Template_Field_Collection
            ' The shape matches the schema table that DbDataReader.GetSchemaTable returns.
            Dim result As New CLS_Template_Field_Collection
            For Each column As DataRow In SchemaTable.Rows
                Dim columnType As String = CLS_FIELD_TYPES.TEXTO
                ' The DataType cell holds a System.Type, and its TypeCode picks the field type;
                ' any code not listed keeps the text type.
                Select Case Type.GetTypeCode(CType(column("DataType"), Type))
                    Case TypeCode.DateTime : columnType = CLS_FIELD_TYPES.FECHA
                    Case TypeCode.Boolean : columnType = CLS_FIELD_TYPES.SINO
                    ' This range covers the integer codes, Single, Double and Decimal, which lie
                    ' between SByte and Decimal in TypeCode. An Int32 column becomes NUMERO, while
                    ' Char, which lies below SByte, and Guid, which has TypeCode.Object, stay
                    ' text.
                    Case TypeCode.SByte To TypeCode.Decimal : columnType = CLS_FIELD_TYPES.NUMERO
                End Select
                ' TabIndex is the count before the add, so the fields are numbered 0, 1, 2 in
                ' schema row order. A DBNull ColumnSize gives Length 0, and the column name serves
                ' as both FieldName and Description.
                result.Add(New CLS_Template_Fields With {.FieldName = column("ColumnName"), .Description = column("ColumnName"), .FieldType = columnType,
                    .SectionType = CLS_SECTION_TYPES.HEADER, .TabIndex = result.Count, .Length = If(IsDBNull(column("ColumnSize")), 0, column("ColumnSize"))})
            Next
            Return result
        End Function

        ''' <summary>The field's identity and layout as one array.</summary>
        Public Function GetClassArray() As Object
            ' The element order is fixed, from Id at index 0 to Read_Only at index 10, and any
            ' reader by position depends on it; the array is returned typed as Object, so callers
            ' cast it to Object().
            Return New Object() {Id, FieldName, Description, FieldType, SectionType, TabIndex, Coord_X, Coord_Y, Length, isMandatory, Read_Only}
        End Function

    End Class

    ''' <summary>
    ''' Page1 is 0, the value PageIndex has until it is assigned.
    ''' </summary>
    Public Enum eFieldPageIndex
        Page1
    End Enum

    ''' <summary>
    ''' No code in this file assigns View, so it keeps EList, the enum's 0 value.
    ''' </summary>
    Public Enum eFieldView
        EList
    End Enum

End Namespace
