' Holds the IND_META_ANUAL book template: the logical name and six field definitions rebuilt on
' each call. getBookName serves callers without an instance, BookName those with one; both read
' the same constant. GetTemplateFieldStruct places four fields at Coord_X 5 and two at Coord_X
' 305, adding them in TabIndex order 4, 8, 12, 16, 32, 36. Errors are printed with the book prefix
' and rethrown.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Namespace eBook.BusinessLayer
Public Class CLS_IND_META_ANUAL

    Inherits CLS_InternalBook
    '<summary>
    'Nombre logico del libro
    '</summary>
    Public Const m_BookName As String = "IND_META_ANUAL" 'nombre logico del libro.

    Public Shared Function getBookName() As String
        Return m_BookName
    End Function


    '<summary>
    'Propiedades del libro
    '</summary>
    Public ReadOnly Property BookName() As String
        Get
            Return m_BookName
        End Get
    End Property

    '<summary>
    'Retorna un arreglo de objetos CLS_Template_Fields que especifica los campos de la
    'planatilla del libro
    '</summary>
    Public Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection
        Dim _toReturn As CLS_Template_Field_Collection = Nothing
        Dim oField As CLS_Template_Fields = Nothing
        Try
            ' The first field sits at Coord_Y 25 with TabIndex 4, so numbering in this book starts
            ' at 4 rather than 0.
            _toReturn = New CLS_Template_Field_Collection()


            oField = New CLS_Template_Fields()
            With oField
                .Coord_X = 5
                .Coord_Y = 25
                .Description = "Archivo Soporte"
                .FieldName = "COD_ARCHIVO"
                .FieldType = FieldTypeEnum.Texto
                ' COD_ARCHIVO, GDE_NOM_DOC and TIPO_DOC are mandatory; JERARQUIA and the two
                ' fields at Coord_X 305 are optional.
                .isMandatory = True
                .Length = 50
                .Letter = String.Empty
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 4
            End With
            _toReturn.Add(oField)

            oField = New CLS_Template_Fields()
            With oField
                .Coord_X = 5
                .Coord_Y = 45
                .Description = "Nombre"
                .FieldName = "GDE_NOM_DOC"
                ' GDE_NOM_DOC and TIPO_DOC are TextHelp fields of length 250, against 50 for the
                ' Texto field above.
                .FieldType = FieldTypeEnum.TextHelp
                .isMandatory = True
                .Length = 250
                .Letter = String.Empty
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 8
            End With
            _toReturn.Add(oField)

            oField = New CLS_Template_Fields()
            With oField
                .Coord_X = 5
                .Coord_Y = 65
                .Description = "Tipo Documento"
                .FieldName = "TIPO_DOC"
                .FieldType = FieldTypeEnum.TextHelp
                .isMandatory = True
                .Length = 250
                .Letter = String.Empty
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 12
            End With
            _toReturn.Add(oField)

            oField = New CLS_Template_Fields()
            With oField
                .Coord_X = 5
                .Coord_Y = 85
                .Description = "Cargo Jerarquico"
                .FieldName = "JERARQUIA"
                .FieldType = FieldTypeEnum.TextHelp
                .isMandatory = False
                .Length = 250
                .Letter = String.Empty
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 16
            End With
            _toReturn.Add(oField)

            oField = New CLS_Template_Fields()
            With oField
                ' The second column starts at Coord_Y 45, not 5, and TabIndex jumps from 16 to 32,
                ' so tabbing finishes the first column before reaching these two.
                .Coord_X = 305
                .Coord_Y = 45
                .Description = "FEC_MODI"
                .FieldName = "FEC_MODI"
                ' FEC_MODI and USU_MODI are RadioButton fields, so they carry a Letter ("N" here,
                ' "S" below) and reuse their field name as Description.
                .FieldType = FieldTypeEnum.RadioButton
                .isMandatory = False
                .Length = 50
                .Letter = "N"
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 32
            End With
            _toReturn.Add(oField)

            oField = New CLS_Template_Fields()
            With oField
                .Coord_X = 305
                .Coord_Y = 65
                .Description = "USU_MODI"
                .FieldName = "USU_MODI"
                .FieldType = FieldTypeEnum.RadioButton
                .isMandatory = False
                .Length = 50
                .Letter = "S"
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 36
            End With
            _toReturn.Add(oField)


        Catch ex As System.Exception
            ' Prints the failure with this book's prefix and rethrows the same exception.
            Console.WriteLine("CLS_INDMETAANUAL " & ex.Message)
            Throw ex
        End Try
        Return _toReturn
    End Function
End Class
End Namespace
