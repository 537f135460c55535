' Describes the template for the book named RH_Apoyo_Sist, a constant that differs from the class
' name. getBookName and BookName return that constant without and with an instance.
' GetTemplateFieldStruct builds six fields in one column at Coord_X 5, Coord_Y from 5 to 105 in
' steps of 20, and TabIndex from 0 to 20 in steps of 4, added in that order. Any failure is
' printed and rethrown.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Namespace eBook.BusinessLayer
Public Class CLS_RH_APOYO_CAMPUS

    Inherits CLS_InternalBook
    '<summary>
    'Nombre logico del libro
    '</summary>
    Public Const m_BookName As String = "RH_Apoyo_Sist" 'nombre logico del libro.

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
            _toReturn = New CLS_Template_Field_Collection()
            oField = New CLS_Template_Fields()
            With oField
                .Coord_X = 5
                .Coord_Y = 5
                .Description = "Detalle Archivo"
                .FieldName = "DetalleArchivo"
                .FieldType = FieldTypeEnum.Texto
                ' The first three fields are mandatory Texto fields; the last three are optional.
                .isMandatory = True
                .Length = 50
                .Letter = String.Empty
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 0
            End With
            _toReturn.Add(oField)

            oField = New CLS_Template_Fields()
            With oField
                .Coord_X = 5
                .Coord_Y = 25
                .Description = "Cod Archivo"
                ' The field labelled "Cod Archivo" is stored under cod_libro, the same column name
                ' that CLS_RELATED_FILE passes to GetFileAttach.
                .FieldName = "cod_libro"
                .FieldType = FieldTypeEnum.Texto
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
                ' Here GDE_NOM_DOC is Texto with length 50, where IND_LLAMADAS and IND_META_ANUAL
                ' make it TextHelp with 250.
                .FieldType = FieldTypeEnum.Texto
                .isMandatory = True
                .Length = 50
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
                .Description = "Tipo de Documento"
                .FieldName = "TipoDocumento"
                ' TipoDocumento and JERARQUIA use TextArea, and every field in this book keeps
                ' Length 50.
                .FieldType = FieldTypeEnum.TextArea
                .isMandatory = False
                .Length = 50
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
                .FieldType = FieldTypeEnum.TextArea
                .isMandatory = False
                .Length = 50
                .Letter = String.Empty
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 16
            End With
            _toReturn.Add(oField)

            oField = New CLS_Template_Fields()
            With oField
                .Coord_X = 5
                .Coord_Y = 105
                .Description = "Oculto"
                .FieldName = "OCULTO"
                ' OCULTO is the only RadioButton and the only field with a Letter, "N".
                .FieldType = FieldTypeEnum.RadioButton
                .isMandatory = False
                .Length = 50
                .Letter = "N"
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 20
            End With
            _toReturn.Add(oField)


        Catch ex As System.Exception
            ' Prints the failure with this book's prefix and rethrows, so the caller gets no
            ' partial list.
            Console.WriteLine("CLS_RHAPOYODECAMPUS " & ex.Message)
            Throw ex
        End Try
        Return _toReturn
    End Function
End Class
End Namespace
