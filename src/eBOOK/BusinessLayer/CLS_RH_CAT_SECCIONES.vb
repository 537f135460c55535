' Describes the catalog book RH_CatSecc_Sist. Its name is returned by a constant, a shared
' function and an instance property. The shared GetTemplateFieldStruct builds four field
' definitions in a new collection on each call. Only the integer key CveSeccion is mandatory. The
' fourth field, CveCertificacion, is declared as an optional String of length 50 and uses its
' field name as its description.
Imports System.Data.OleDb
Imports System.Drawing.Font


Namespace eBook.BusinessLayer


    Public Class CLS_RH_CAT_SECCIONES
        Inherits CLS_InternalBook


        ''' <summary>
        ''' This must match the literals in getBookName and BookName, which do not read this
        ''' constant.
        ''' </summary>
        Public Const m_BookName As String = "RH_CatSecc_Sist"


        Public Shared Function getBookName() As String

            Return "RH_CatSecc_Sist"

        End Function

        Public ReadOnly Property BookName As String
            Get

                Return "RH_CatSecc_Sist"

            End Get
        End Property


        ''' <summary>
        ''' Places four fields in one column at X = 5, with Coord_Y at 5, 25, 45, 65 and TabIndex at
        ''' 0, 4, 8, 12, which adds 20 and 4 per field. To keep the spacing, a fifth field would sit
        ''' at Y = 85 with TabIndex 16.
        ''' </summary>
        Public Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection
            Dim aux As CLS_Template_Field_Collection = Nothing
            Try

                aux = New CLS_Template_Field_Collection

                ' This variable is reassigned to a New instance for every field, so entries
                ' already added keep their own values.
                Dim _Template_Fields As CLS_Template_Fields

                _Template_Fields = New CLS_Template_Fields
                _Template_Fields.Coord_X = 5
                _Template_Fields.Coord_Y = 5
                _Template_Fields.Description = "Clave Seccion"
                _Template_Fields.FieldName = "CveSeccion"
                _Template_Fields.FieldType = "Integer"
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
                _Template_Fields.Description = "Descripcion"
                _Template_Fields.FieldName = "Descripcion"
                _Template_Fields.FieldType = "String"
                _Template_Fields.isMandatory = False
                _Template_Fields.Length = 250
                _Template_Fields.Letter = String.Empty
                _Template_Fields.Read_Only = False
                _Template_Fields.SectionType = "E"

                _Template_Fields.TabIndex = 4

                aux.Add(_Template_Fields)

                _Template_Fields = New CLS_Template_Fields
                _Template_Fields.Coord_X = 5
                _Template_Fields.Coord_Y = 45
                _Template_Fields.Description = "Observaciones"
                _Template_Fields.FieldName = "Observaciones"
                _Template_Fields.FieldType = "String"
                _Template_Fields.isMandatory = False
                _Template_Fields.Length = 250
                _Template_Fields.Letter = String.Empty
                _Template_Fields.Read_Only = False
                _Template_Fields.SectionType = "E"

                _Template_Fields.TabIndex = 8

                aux.Add(_Template_Fields)


                _Template_Fields = New CLS_Template_Fields
                _Template_Fields.Coord_X = 5
                _Template_Fields.Coord_Y = 65
                ' Here the Description repeats the field name, instead of using a spaced label as
                ' the other fields do.
                _Template_Fields.Description = "CveCertificacion"
                _Template_Fields.FieldName = "CveCertificacion"
                _Template_Fields.FieldType = "String"
                _Template_Fields.isMandatory = False
                _Template_Fields.Length = 50
                _Template_Fields.Letter = String.Empty
                _Template_Fields.Read_Only = False
                _Template_Fields.SectionType = "E"

                _Template_Fields.TabIndex = 12

                aux.Add(_Template_Fields)

                Return aux

            Catch ex As Exception


                ' Builds the same console message that the other catalog classes build by
                ' concatenation, but with an interpolated string, then rethrows, so no collection
                ' is returned on error.
                Console.WriteLine($"Error en la estructura de la plantilla de excel: {ex.Message}")

                Throw ex
            End Try

        End Function


    End Class


End Namespace
