' Defines one internal book by a fixed name and by the entry fields its template shows: a name, a
' surname, a date-time and a dependency, all mandatory. One constant holds the name, and both a
' shared function and an instance property return it. GetTemplateFieldStruct builds a new field
' collection on every call, so a caller may change the list it gets without affecting later calls.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer

Namespace eBook.BusinessLayer

    Public Class CLS_RH_HIST_ACADEMICO
        Inherits CLS_InternalBook

        ''' <summary>
        ''' This is a Const, so its value is copied into referencing code when that code is
        ''' compiled, and changing it means rebuilding those callers.
        ''' </summary>
        Public Const m_BookName As String = "RH_HistAcad_Sist"

        Public Shared Function getBookName() As String
            Return m_BookName
        End Function

        Public ReadOnly Property BookName As String
            Get
                Return m_BookName
            End Get
        End Property

        ''' <summary>
        ''' Fields sit in one column at X = 5, each 20 units below the one before and with a tab
        ''' index 4 higher. The fourth entry therefore sits at Y = 5 + 3 × 20 = 65 with tab index 3
        ''' × 4 = 12.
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
                I.Description = ICONZ._APELLIDO
                I.FieldName = "Apellido"
                I.FieldType = Constantes.TipoCampo.Caracter
                I.isMandatory = True
                I.Length = 50
                I.Letter = String.Empty
                I.Read_Only = False
                I.SectionType = "E"c
                I.TabIndex = 4
                Struct.Add(I)

                I = New CLS_Template_Fields
                I.Coord_X = 5
                I.Coord_Y = 45
                I.Description = ICONZ._FECHA
                I.FieldName = "Fecha"
                I.FieldType = Constantes.TipoCampo.FechaHora
                I.isMandatory = True
                I.Length = 50
                I.Letter = String.Empty
                I.Read_Only = False
                I.SectionType = "E"c
                I.TabIndex = 8
                Struct.Add(I)

                I = New CLS_Template_Fields
                I.Coord_X = 5
                I.Coord_Y = 65
                I.Description = ICONZ._DESTINO
                I.FieldName = "Dependencia"
                I.FieldType = Constantes.TipoCampo.Caracter
                I.isMandatory = True
                I.Length = 50
                I.Letter = String.Empty
                I.Read_Only = False
                I.SectionType = "E"c
                I.TabIndex = 12
                Struct.Add(I)

                Return Struct
            Catch ex As Exception
                Console.WriteLine(ICONZ._ERROR_LEYENDO & ex.Message)
                Throw ex
            End Try


        End Function
    End Class


End Namespace
