' Describes the catalog book RH_Periodos_Sist. A constant, a shared function and an instance
' property each return the name. The shared GetTemplateFieldStruct returns a new collection of
' five field definitions. The last two, FechaInicio and FechaFin, are the only fields typed Date
' in this file, and both are mandatory along with the integer key CvePeriodo.
Imports System.Data.OleDb
Imports System.Drawing.Font


Namespace eBook.BusinessLayer


    Public Class CLS_RH_CAT_PERIODOS
        Inherits CLS_InternalBook


        ''' <summary>
        ''' getBookName and BookName repeat this literal instead of using the constant, so all three
        ''' must be edited together.
        ''' </summary>
        Public Const m_BookName As String = "RH_Periodos_Sist"


        Public Shared Function getBookName() As String

            Return "RH_Periodos_Sist"

        End Function

        Public ReadOnly Property BookName As String
            Get

                Return "RH_Periodos_Sist"

            End Get
        End Property


        ''' <summary>
        ''' Builds the field list from scratch on each call; nothing is cached. The layout follows
        ''' one column at X = 5, with Coord_Y stepping by 20 and TabIndex by 4. For example,
        ''' FechaFin, as the fifth field, gets Y = 85 and TabIndex 16.
        ''' </summary>
        Public Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection
            Dim aux As CLS_Template_Field_Collection = Nothing
            Try

                aux = New CLS_Template_Field_Collection

                ' This variable holds each field in turn; assigning a New instance before setting
                ' the properties keeps the previously added entries intact.
                Dim _Template_Fields As CLS_Template_Fields

                _Template_Fields = New CLS_Template_Fields
                _Template_Fields.Coord_X = 5
                _Template_Fields.Coord_Y = 5
                _Template_Fields.Description = "Clave Periodo"
                _Template_Fields.FieldName = "CvePeriodo"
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
                _Template_Fields.Description = "Fecha Inicio"
                _Template_Fields.FieldName = "FechaInicio"
                ' The Date fields are given length 250, the same as the text fields, while the
                ' integer key gets 50.
                _Template_Fields.FieldType = "Date"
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
                _Template_Fields.Description = "Fecha Termino"
                _Template_Fields.FieldName = "FechaFin"
                _Template_Fields.FieldType = "Date"
                _Template_Fields.isMandatory = True
                _Template_Fields.Length = 250
                _Template_Fields.Letter = String.Empty
                _Template_Fields.Read_Only = False
                _Template_Fields.SectionType = "E"

                _Template_Fields.TabIndex = 16

                aux.Add(_Template_Fields)


                Return aux

            Catch ex As Exception


                ' Logs the message to the console and rethrows, so callers get the exception
                ' instead of a partial list.
                Console.WriteLine("Error en la estructura de la plantilla de excel: " & ex.Message)

                Throw ex
            End Try

        End Function


    End Class


End Namespace
