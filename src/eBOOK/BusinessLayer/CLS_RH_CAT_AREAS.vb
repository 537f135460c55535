' Describes the fields of the catalog book named RH_CatArea_Sist. The name is exposed three ways:
' as a constant, a shared function and an instance property. The shared GetTemplateFieldStruct
' builds a fresh CLS_Template_Field_Collection holding five field definitions: CveArea,
' Descripcion, Observaciones, Status and EstadoBaja. Each field gets a position, type, length,
' mandatory flag and tab order in a fixed pattern, so a caller can obtain the layout without
' creating an instance. Nothing is cached or shared between calls.
Imports System.Data.OleDb
Imports System.Drawing.Font


Namespace eBook.BusinessLayer
  


    Public Class CLS_RH_CAT_AREAS
        Inherits CLS_InternalBook


        ''' <summary>
        ''' getBookName and BookName return this same literal, but each repeats the text instead of
        ''' reading this constant, so a rename must touch all three or they will disagree.
        ''' </summary>
        Public Const m_BookName As String = "RH_CatArea_Sist"


        Public Shared Function getBookName() As String

            Return "RH_CatArea_Sist"

        End Function

        Public ReadOnly Property BookName As String
            Get

                Return "RH_CatArea_Sist"

            End Get
        End Property


        ''' <summary>
        ''' Builds a new collection on every call, so a caller can change the returned fields
        ''' without affecting later calls. The fields are laid out in one column: Coord_X stays 5,
        ''' while Coord_Y grows by 20 and TabIndex by 4 per field. For example, the fifth field
        ''' (EstadoBaja) gets Y = 5 + 4*20 = 85 and TabIndex 16.
        ''' </summary>
        Public Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection
            Dim aux As CLS_Template_Field_Collection = Nothing
            Try

                aux = New CLS_Template_Field_Collection

                ' This one variable is reused for every field; it gets a New instance before each
                ' set of assignments, so the objects already added to the collection keep their
                ' values.
                Dim _Template_Fields As CLS_Template_Fields

                _Template_Fields = New CLS_Template_Fields
                _Template_Fields.Coord_X = 5
                _Template_Fields.Coord_Y = 5
                _Template_Fields.Description = "Clave Area"
                _Template_Fields.FieldName = "CveArea"
                _Template_Fields.FieldType = "Integer"
                ' CveArea and EstadoBaja are the two fields marked mandatory; the other three are
                ' optional.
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
                ' The text fields get length 250 and the integer fields get 50.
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
                _Template_Fields.Description = "Estado del registro"
                _Template_Fields.FieldName = "Status"
                _Template_Fields.FieldType = "Integer"
                _Template_Fields.isMandatory = False
                _Template_Fields.Length = 50
                _Template_Fields.Letter = String.Empty
                _Template_Fields.Read_Only = False
                _Template_Fields.SectionType = "E"

                _Template_Fields.TabIndex = 12

                aux.Add(_Template_Fields)

                _Template_Fields = New CLS_Template_Fields
                _Template_Fields.Coord_X = 5
                _Template_Fields.Coord_Y = 85
                _Template_Fields.Description = "Estado de Baja"
                _Template_Fields.FieldName = "EstadoBaja"
                _Template_Fields.FieldType = "Integer"
                _Template_Fields.isMandatory = True
                _Template_Fields.Length = 50
                _Template_Fields.Letter = String.Empty
                _Template_Fields.Read_Only = False
                _Template_Fields.SectionType = "E"

                _Template_Fields.TabIndex = 16

                aux.Add(_Template_Fields)

                Return aux

            Catch ex As Exception


                ' On any failure the message is written to the console and the exception is
                ' rethrown, so the caller never receives a partial collection.
                Console.WriteLine("Error en la estructura de la plantilla de excel: " & ex.Message)

                Throw ex
            End Try

        End Function


    End Class


End Namespace
