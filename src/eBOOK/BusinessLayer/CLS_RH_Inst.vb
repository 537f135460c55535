' Names an internal book and builds a three-entry template: a mandatory institution identifier,
' then optional Codigo and Descripcion entries typed Numero with Length 250. The same constant is
' returned statically by getBookName and per instance by BookName. GetTemplateFieldStruct builds a
' new collection on every call.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer

Namespace eBook.BusinessLayer

    Public Class CLS_RH_Inst
        Inherits CLS_InternalBook

        Public Const m_BookName As String = "RH_Inst_Sist"

        Public Shared Function getBookName() As String
            Return m_BookName
        End Function

        Public ReadOnly Property BookName As String
            Get
                Return m_BookName
            End Get
        End Property

        ''' <summary>
        ''' The entries follow the shared layout, X = 5 with Y = 5, 25 and 45 and tab indexes 0, 4
        ''' and 8, and are added in that order.
        ''' </summary>
        Public Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection

            Try
                Dim Struct As New CLS_Template_Field_Collection

                Dim I As CLS_Template_Fields

                I = New CLS_Template_Fields
                I.Coord_X = 5
                I.Coord_Y = 5
                ' This caption joins two ICONZ values with one space at run time, the same way the
                ' address book template builds it.
                I.Description = ICONZ._ID & " " & ICONZ._INSTITUCION
                I.FieldName = "Id_Institucion"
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
                ' This caption is a literal string and is not taken from ICONZ.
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
                ' Any exception is written to the console after the ICONZ error prefix and
                ' rethrown, so no partial collection escapes.
                Console.WriteLine(ICONZ._ERROR_LEYENDO & ex.Message)
                Throw ex
            End Try


        End Function
    End Class


End Namespace
