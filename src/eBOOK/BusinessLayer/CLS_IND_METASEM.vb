' Defines the IND_METASEM book template: its name constant and a list of four field definitions
' built fresh on each call. getBookName returns the constant without an instance and BookName
' through one. GetTemplateFieldStruct stacks the fields in one column at Coord_X 5, Coord_Y 5, 25,
' 45, 65, with TabIndex 0, 4, 8, 12, adding them in that order; a failure is printed and rethrown.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Namespace eBook.BusinessLayer
Public Class CLS_IND_METASEM

    Inherits CLS_InternalBook
    '<summary>
    'Nombre logico del libro
    '</summary>
    Public Const m_BookName As String = "IND_METASEM" 'nombre logico del libro.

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
            ' The first three fields are mandatory; only TRIMESTRE, the last, may be left empty.
            _toReturn = New CLS_Template_Field_Collection()
            oField = New CLS_Template_Fields()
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
                .Description = "Tipo Documento"
                .FieldName = "TIPO_DOC"
                ' TIPO_DOC uses TextHelp with length 250, unlike the two Texto fields of length 50
                ' before it.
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
                .Description = "Trimestre"
                .FieldName = "TRIMESTRE"
                ' TRIMESTRE is the one RadioButton field and the only one here with a non-empty
                ' Letter, set to "N".
                .FieldType = FieldTypeEnum.RadioButton
                .isMandatory = False
                .Length = 50
                .Letter = "N"
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 12
            End With
            _toReturn.Add(oField)


        Catch ex As System.Exception
            ' Prints the failure with this book's prefix and rethrows, so no partly filled
            ' collection reaches the caller.
            Console.WriteLine("CLS_INDMETASEM " & ex.Message)
            Throw ex
        End Try
        Return _toReturn
    End Function
End Class
End Namespace
