' Describes the catalog book RH_CatCert_Sist. The name comes from a constant, a shared function
' and an instance property. The shared GetTemplateFieldStruct builds five field definitions in a
' new collection on each call. Besides the key CveCertificacion and the Descripcion and
' Observaciones text fields, it carries Status and CveArea, which has the same field name and type
' as the key in the areas catalog class.
Imports System.Data.OleDb
Imports System.Drawing.Font


Namespace eBook.BusinessLayer


    Public Class CLS_RH_CAT_CERT
        Inherits CLS_InternalBook


        ''' <summary>
        ''' This literal is held in three places (this constant, getBookName and BookName), so
        ''' change them together.
        ''' </summary>
        Public Const m_BookName As String = "RH_CatCert_Sist"


        Public Shared Function getBookName() As String

            Return "RH_CatCert_Sist"

        End Function

        Public ReadOnly Property BookName As String
            Get

                Return "RH_CatCert_Sist"

            End Get
        End Property


        ''' <summary>
        ''' Fields stack at X = 5, with Coord_Y = 5 + 20*n and TabIndex = 4*n for the n-th field
        ''' counted from 0. So CveArea (n = 3) lands at Y = 65 with TabIndex 12, and Status (n = 4)
        ''' at Y = 85 with TabIndex 16.
        ''' </summary>
        Public Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection
            Dim aux As CLS_Template_Field_Collection = Nothing
            Try

                aux = New CLS_Template_Field_Collection

                ' This variable is reused for every field; a New instance is created before each
                ' set of assignments, so the objects already in the collection keep their values.
                Dim _Template_Fields As CLS_Template_Fields

                _Template_Fields = New CLS_Template_Fields
                _Template_Fields.Coord_X = 5
                _Template_Fields.Coord_Y = 5
                _Template_Fields.Description = "Clave Certificacion"
                _Template_Fields.FieldName = "CveCertificacion"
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
                ' The text fields allow 250 characters, while the three integer fields are given
                ' 50.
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
                _Template_Fields.Description = "Clave del Area"
                _Template_Fields.FieldName = "CveArea"
                _Template_Fields.FieldType = "Integer"
                ' CveArea is mandatory like the key, so both integer keys must be present, while
                ' Status stays optional.
                _Template_Fields.isMandatory = True
                _Template_Fields.Length = 50
                _Template_Fields.Letter = String.Empty
                _Template_Fields.Read_Only = False
                _Template_Fields.SectionType = "E"

                _Template_Fields.TabIndex = 12

                aux.Add(_Template_Fields)


                _Template_Fields = New CLS_Template_Fields
                _Template_Fields.Coord_X = 5
                _Template_Fields.Coord_Y = 85
                _Template_Fields.Description = "Estado del registro"
                _Template_Fields.FieldName = "Status"
                _Template_Fields.FieldType = "Integer"
                _Template_Fields.isMandatory = False
                _Template_Fields.Length = 50
                _Template_Fields.Letter = String.Empty
                _Template_Fields.Read_Only = False
                _Template_Fields.SectionType = "E"

                _Template_Fields.TabIndex = 16

                aux.Add(_Template_Fields)


                Return aux

            Catch ex As Exception


                ' Any exception is printed to the console and rethrown to the caller; no
                ' collection is returned in that case.
                Console.WriteLine("Error en la estructura de la plantilla de excel: " & ex.Message)

                Throw ex
            End Try

        End Function


    End Class


End Namespace
