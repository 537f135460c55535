' Describes the "RH_Exp_Acad_Sist" book's form as seven field descriptors in one column, returned
' as a new collection by each call to GetTemplateFieldStruct. Both getBookName and the BookName
' property read the same constant. Each field sits at X 5, with Y = 5 + 20·i and TabIndex 4·i for
' the i-th field counting from 0. So the last field, Periodo (i = 6), lands at Y 125 with TabIndex
' 24. The first three fields are mandatory and the rest optional.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer

Namespace eBook.BusinessLayer
Public Class CLS_RH_EXP_ACAD
    Inherits CLS_InternalBook

    Public Const m_BookName As String = "RH_Exp_Acad_Sist"

    Public Shared Function getBookName() As String
        Return m_BookName
    End Function

    Public ReadOnly Property BookName As String
        Get
            Return m_BookName
        End Get
    End Property

    ''' <summary>
    ''' All seven descriptors are editable, in section "E", and limited to length 50, whatever their
    ''' field type.
    ''' </summary>
    Public Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection

        Try
            Dim st As New CLS_Template_Field_Collection
            Dim tf As CLS_Template_Fields

            ' The label "Propietario" differs from the field name "Proveniente_de"; the two
            ' properties are independent values.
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
            tf.Description = "Profesion"
            tf.FieldName = "Profesion"
            tf.FieldType = "Texto"
            tf.isMandatory = True
            tf.Length = 50
            tf.Letter = String.Empty
            tf.Read_Only = False
            tf.SectionType = "E"c
            tf.TabIndex = 8
            st.Add(tf)

            ' Pais, Estado and Municipio are the only "Catálogo Ligado" fields, and they are also
            ' the only ones with a non-empty Letter, each a different symbol ("#", "+", "^"),
            ' while every other field keeps Letter empty.
            tf = New CLS_Template_Fields
            tf.Coord_X = 5
            tf.Coord_Y = 65
            tf.Description = "Pais"
            tf.FieldName = "Pais"
            tf.FieldType = "Catálogo Ligado"
            tf.isMandatory = False
            tf.Length = 50
            tf.Letter = "#"
            tf.Read_Only = False
            tf.SectionType = "E"c
            tf.TabIndex = 12
            st.Add(tf)

            tf = New CLS_Template_Fields
            tf.Coord_X = 5
            tf.Coord_Y = 85
            tf.Description = "Estado"
            tf.FieldName = "Estado"
            tf.FieldType = "Catálogo Ligado"
            tf.isMandatory = False
            tf.Length = 50
            tf.Letter = "+"
            tf.Read_Only = False
            tf.SectionType = "E"c
            tf.TabIndex = 16
            st.Add(tf)

            tf = New CLS_Template_Fields
            tf.Coord_X = 5
            tf.Coord_Y = 105
            tf.Description = "Municipio"
            tf.FieldName = "Municipio"
            tf.FieldType = "Catálogo Ligado"
            tf.isMandatory = False
            tf.Length = 50
            tf.Letter = "^"
            tf.Read_Only = False
            tf.SectionType = "E"c
            tf.TabIndex = 20
            st.Add(tf)

            tf = New CLS_Template_Fields
            tf.Coord_X = 5
            tf.Coord_Y = 125
            tf.Description = "Periodo"
            tf.FieldName = "Periodo"
            tf.FieldType = "Texto"
            tf.isMandatory = False
            tf.Length = 50
            tf.Letter = String.Empty
            tf.Read_Only = False
            tf.SectionType = "E"c
            tf.TabIndex = 24
            st.Add(tf)

            Return st

        Catch ex As Exception
            ' Failures are written to the console and rethrown, so callers never get a partial
            ' list.
            Console.WriteLine("Error en GetTemplateFieldStruct()" & ex.Message)
            Throw ex
        End Try

    End Function

End Class
End Namespace
