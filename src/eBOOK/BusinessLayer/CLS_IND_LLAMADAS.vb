' Describes the entry template of the IND_LLAMADAS book as a fixed list of field definitions,
' built fresh on every call. The shared getBookName and the instance BookName both return the same
' constant, so callers can get the name with or without an instance. GetTemplateFieldStruct fills
' a collection with ten fields: six in a column at Coord_X 5 and four at Coord_X 305, 20 apart on
' Coord_Y, with TabIndex rising by 4 from 0 to 36. Any exception while building is written to the
' console and rethrown, so a caller gets either the full list or an exception.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Namespace eBook.BusinessLayer
''' <summary>
''' CLS_InternalBook declares no members, so everything this class offers comes from its own
''' constant, shared functions and property.
''' </summary>
Public Class CLS_IND_LLAMADAS

    Inherits CLS_InternalBook
    '<summary>
    'Nombre logico del libro
    '</summary>
    Public Const m_BookName As String = "IND_LLAMADAS" 'nombre logico del libro.

    ''' <summary>
    ''' Shared access lets code read a book's name before or without creating the object; it returns
    ''' the same value as BookName below.
    ''' </summary>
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
        ' Both locals start as Nothing; if the collection constructor itself throws, control goes
        ' straight to the Catch, which rethrows, so the final Return is never reached.
        Dim _toReturn As CLS_Template_Field_Collection = Nothing
        Dim oField As CLS_Template_Fields = Nothing
        Try
            _toReturn = New CLS_Template_Field_Collection()
            oField = New CLS_Template_Fields()
            ' The first two fields, DET_LLAMADA and COD_ARCHIVO, are plain Texto fields of length
            ' 50; the rest of this book uses TextHelp.
            With oField
                .Coord_X = 5
                .Coord_Y = 5
                .Description = "Detalles Llamada"
                .FieldName = "DET_LLAMADA"
                .FieldType = FieldTypeEnum.Texto
                .isMandatory = True
                .Length = 50
                .Letter = String.Empty
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 0
            End With
            ' Fields are added in ascending TabIndex order (0, 4, 8 ... 36), so insertion order
            ' and tab order agree.
            _toReturn.Add(oField)

            oField = New CLS_Template_Fields()
            With oField
                .Coord_X = 5
                .Coord_Y = 25
                .Description = "Archivo Soporte"
                .FieldName = "COD_ARCHIVO"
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
                ' GDE_NOM_DOC and TIPO_DOC are mandatory TextHelp fields allowing 250 characters,
                ' against 50 for the two Texto fields above.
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
                ' From JERARQUIA on, every field is optional; only the first four fields in this
                ' list are mandatory.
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
                .Coord_X = 5
                .Coord_Y = 105
                .Description = "Dependencia"
                .FieldName = "DEPENDENCIA"
                .FieldType = FieldTypeEnum.TextHelp
                .isMandatory = False
                .Length = 250
                .Letter = String.Empty
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 20
            End With
            _toReturn.Add(oField)
            oField = New CLS_Template_Fields()
            With oField
                ' The second column starts here: Coord_X jumps to 305 and Coord_Y restarts at 5,
                ' while TabIndex keeps counting from 20 to 24, so tab order runs down the first
                ' column before the second.
                .Coord_X = 305
                .Coord_Y = 5
                .Description = "Usuario Crea"
                .FieldName = "USR_CREA"
                .FieldType = FieldTypeEnum.TextHelp
                .isMandatory = False
                .Length = 250
                .Letter = String.Empty
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 24
            End With
            _toReturn.Add(oField)
            oField = New CLS_Template_Fields()
            With oField
                .Coord_X = 305
                .Coord_Y = 25
                .Description = "Fecha Crea"
                .FieldName = "FEC_CREA"
                .FieldType = FieldTypeEnum.TextHelp
                .isMandatory = False
                ' FEC_CREA, USR_MODI and FEC_MODI drop Length to 50, while USR_CREA keeps 250 like
                ' the first-column TextHelp fields.
                .Length = 50
                .Letter = String.Empty
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 28
            End With
            _toReturn.Add(oField)
            oField = New CLS_Template_Fields()
            With oField
                .Coord_X = 305
                .Coord_Y = 45
                .Description = "Usuario Modifica"
                .FieldName = "USR_MODI"
                .FieldType = FieldTypeEnum.TextHelp
                .isMandatory = False
                .Length = 50
                .Letter = String.Empty
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 32
            End With
            _toReturn.Add(oField)
            oField = New CLS_Template_Fields()
            With oField
                .Coord_X = 305
                .Coord_Y = 65
                .Description = "Fecha Modifica"
                .FieldName = "FEC_MODI"
                .FieldType = FieldTypeEnum.TextHelp
                .isMandatory = False
                .Length = 50
                .Letter = String.Empty
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 36
            End With
            _toReturn.Add(oField)


        Catch ex As System.Exception
            ' The prefix tells which book failed in console output; rethrowing means the caller
            ' never receives a partly filled collection.
            Console.WriteLine("CLS_INDLLAMADAS " & ex.Message)
            Throw ex
        End Try
        Return _toReturn
    End Function
End Class
End Namespace
