Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects

Namespace eBook.BusinessLayer

    ''' <summary>
    ''' One field of a book template: its column, its place on the form and its behaviour.
    ''' </summary>
    Public Class CLS_Template_Fields

        Public Const TipoCaracter As String = CLS_FIELD_TYPES.TEXTO
        Public Const TipoMemo As String = "MEMO"
        Public Const TipoDropDownList As String = "LISTA"

        ''' <summary>Section codes as CLS_SECTION_TYPES writes them.</summary>
        Public Class eSectionType
            Public Const eHeader As Char = "E"c
            Public Const eDetail As Char = "D"c
        End Class

        Public Enum eFieldsType
            eString
            eText
            eBoolean
            eFile
        End Enum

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
            Id = Field.Id_Dato01
            TemplateId = Field.Cve_Doc
            FieldName = Field.Nombre
            Description = Field.Dato_Gen
            FieldType = Field.Tipo_Campo
            SectionType = Field.Tipo_Sec
            TabIndex = Field.Idx_Tab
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
            isKeyField = Field.Campo_Llave
            BaseField = Field.Campo_Base
            IsEmail = Field.Es_Email
            PageIndex = Field.Pagina
            Documentation = Field.Documentacion
        End Sub

        ''' <summary>An extended field.</summary>
        Public Sub New(Field As CLS_TemplateFieldInfo)
            Id = Field.Id
            TemplateId = Field.TemplateId
            FieldName = Field.FieldName
            Description = Field.Description
            FieldType = String.Format("T{0}T", enumTypeScripts.TS_ScriptsExtended.ToString)
            SectionType = Field.SectionType
            TabIndex = Field.TabIndex
        End Sub

        ''' <summary>A numeric field.</summary>
        Public Sub New(Field As CLS_Doc_Num03)
            Id = Field.Id_Num
            TemplateId = Field.Cve_Doc
            FieldName = Field.Nombre
            Description = Field.Dato_Num
            FieldType = String.Format("T{0}T", enumTypeTemplateField.TTF_ReadNumber.ToString)
            SectionType = Field.Tipo_Sec
            TabIndex = Field.Idx_Tab
        End Sub

        ''' <summary>The field's identity and layout as one array.</summary>
        Public Function GetClassArray() As Object
            Return New Object() {Id, FieldName, Description, FieldType, SectionType, TabIndex, Coord_X, Coord_Y, Length, isMandatory, Read_Only}
        End Function

    End Class

    Public Enum eFieldPageIndex
        Page1
    End Enum

    Public Enum eFieldView
        EList
    End Enum

End Namespace
