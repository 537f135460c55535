' Describes the book RH_Ctrl01, whose fields are all text. The name is returned by a constant, a
' shared function and an instance property. The shared GetTemplateFieldStruct builds five String
' field definitions (CP, CveEstado, CveMunicipio, Colonia, EnlacePch) in a new collection on each
' call. Unlike the other catalog classes here, it has no Descripcion or Observaciones field, and
' it marks four of its five fields mandatory.
Imports System.Data.OleDb


Namespace eBook.BusinessLayer


    Public Class CLS_RH_Ctrl01
        Inherits CLS_InternalBook


        ''' <summary>
        ''' This is the same literal that getBookName and BookName return; each holds its own copy,
        ''' so rename all three together.
        ''' </summary>
        Public Const m_BookName As String = "RH_Ctrl01"


        Public Shared Function getBookName() As String

            Return "RH_Ctrl01"

        End Function

        Public ReadOnly Property BookName As String
            Get

                Return "RH_Ctrl01"

            End Get
        End Property


        ''' <summary>
        ''' Fields stack at X = 5, with Coord_Y = 5 + 20*n and TabIndex = 4*n for the n-th field
        ''' counted from 0. For example, Colonia (n = 3) gets Y = 65 and TabIndex 12.
        ''' </summary>
        Public Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection
            Dim aux As CLS_Template_Field_Collection = Nothing
            Try

                aux = New CLS_Template_Field_Collection

                ' This variable is given a New instance for each field before its properties are
                ' set, so the objects already added keep their values.
                Dim _Template_Fields As CLS_Template_Fields

                _Template_Fields = New CLS_Template_Fields
                _Template_Fields.Coord_X = 5
                _Template_Fields.Coord_Y = 5
                _Template_Fields.Description = "Codigo Postal"
                _Template_Fields.FieldName = "CP"
                ' CP and CveEstado are String fields of length 50, while the remaining three are
                ' String fields of length 250.
                _Template_Fields.FieldType = "String"
                _Template_Fields.isMandatory = True
                _Template_Fields.Length = 50
                _Template_Fields.Letter = String.Empty
                _Template_Fields.Read_Only = False
                _Template_Fields.SectionType = "E"

                _Template_Fields.TabIndex = 0

                aux.Add(_Template_Fields)

                _Template_Fields = New CLS_Template_Fields
                _Template_Fields.Coord_X = 5
                _Template_Fields.Coord_Y = 25
                _Template_Fields.Description = "Estado"
                _Template_Fields.FieldName = "CveEstado"
                _Template_Fields.FieldType = "String"
                _Template_Fields.isMandatory = True
                _Template_Fields.Length = 50
                _Template_Fields.Letter = String.Empty
                _Template_Fields.Read_Only = False
                _Template_Fields.SectionType = "E"

                _Template_Fields.TabIndex = 4

                aux.Add(_Template_Fields)

                _Template_Fields = New CLS_Template_Fields
                _Template_Fields.Coord_X = 5
                _Template_Fields.Coord_Y = 45
                _Template_Fields.Description = "Municipio"
                _Template_Fields.FieldName = "CveMunicipio"
                _Template_Fields.FieldType = "String"
                _Template_Fields.isMandatory = True
                _Template_Fields.Length = 250
                _Template_Fields.Letter = String.Empty
                _Template_Fields.Read_Only = False
                _Template_Fields.SectionType = "E"

                _Template_Fields.TabIndex = 8

                aux.Add(_Template_Fields)

                _Template_Fields = New CLS_Template_Fields
                _Template_Fields.Coord_X = 5
                _Template_Fields.Coord_Y = 65
                _Template_Fields.Description = "Colonia"
                _Template_Fields.FieldName = "Colonia"
                _Template_Fields.FieldType = "String"
                _Template_Fields.isMandatory = True
                _Template_Fields.Length = 250
                _Template_Fields.Letter = String.Empty
                _Template_Fields.Read_Only = False
                _Template_Fields.SectionType = "E"

                _Template_Fields.TabIndex = 12

                aux.Add(_Template_Fields)


                _Template_Fields = New CLS_Template_Fields
                _Template_Fields.Coord_X = 5
                _Template_Fields.Coord_Y = 85
                _Template_Fields.Description = "Enllace Pch"
                _Template_Fields.FieldName = "EnlacePch"
                _Template_Fields.FieldType = "String"
                ' EnlacePch is the only optional field; the first four must be filled.
                _Template_Fields.isMandatory = False
                _Template_Fields.Length = 250
                _Template_Fields.Letter = String.Empty
                _Template_Fields.Read_Only = False
                _Template_Fields.SectionType = "E"

                _Template_Fields.TabIndex = 16

                aux.Add(_Template_Fields)

                Return aux

            Catch ex As Exception


                ' On failure the message goes to the console and the exception is rethrown, so no
                ' collection is returned.
                Console.WriteLine("Error en la estructura de la plantilla de excel: " & ex.Message)

                Throw ex
            End Try

        End Function


    End Class


End Namespace
