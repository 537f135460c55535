' Names an internal book that relates an identity document to an Id_Cur_Public value with an
' optional Aprobado dropdown, and builds that three-entry template. The first two entries are
' mandatory text and Aprobado is optional. Both accessors return one constant, and each call to
' GetTemplateFieldStruct returns a new collection.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer

Namespace eBook.BusinessLayer

    Public Class CLS_RH_MAT_CUR
        Inherits CLS_InternalBook

        Public Const m_BookName As String = "RH_RelMatCur_Sist"

        Public Shared Function getBookName() As String
            Return m_BookName
        End Function

        Public ReadOnly Property BookName As String
            Get
                Return m_BookName
            End Get
        End Property

        ''' <summary>
        ''' Entries sit at X = 5 and at Y = 5, 25 and 45, with tab indexes 0, 4 and 8.
        ''' </summary>
        Public Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection

            Try
                Dim Struct As New CLS_Template_Field_Collection

                Dim I As CLS_Template_Fields

                I = New CLS_Template_Fields
                I.Coord_X = 5
                I.Coord_Y = 5
                ' The colon is appended to the caption here, as in the other identity-document
                ' templates.
                I.Description = ICONZ._DOC_IDENTIDAD & ":"
                I.FieldName = "Doc_Identidad"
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
                I.Description = ICONZ._CURSO_RH_MAT_CUR
                I.FieldName = "Id_Cur_Public"
                I.FieldType = Constantes.TipoCampo.Caracter
                I.isMandatory = True
                I.Length = 50
                I.Letter = String.Empty
                I.Read_Only = False
                I.SectionType = "E"c
                I.TabIndex = 4
                Struct.Add(I)

                ' Aprobado has a literal caption and the ListaDropdown type with Letter "I", which
                ' is the same Letter as the Habla entry in the language template.
                I = New CLS_Template_Fields
                I.Coord_X = 5
                I.Coord_Y = 45
                I.Description = "Aprobado"
                I.FieldName = "Aprobado"
                I.FieldType = Constantes.TipoCampo.ListaDropdown
                I.isMandatory = False
                I.Length = 50
                I.Letter = "I"
                I.Read_Only = False
                I.SectionType = "E"c
                I.TabIndex = 8
                Struct.Add(I)


                Return Struct
            Catch ex As Exception
                ' Any exception is written to the console after the ICONZ error prefix and
                ' rethrown to the caller.
                Console.WriteLine(ICONZ._ERROR_LEYENDO & ex.Message)
                Throw ex
            End Try


        End Function
    End Class


End Namespace
