' Names an internal book and builds its two-entry template: an institution identifier and an
' address, both mandatory text with Length 50. The shared getBookName and the instance BookName
' both return the constant name. Each call to GetTemplateFieldStruct returns a new collection.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer

Namespace eBook.BusinessLayer

    Public Class CLS_RH_INST_DOMICILIO
        Inherits CLS_InternalBook

        Public Const m_BookName As String = "RH_Inst_Dom_Sist"

        Public Shared Function getBookName() As String
            Return m_BookName
        End Function

        Public ReadOnly Property BookName As String
            Get
                Return m_BookName
            End Get
        End Property

        ''' <summary>
        ''' The layout follows the same pattern as the other books: X = 5, Y = 5 and 25, and tab
        ''' indexes 0 and 4.
        ''' </summary>
        Public Shared Function GetTemplateFieldStruct() As CLS_Template_Field_Collection

            Try
                Dim Struct As New CLS_Template_Field_Collection

                Dim I As CLS_Template_Fields

                I = New CLS_Template_Fields
                I.Coord_X = 5
                I.Coord_Y = 5
                ' This caption is built at run time from two ICONZ values joined by a single
                ' space.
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
                I.Description = ICONZ._DOMICILIO_RH_INST_DOMICILIO
                I.FieldName = "Direccion"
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
                ' Any failure is written to the console after the ICONZ error prefix and rethrown.
                Console.WriteLine(ICONZ._ERROR_LEYENDO & ex.Message)
                Throw ex
            End Try


        End Function
    End Class


End Namespace
