' Describes the "RH_EstRec_Sist" book's form as three field descriptors, which
' GetTemplateFieldStruct builds into a new collection on each call. The constant is the single
' source of the name for both the shared getBookName and the instance BookName. The fields sit in
' one column at X 5, at Y 5, 25 and 45, with TabIndex 0, 4 and 8. Only Proveniente_de is
' mandatory, and the two catalog fields allow 250 characters against 50 for the text field.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer

Namespace eBook.BusinessLayer
Public Class CLS_RH_ESTREC
    Inherits CLS_InternalBook
    Public Const m_BookName As String = "RH_EstRec_Sist"
    Public Shared Function getBookName() As String
        Return m_BookName
    End Function

    Public ReadOnly Property BookName As String
        Get
            Return m_BookName
        End Get
    End Property

    Public Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection

        Try
            Dim st As New CLS_Template_Field_Collection
            Dim tf As CLS_Template_Fields

            tf = New CLS_Template_Fields
            tf.Coord_X = 5
            tf.Coord_Y = 5
            tf.Description = "Proveniente_de"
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
            tf.Description = "Descripcion"
            tf.FieldName = "Descripcion"
            tf.FieldType = "Catálogo"
            tf.isMandatory = False
            tf.Length = 250
            tf.Letter = String.Empty
            tf.Read_Only = False
            tf.SectionType = "E"c
            tf.TabIndex = 4
            st.Add(tf)

            tf = New CLS_Template_Fields
            tf.Coord_X = 5
            tf.Coord_Y = 45
            tf.Description = "Provante_de"
            tf.FieldName = "Provante_de"
            tf.FieldType = "Catálogo"
            tf.isMandatory = False
            tf.Length = 250
            tf.Letter = String.Empty
            tf.Read_Only = False
            tf.SectionType = "E"c
            tf.TabIndex = 8
            st.Add(tf)

            Return st

        Catch ex As Exception
            ' Logs the message to the console and rethrows, so a failure never yields a partly
            ' built collection.
            Console.WriteLine("Error en GetTemplateFieldStruct()" & ex.Message)
            Throw ex
        End Try

    End Function
End Class
End Namespace
