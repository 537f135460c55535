' Describes the form layout of the "RH_EmpProf_Sist" book as nine field descriptors. The book name
' lives in one constant, and both the shared getBookName and the instance BookName return it, so
' code with or without an instance reads the same name. GetTemplateFieldStruct builds a new
' collection on every call. It stacks the fields in one column at X 5, with Y rising by 20 and
' TabIndex by 4 per field. Every field is editable and in section "E", and only the first two are
' mandatory.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer

Namespace eBook.BusinessLayer
Public Class CLS_RH_EMP_PROFESOR
    Inherits CLS_InternalBook

    ''' <summary>
    ''' Public constant, so other code can read the book name without an instance; changing it
    ''' changes what both accessors below return.
    ''' </summary>
    Public Const m_BookName As String = "RH_EmpProf_Sist"

    Public Shared Function getBookName() As String
        Return m_BookName
    End Function

    Public ReadOnly Property BookName As String
        Get
            Return m_BookName
        End Get
    End Property

    ''' <summary>
    ''' Each field's position follows from its place in the sequence: field i (counting from 0) sits
    ''' at Y = 5 + 20·i with TabIndex 4·i. For example, the seventh field, Titular_Interino (i = 6),
    ''' lands at Y 125 with TabIndex 24.
    ''' </summary>
    Public Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection

        Try
            Dim st As New CLS_Template_Field_Collection
            Dim tf As CLS_Template_Fields

            ' The label shown is "Propietario" while the field name is "Proveniente_de";
            ' Description and FieldName are set separately, so renaming one does not rename the
            ' other.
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
            tf.Description = "Nombre"
            tf.FieldName = "Nombre"
            tf.FieldType = "Texto"
            tf.isMandatory = True
            tf.Length = 50
            tf.Letter = String.Empty
            tf.Read_Only = False
            tf.SectionType = "E"c
            tf.TabIndex = 4
            st.Add(tf)

            ' In this book the Catálogo and Lista fields all get length 250, while the Texto
            ' fields get 50.
            tf = New CLS_Template_Fields
            tf.Coord_X = 5
            tf.Coord_Y = 45
            tf.Description = "Departamento"
            tf.FieldName = "Departamento"
            tf.FieldType = "Catálogo"
            tf.isMandatory = False
            tf.Length = 250
            tf.Letter = String.Empty
            tf.Read_Only = False
            tf.SectionType = "E"c
            tf.TabIndex = 8
            st.Add(tf)

            tf = New CLS_Template_Fields
            tf.Coord_X = 5
            tf.Coord_Y = 65
            tf.Description = "Trabajo Previo"
            tf.FieldName = "Trabajo_Previo"
            tf.FieldType = "Catálogo"
            tf.isMandatory = False
            tf.Length = 250
            tf.Letter = String.Empty
            tf.Read_Only = False
            tf.SectionType = "E"c
            tf.TabIndex = 12
            st.Add(tf)


            tf = New CLS_Template_Fields
            tf.Coord_X = 5
            tf.Coord_Y = 85
            tf.Description = "Puesto"
            tf.FieldName = "Puesto"
            tf.FieldType = "Lista"
            tf.isMandatory = False
            tf.Length = 250
            tf.Letter = String.Empty
            tf.Read_Only = False
            tf.SectionType = "E"c
            tf.TabIndex = 16
            st.Add(tf)

            tf = New CLS_Template_Fields
            tf.Coord_X = 5
            tf.Coord_Y = 105
            tf.Description = "Puesto Funcional"
            tf.FieldName = "Puesto_Funcional"
            tf.FieldType = "Lista"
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
            tf.Description = "Titular Interino"
            tf.FieldName = "Titular_Interino"
            tf.FieldType = "Texto"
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
            tf.Description = "Ad3_honorem_CONACYT"
            tf.FieldName = "Ad3_honorem_CONACYT"
            tf.FieldType = "Texto"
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
            tf.Description = "Obervaciones"
            tf.FieldName = "Obervaciones"
            tf.FieldType = "Catálogo"
            tf.isMandatory = False
            tf.Length = 250
            tf.Letter = String.Empty
            tf.Read_Only = False
            tf.SectionType = "E"c
            tf.TabIndex = 32
            st.Add(tf)


            Return st

        Catch ex As Exception
            ' Any failure while building the list is written to the console and then rethrown, so
            ' the caller still receives the exception and no partly built collection is returned.
            Console.WriteLine("Error en GetTemplateFieldStruct()" & ex.Message)
            Throw ex
        End Try

    End Function

End Class
End Namespace
