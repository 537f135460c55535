' Names an internal book that links an identity document to an expediente number, and builds its
' two-entry template. Both entries are mandatory text with Length 50. getBookName and BookName
' return the same constant, and GetTemplateFieldStruct builds a new collection on every call.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer

Namespace eBook.BusinessLayer

    Public Class CLS_RH_MAT_EXP
        Inherits CLS_InternalBook

        Public Const m_BookName As String = "RH_RelMatExp_Sist"

        Public Shared Function getBookName() As String
            Return m_BookName
        End Function

        Public ReadOnly Property BookName As String
            Get
                Return m_BookName
            End Get
        End Property

        ''' <summary>
        ''' The two entries sit at X = 5, at Y = 5 and 25, with tab indexes 0 and 4, in the order
        ''' they are added.
        ''' </summary>
        Public Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection

            Try
                Dim Struct As New CLS_Template_Field_Collection

                Dim I As CLS_Template_Fields

                I = New CLS_Template_Fields
                I.Coord_X = 5
                I.Coord_Y = 5
                ' The appended colon makes this Description end with ":", as in the other
                ' identity-document templates.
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
                I.Description = ICONZ._EXPEDIENTE_RH_MAT_EXP
                I.FieldName = "Num_Expediente"
                I.FieldType = Constantes.TipoCampo.Caracter
                I.isMandatory = True
                I.Length = 50
                I.Letter = String.Empty
                I.Read_Only = False
                I.SectionType = "E"c
                I.TabIndex = 4
                Struct.Add(I)

                Return Struct
            Catch ex As Exception
                ' Errors are written to the console after the ICONZ error prefix and rethrown.
                Console.WriteLine(ICONZ._ERROR_LEYENDO & ex.Message)
                Throw ex
            End Try


        End Function
    End Class


End Namespace
