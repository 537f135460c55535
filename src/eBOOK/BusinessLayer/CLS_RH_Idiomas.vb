' Names an internal book and builds a three-entry template: a mandatory language entry, then
' optional Codigo and Descripcion entries with Length 250. Both getBookName and BookName return
' the same constant. GetTemplateFieldStruct makes a new collection on each call, with its entries
' in tab order.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer

Namespace eBook.BusinessLayer

    Public Class CLS_RH_Idiomas
        Inherits CLS_InternalBook

        Public Const m_BookName As String = "RH_Idiomas_Sist"

        Public Shared Function getBookName() As String
            Return m_BookName
        End Function

        Public ReadOnly Property BookName As String
            Get
                Return m_BookName
            End Get
        End Property

        ''' <summary>
        ''' The three entries sit at X = 5, at Y = 5, 25 and 45, with tab indexes 0, 4 and 8.
        ''' </summary>
        Public Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection

            Try
                Dim Struct As New CLS_Template_Field_Collection

                Dim I As CLS_Template_Fields

                I = New CLS_Template_Fields
                I.Coord_X = 5
                I.Coord_Y = 5
                I.Description = ICONZ._IDIOMA_RH_IDIOMA_PROF
                I.FieldName = "Idioma"
                I.FieldType = Constantes.TipoCampo.Caracter
                I.isMandatory = True
                I.Length = 50
                I.Letter = String.Empty
                I.Read_Only = False
                I.SectionType = "E"c
                I.TabIndex = 0
                Struct.Add(I)

                ' Codigo and Descripcion are both typed Numero and optional, so only Idioma must
                ' be filled in.
                I = New CLS_Template_Fields
                I.Coord_X = 5
                I.Coord_Y = 25
                I.Description = ICONZ._CODIGO
                I.FieldName = "Codigo"
                I.FieldType = Constantes.TipoCampo.Numero
                I.isMandatory = False
                I.Length = 250
                I.Letter = String.Empty
                I.Read_Only = False
                I.SectionType = "E"c
                I.TabIndex = 4
                Struct.Add(I)

                I = New CLS_Template_Fields
                I.Coord_X = 5
                I.Coord_Y = 45
                ' The Descripcion caption is a literal string and is not taken from ICONZ.
                I.Description = "Descripcion"
                I.FieldName = "Descripcion"
                I.FieldType = Constantes.TipoCampo.Numero
                I.isMandatory = False
                I.Length = 250
                I.Letter = String.Empty
                I.Read_Only = False
                I.SectionType = "E"c
                I.TabIndex = 8
                Struct.Add(I)

                Return Struct
            Catch ex As Exception
                ' Errors are written to the console after the ICONZ error prefix and rethrown
                ' unchanged.
                Console.WriteLine(ICONZ._ERROR_LEYENDO & ex.Message)
                Throw ex
            End Try


        End Function
    End Class


End Namespace
