' Describes the "RH_Form_Acad_Sist" book's form as twelve field descriptors in two columns,
' returned as a new collection by each call to GetTemplateFieldStruct. Unlike the other books in
' this document, it keeps no name constant: getBookName and the BookName property each return
' their own copy of the literal, so both must be edited together. The first column holds ten
' fields at X 5 with Y = 5 + 20·i. The last two continue the tab order in a second column at X
' 305, and TabIndex rises by 4 throughout.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer

Namespace eBook.BusinessLayer
Public Class CLS_RH_FORMACION_ACADEMICA
    Inherits CLS_InternalBook


    ''' <summary>
    ''' Returns the literal directly; it must match the string in BookName below, since no shared
    ''' constant ties them together.
    ''' </summary>
    Public Shared Function getBookName() As String
        Return "RH_Form_Acad_Sist"
    End Function


    Public ReadOnly Property BookName As String
        Get
            Return "RH_Form_Acad_Sist"
        End Get
    End Property

    ''' <summary>
    ''' The first three fields are mandatory and the rest optional; every field is editable and in
    ''' section "E".
    ''' </summary>
    Public Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection

        Try
            Dim st As New CLS_Template_Field_Collection
            Dim tf As CLS_Template_Fields

            ' The label "Propietario" is shown for the field named "Proveniente_de"; Description
            ' and FieldName are separate values.
            tf = New CLS_Template_Fields
            tf.Coord_X = 5
            tf.Coord_Y = 5
            tf.Description = "Propietario"
            tf.FieldName = "Proveniente_de"
            tf.FieldType = "Texto"
            tf.isMandatory = True
            tf.Length = 50
            tf.Letter = String.Empty
            tf.Read_Only = False
            tf.SectionType = "E"c
            tf.TabIndex = 0
            st.Add(tf)

            tf = New CLS_Template_Fields
            tf.Coord_X = 5
            tf.Coord_Y = 25
            tf.Description = "Grado_Académico"
            tf.FieldName = "Grado_Académico"
            tf.FieldType = "Texto"
            tf.isMandatory = True
            tf.Length = 50
            tf.Letter = String.Empty
            tf.Read_Only = False
            tf.SectionType = "E"c
            tf.TabIndex = 4
            st.Add(tf)

            tf = New CLS_Template_Fields
            tf.Coord_X = 5
            tf.Coord_Y = 45
            tf.Description = "Estatus"
            tf.FieldName = "Estatus"
            tf.FieldType = "Texto"
            tf.isMandatory = True
            tf.Length = 50
            tf.Letter = String.Empty
            tf.Read_Only = False
            tf.SectionType = "E"c
            tf.TabIndex = 8
            st.Add(tf)

            tf = New CLS_Template_Fields
            tf.Coord_X = 5
            tf.Coord_Y = 65
            tf.Description = "Año_Estatus"
            tf.FieldName = "Año_Estatus"
            tf.FieldType = "Catálogo"
            tf.isMandatory = False
            tf.Length = 50
            tf.Letter = String.Empty
            tf.Read_Only = False
            tf.SectionType = "E"c
            tf.TabIndex = 12
            st.Add(tf)

            tf = New CLS_Template_Fields
            tf.Coord_X = 5
            tf.Coord_Y = 85
            tf.Description = "Profesion"
            tf.FieldName = "Profesion"
            tf.FieldType = "Texto"
            tf.isMandatory = False
            tf.Length = 50
            tf.Letter = String.Empty
            tf.Read_Only = False
            tf.SectionType = "E"c
            tf.TabIndex = 16
            st.Add(tf)

            ' Escuela is the only field here with length 250; every other field, catalog or not,
            ' is limited to 50.
            tf = New CLS_Template_Fields
            tf.Coord_X = 5
            tf.Coord_Y = 105
            tf.Description = "Escuela"
            tf.FieldName = "Escuela"
            tf.FieldType = "Catálogo"
            tf.isMandatory = False
            tf.Length = 250
            tf.Letter = String.Empty
            tf.Read_Only = False
            tf.SectionType = "E"c
            tf.TabIndex = 20
            st.Add(tf)

            tf = New CLS_Template_Fields
            tf.Coord_X = 5
            tf.Coord_Y = 125
            tf.Description = "Anio_Ingreso"
            tf.FieldName = "Anio_Ingreso"
            tf.FieldType = "Lista"
            tf.isMandatory = False
            tf.Length = 50
            tf.Letter = String.Empty
            tf.Read_Only = False
            tf.SectionType = "E"c
            tf.TabIndex = 24
            st.Add(tf)

            tf = New CLS_Template_Fields
            tf.Coord_X = 5
            tf.Coord_Y = 145
            tf.Description = "Anio_Egreso"
            tf.FieldName = "Anio_Egreso"
            tf.FieldType = "Lista"
            tf.isMandatory = False
            tf.Length = 50
            tf.Letter = String.Empty
            tf.Read_Only = False
            tf.SectionType = "E"c
            tf.TabIndex = 28
            st.Add(tf)

            tf = New CLS_Template_Fields
            tf.Coord_X = 5
            tf.Coord_Y = 165
            tf.Description = "Fecha Documento Probatorio"
            tf.FieldName = "Fecha_Documento_Probatorio"
            tf.FieldType = "Catálogo"
            tf.isMandatory = False
            tf.Length = 50
            tf.Letter = String.Empty
            tf.Read_Only = False
            tf.SectionType = "E"c
            tf.TabIndex = 32
            st.Add(tf)


            ' Promedio is the tenth field (i = 9), so Y = 5 + 20·9 = 185 and TabIndex = 36; it is
            ' the bottom of the first column.
            tf = New CLS_Template_Fields
            tf.Coord_X = 5
            tf.Coord_Y = 185
            tf.Description = "Promedio"
            tf.FieldName = "Promedio"
            tf.FieldType = "Texto"
            tf.isMandatory = False
            tf.Length = 50
            tf.Letter = String.Empty
            tf.Read_Only = False
            tf.SectionType = "E"c
            tf.TabIndex = 36
            st.Add(tf)

            ' Starts the second column: X moves to 305 and Y restarts at 5, but TabIndex continues
            ' from 36 to 40, so in TabIndex order this column follows the first.
            tf = New CLS_Template_Fields
            tf.Coord_X = 305
            tf.Coord_Y = 5
            tf.Description = "Titulo_obtenido"
            tf.FieldName = "Titulo_obtenido"
            tf.FieldType = "Catálogo"
            tf.isMandatory = False
            tf.Length = 50
            tf.Letter = String.Empty
            tf.Read_Only = False
            tf.SectionType = "E"c
            tf.TabIndex = 40
            st.Add(tf)

            ' Second field of the second column, at Y 25 with TabIndex 44; a further field here
            ' would follow the pattern at Y 45 with TabIndex 48.
            tf = New CLS_Template_Fields
            tf.Coord_X = 305
            tf.Coord_Y = 25
            tf.Description = "Tipo_Documento_Probatorio"
            tf.FieldName = "Tipo_Documento_Probatorio"
            tf.FieldType = "Catálogo"
            tf.isMandatory = False
            tf.Length = 50
            tf.Letter = String.Empty
            tf.Read_Only = False
            tf.SectionType = "E"c
            tf.TabIndex = 44
            st.Add(tf)

            Return st

        Catch ex As Exception
            ' Errors are printed to the console and rethrown, so no partial list reaches the
            ' caller.
            Console.WriteLine("Error en GetTemplateFieldStruct()" & ex.Message)
            Throw ex
        End Try

    End Function

End Class
End Namespace
