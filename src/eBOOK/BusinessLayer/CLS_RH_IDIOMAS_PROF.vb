' Defines the name and six-entry template of an internal book that holds a person's name, a
' language and four dropdown entries: Habla, Lee, Escribe and Comprende. The name and the language
' are mandatory text, and the four dropdowns are optional. Each dropdown carries its own Letter
' value, and these are the only entries in this template whose Letter is not empty. The name
' constant can be reached both statically and through an instance, and GetTemplateFieldStruct
' returns a new collection on each call.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer

Namespace eBook.BusinessLayer

    Public Class CLS_RH_IDIOMAS_PROF
        Inherits CLS_InternalBook

        ''' <summary>
        ''' The shared getBookName and the instance BookName both read this one constant.
        ''' </summary>
        Public Const m_BookName As String = "RH_IdiomaProf_Sist"

        Public Shared Function getBookName() As String
            Return m_BookName
        End Function

        Public ReadOnly Property BookName As String
            Get
                Return m_BookName
            End Get
        End Property

        ''' <summary>
        ''' Rows step by 20 from Y = 5 and tab indexes step by 4 from 0, so the sixth entry,
        ''' Comprende, sits at Y = 105 with tab index 20.
        ''' </summary>
        Public Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection

            Try
                Dim Struct As New CLS_Template_Field_Collection

                Dim I As CLS_Template_Fields

                I = New CLS_Template_Fields
                I.Coord_X = 5
                I.Coord_Y = 5
                I.Description = ICONZ._NOMBRE
                I.FieldName = "Nombre"
                I.FieldType = Constantes.TipoCampo.Caracter
                I.isMandatory = True
                I.Length = 50
                I.Letter = String.Empty
                I.Read_Only = False
                I.SectionType = "E"c
                I.TabIndex = 0
                Struct.Add(I)

                I = New CLS_Template_Fields
                I.Coord_X = 5
                I.Coord_Y = 25
                I.Description = ICONZ._IDIOMA_RH_IDIOMA_PROF
                I.FieldName = "Idioma"
                I.FieldType = Constantes.TipoCampo.Caracter
                I.isMandatory = True
                I.Length = 50
                I.Letter = String.Empty
                I.Read_Only = False
                I.SectionType = "E"c
                I.TabIndex = 4
                Struct.Add(I)

                ' The dropdown entries give Letter a different value each, I, B, A and C in turn,
                ' while the text entries leave it empty. When reordering the blocks, keep each
                ' Letter with its own entry.
                I = New CLS_Template_Fields
                I.Coord_X = 5
                I.Coord_Y = 45
                I.Description = ICONZ._HABLA_RH_IDIOMA_PROF
                I.FieldName = "Habla"
                I.FieldType = Constantes.TipoCampo.ListaDropdown
                I.isMandatory = False
                I.Length = 50
                I.Letter = "I"
                I.Read_Only = False
                I.SectionType = "E"c
                I.TabIndex = 8
                Struct.Add(I)

                I = New CLS_Template_Fields
                I.Coord_X = 5
                I.Coord_Y = 65
                I.Description = ICONZ._LEE_RH_IDIOMA_PROF
                I.FieldName = "Lee"
                I.FieldType = Constantes.TipoCampo.ListaDropdown
                I.isMandatory = False
                I.Length = 50
                I.Letter = "B"
                I.Read_Only = False
                I.SectionType = "E"c
                I.TabIndex = 12
                Struct.Add(I)

                I = New CLS_Template_Fields
                I.Coord_X = 5
                I.Coord_Y = 85
                I.Description = ICONZ._ESCRIBE_RH_IDIOMA_PROF
                I.FieldName = "Escribe"
                I.FieldType = Constantes.TipoCampo.ListaDropdown
                I.isMandatory = False
                I.Length = 50
                I.Letter = "A"
                I.Read_Only = False
                I.SectionType = "E"c
                I.TabIndex = 16
                Struct.Add(I)

                I = New CLS_Template_Fields
                I.Coord_X = 5
                I.Coord_Y = 105
                I.Description = ICONZ._COMPRENDE_RH_IDIOMA_PROF
                I.FieldName = "Comprende"
                I.FieldType = Constantes.TipoCampo.ListaDropdown
                I.isMandatory = False
                I.Length = 50
                I.Letter = "C"
                I.Read_Only = False
                I.SectionType = "E"c
                I.TabIndex = 20
                Struct.Add(I)

                Return Struct
            Catch ex As Exception
                ' Errors are written to the console after the ICONZ error prefix and then rethrown
                ' to the caller.
                Console.WriteLine(ICONZ._ERROR_LEYENDO & ex.Message)
                Throw ex
            End Try


        End Function
    End Class


End Namespace
