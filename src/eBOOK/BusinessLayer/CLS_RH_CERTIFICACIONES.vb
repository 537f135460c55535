Imports System.Data.OleDb
Imports System.Drawing.Font


Namespace eBook.BusinessLayer


    ''' <summary>
    ''' Template for "RH_Cert_Sist": one row per person and certification. Fields are laid out in
    ''' two columns on the sheet.
    ''' </summary>
    Public Class CLS_RH_CERTIFICACIONES
        Inherits CLS_InternalBook


        ''' <summary>
        ''' getBookName and BookName repeat this literal. Keep all three identical.
        ''' </summary>
        Public Const m_BookName As String = "RH_Cert_Sist"


        ''' <summary>
        ''' Shared, so callers can read the book name without creating an instance; it returns the
        ''' same text as m_BookName.
        ''' </summary>
        Public Shared Function getBookName() As String

            Return "RH_Cert_Sist"

        End Function

        ''' <summary>
        ''' Instance counterpart of getBookName, for code that already holds an object of this
        ''' class; it returns the same literal.
        ''' </summary>
        Public ReadOnly Property BookName As String
            Get

                Return "RH_Cert_Sist"

            End Get
        End Property


        ''' <summary>
        ''' Builds a new collection per call. If any step fails, the error is logged and rethrown,
        ''' and no partial collection is returned.
        ''' </summary>
        Public Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection
            ' Declared outside the Try and set to Nothing, so it exists before any field is built;
            ' it is returned only after all thirteen Add calls have run.
            Dim aux As CLS_Template_Field_Collection = Nothing
            Try

                ' A new collection on each call, so changes a caller makes to the returned fields
                ' do not carry over to the next call.
                aux = New CLS_Template_Field_Collection

                ' One variable serves every field. Each block starts by assigning a New instance
                ' before setting properties, so each Add receives a newly created field object.
                Dim _Template_Fields As CLS_Template_Fields

                _Template_Fields = New CLS_Template_Fields
                ' Every left-column field uses X = 5, and Y grows by 20 per field. For example,
                ' the first field sits at Y = 5 + 0 × 20 = 5.
                _Template_Fields.Coord_X = 5
                _Template_Fields.Coord_Y = 5
                _Template_Fields.Description = "Clave Persona"
                _Template_Fields.FieldName = "CvePersona"
                ' FieldType is plain text. This template uses only "Integer", "Date" and "String".
                _Template_Fields.FieldType = "Integer"

                ' Four columns are marked mandatory: CvePersona, CveCertificacion, FechaInicio and
                ' CveArea. All the others may be empty.
                _Template_Fields.isMandatory = True
                ' Length is set field by field to 50 or 250 and does not follow from FieldType.
                ' FechaInicio is a Date with 250, while FechaTermino is a Date with 50.
                _Template_Fields.Length = 50
                ' Letter is set to String.Empty for every field in this template.
                _Template_Fields.Letter = String.Empty
                ' Read_Only is False on all thirteen fields, so none of them is locked.
                _Template_Fields.Read_Only = False
                ' SectionType is "E" for every field here. No field is placed in another section.
                _Template_Fields.SectionType = "E"


                ' Tab stops run 0 to 48 in steps of 4 across all thirteen fields. The thirteenth
                ' field therefore gets 12 × 4 = 48.
                _Template_Fields.TabIndex = 0
                aux.Add(_Template_Fields)

                _Template_Fields = New CLS_Template_Fields
                _Template_Fields.Coord_X = 5
                ' Second field: Y = 5 + 1 × 20 = 25 and TabIndex = 1 × 4 = 4, following the steps
                ' of the first field.
                _Template_Fields.Coord_Y = 25
                _Template_Fields.Description = "Clave Certificacion"
                _Template_Fields.FieldName = "CveCertificacion"
                _Template_Fields.FieldType = "Integer"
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
                _Template_Fields.Description = "Fecha Inicio"
                _Template_Fields.FieldName = "FechaInicio"
                ' FechaInicio is the only mandatory Date. The two later Date fields, FechaTermino
                ' and FechaFin, may be empty.
                _Template_Fields.FieldType = "Date"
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
                _Template_Fields.Description = "Fecha Termino"
                _Template_Fields.FieldName = "FechaTermino"
                _Template_Fields.FieldType = "Date"
                ' This is optional, so a row can be filled in without an end date.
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
                ' This caption repeats the one on FechaTermino. On screen the two fields show the
                ' same label, and only FieldName (FechaTermino vs FechaFin) tells them apart.
                _Template_Fields.Description = "Fecha Termino"
                _Template_Fields.FieldName = "FechaFin"
                _Template_Fields.FieldType = "Date"
                _Template_Fields.isMandatory = False
                _Template_Fields.Length = 50
                _Template_Fields.Letter = String.Empty
                _Template_Fields.Read_Only = False
                _Template_Fields.SectionType = "E"
                _Template_Fields.TabIndex = 16
                aux.Add(_Template_Fields)


                ' A String column, so certificate numbers are kept as text rather than parsed as
                ' numbers.
                _Template_Fields = New CLS_Template_Fields
                _Template_Fields.Coord_X = 5
                ' Sixth field: Y = 5 + 5 × 20 = 105, with TabIndex 5 × 4 = 20.
                _Template_Fields.Coord_Y = 105
                _Template_Fields.Description = "Num Certificado"
                _Template_Fields.FieldName = "NumCertificado"
                _Template_Fields.FieldType = "String"
                _Template_Fields.isMandatory = False
                _Template_Fields.Length = 250
                _Template_Fields.Letter = String.Empty
                _Template_Fields.Read_Only = False
                _Template_Fields.SectionType = "E"
                _Template_Fields.TabIndex = 20
                aux.Add(_Template_Fields)

                _Template_Fields = New CLS_Template_Fields
                _Template_Fields.Coord_X = 5
                _Template_Fields.Coord_Y = 125
                ' Description is the same as FieldName here, so the caption shows the raw column
                ' name.
                _Template_Fields.Description = "PathDoc"
                _Template_Fields.FieldName = "PathDoc"
                _Template_Fields.FieldType = "String"
                _Template_Fields.isMandatory = False
                _Template_Fields.Length = 250
                _Template_Fields.Letter = String.Empty
                _Template_Fields.Read_Only = False
                _Template_Fields.SectionType = "E"
                _Template_Fields.TabIndex = 24
                aux.Add(_Template_Fields)


                _Template_Fields = New CLS_Template_Fields
                _Template_Fields.Coord_X = 5
                _Template_Fields.Coord_Y = 145
                _Template_Fields.Description = "Clave del Area"
                ' Uses the same column name as the key of CLS_RH_CAT_AREAS.
                _Template_Fields.FieldName = "CveArea"
                ' Integer like CvePersona and CveCertificacion, and also mandatory.
                _Template_Fields.FieldType = "Integer"
                _Template_Fields.isMandatory = True
                _Template_Fields.Length = 50
                _Template_Fields.Letter = String.Empty
                _Template_Fields.Read_Only = False
                _Template_Fields.SectionType = "E"
                _Template_Fields.TabIndex = 28
                aux.Add(_Template_Fields)

                _Template_Fields = New CLS_Template_Fields
                _Template_Fields.Coord_X = 5
                _Template_Fields.Coord_Y = 165
                _Template_Fields.Description = "Usuario Valida"
                ' Typed String with Length 50 and optional, so rows can be entered before anyone
                ' is recorded as validating them.
                _Template_Fields.FieldName = "UsuarioValida"
                _Template_Fields.FieldType = "String"
                _Template_Fields.isMandatory = False
                _Template_Fields.Length = 50
                _Template_Fields.Letter = String.Empty
                _Template_Fields.Read_Only = False
                _Template_Fields.SectionType = "E"
                _Template_Fields.TabIndex = 32
                aux.Add(_Template_Fields)

                _Template_Fields = New CLS_Template_Fields
                _Template_Fields.Coord_X = 5
                ' This is the last field of the left column. Y for the tenth field is 5 + 9 × 20 =
                ' 185.
                _Template_Fields.Coord_Y = 185
                _Template_Fields.Description = "Observaciones"
                _Template_Fields.FieldName = "Observaciones"
                _Template_Fields.FieldType = "String"
                _Template_Fields.isMandatory = False
                ' Length 250, the larger of the two lengths used here, as with NumCertificado and
                ' PathDoc.
                _Template_Fields.Length = 250
                _Template_Fields.Letter = String.Empty
                _Template_Fields.Read_Only = False
                _Template_Fields.SectionType = "E"
                _Template_Fields.TabIndex = 36
                aux.Add(_Template_Fields)

                _Template_Fields = New CLS_Template_Fields
                ' The second column starts at X = 305, and Y restarts at 5. This places CveEntidad
                ' level with CvePersona.
                _Template_Fields.Coord_X = 305
                ' The right column reuses the Y steps of the left one: 5, 25, 45 for its three
                ' fields.
                _Template_Fields.Coord_Y = 5
                _Template_Fields.Description = "CveEntidad"
                _Template_Fields.FieldName = "CveEntidad"
                ' An Integer field with Length 250, whereas the other Integer fields in this
                ' template use 50.
                _Template_Fields.FieldType = "Integer"
                ' Optional, like every field in the right column. All four mandatory fields sit in
                ' the left column.
                _Template_Fields.isMandatory = False
                _Template_Fields.Length = 250
                _Template_Fields.Letter = String.Empty
                _Template_Fields.Read_Only = False
                _Template_Fields.SectionType = "E"
                ' Tab stops continue from the left column (36, then 40). Tabbing therefore goes
                ' down the left column first, then down the right one.
                _Template_Fields.TabIndex = 40
                aux.Add(_Template_Fields)


                _Template_Fields = New CLS_Template_Fields
                ' Second right-column field, level with CveCertificacion at Y = 25.
                _Template_Fields.Coord_X = 305
                _Template_Fields.Coord_Y = 25
                _Template_Fields.Description = "Ejercicio"
                ' The column name is "Exercise". Only the caption reads "Ejercicio".
                _Template_Fields.FieldName = "Exercise"
                ' Typed Integer, so entries are treated as whole numbers.
                _Template_Fields.FieldType = "Integer"
                _Template_Fields.isMandatory = False
                _Template_Fields.Length = 50
                _Template_Fields.Letter = String.Empty
                _Template_Fields.Read_Only = False
                _Template_Fields.SectionType = "E"
                _Template_Fields.TabIndex = 44
                aux.Add(_Template_Fields)

                _Template_Fields = New CLS_Template_Fields
                _Template_Fields.Coord_X = 305
                _Template_Fields.Coord_Y = 45
                _Template_Fields.Description = "Cve Periodo"
                ' Uses the same column name as the key of CLS_RH_CAT_PERIODOS.
                _Template_Fields.FieldName = "CvePeriodo"
                ' Unlike the other Cve columns in this template, CvePeriodo is typed String, so
                ' its values are handled as text rather than integers.
                _Template_Fields.FieldType = "String"
                _Template_Fields.isMandatory = False
                _Template_Fields.Length = 50
                _Template_Fields.Letter = String.Empty
                _Template_Fields.Read_Only = False
                _Template_Fields.SectionType = "E"
                ' The last tab stop: 12 × 4 = 48, reached after the ten left-column fields and the
                ' two right-column fields above it.
                _Template_Fields.TabIndex = 48
                ' Added last, so it is the final entry in the collection's insertion order,
                ' matching its last tab stop.
                aux.Add(_Template_Fields)

                ' Reached only if every property assignment and Add above succeeded. The returned
                ' collection therefore always holds all thirteen fields.
                Return aux

            Catch ex As Exception


                ' The error is logged before it is rethrown.
                Console.WriteLine("Error en la estructura de la plantilla de excel: " & ex.Message)

                ' Passes the exception on to the caller after it is logged. The partly filled aux
                ' goes out of scope with the method, so callers must catch the exception rather
                ' than test for Nothing.
                Throw ex
            End Try

        End Function


    End Class


End Namespace
