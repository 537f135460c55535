' Gives an internal book its fixed name and a seven-entry template: a name, a Monday entry, an
' Enunciado number, a program type, an expiry date, a state number and an exception number. Five
' of the seven entries are mandatory, and only Tipo_Programa and Fecha_Vencimiento are optional. A
' single constant holds the name, and both the shared getBookName and the instance BookName return
' it. GetTemplateFieldStruct builds the field list afresh on each call.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer

Namespace eBook.BusinessLayer

    Public Class CLS_RH_HORARIO_DISP
        Inherits CLS_InternalBook

        ''' <summary>
        ''' This constant is the only source of the name for both the shared and the instance
        ''' accessor.
        ''' </summary>
        Public Const m_BookName As String = "RH_HorDisp_Sist"

        Public Shared Function getBookName() As String
            Return m_BookName
        End Function

        Public ReadOnly Property BookName As String
            Get
                Return m_BookName
            End Get
        End Property

        ''' <summary>
        ''' All entries share X = 5 and step down the form in 20-unit rows from Y = 5, with tab
        ''' indexes spaced by 4. The last entry therefore lands at Y = 5 + 6 × 20 = 125 with tab
        ''' index 6 × 4 = 24.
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
                I.Description = ICONZ._LUNES
                I.FieldName = "Lunes"
                I.FieldType = Constantes.TipoCampo.Caracter
                I.isMandatory = True
                I.Length = 50
                I.Letter = String.Empty
                I.Read_Only = False
                I.SectionType = "E"c
                I.TabIndex = 4
                Struct.Add(I)

                ' Enunciado, Estado and Excepcion are typed Numero and mandatory, so the template
                ' demands a numeric value for each of them.
                I = New CLS_Template_Fields
                I.Coord_X = 5
                I.Coord_Y = 45
                I.Description = ICONZ._ENUNCIADO_RH_HORA_DISP
                I.FieldName = "Enunciado"
                I.FieldType = Constantes.TipoCampo.Numero
                I.isMandatory = True
                I.Length = 50
                I.Letter = String.Empty
                I.Read_Only = False
                I.SectionType = "E"c
                I.TabIndex = 8
                Struct.Add(I)

                ' Tipo_Programa and the expiry date that follows it are the only entries here with
                ' isMandatory set to False.
                I = New CLS_Template_Fields
                I.Coord_X = 5
                I.Coord_Y = 65
                I.Description = ICONZ._TIPO_PROGRAMA
                I.FieldName = "Tipo_Programa"
                I.FieldType = Constantes.TipoCampo.Caracter
                I.isMandatory = False
                I.Length = 50
                I.Letter = String.Empty
                I.Read_Only = False
                I.SectionType = "E"c
                I.TabIndex = 12
                Struct.Add(I)

                I = New CLS_Template_Fields
                I.Coord_X = 5
                I.Coord_Y = 85
                I.Description = ICONZ._FEC_VENCIMIENTO
                I.FieldName = "Fecha_Vencimiento"
                I.FieldType = Constantes.TipoCampo.FechaHora
                I.isMandatory = False
                I.Length = 50
                I.Letter = String.Empty
                I.Read_Only = False
                I.SectionType = "E"c
                I.TabIndex = 16
                Struct.Add(I)

                ' A fresh instance is created before each block, so setting this entry's
                ' properties cannot alter the entry added just before it.
                I = New CLS_Template_Fields
                I.Coord_X = 5
                I.Coord_Y = 105
                I.Description = ICONZ._ESTADO_OBJ
                I.FieldName = "Estado"
                I.FieldType = Constantes.TipoCampo.Numero
                I.isMandatory = True
                I.Length = 50
                I.Letter = String.Empty
                I.Read_Only = False
                I.SectionType = "E"c
                I.TabIndex = 20
                Struct.Add(I)

                I = New CLS_Template_Fields
                I.Coord_X = 5
                I.Coord_Y = 125
                I.Description = ICONZ._EXCEPCION
                I.FieldName = "Excepcion"
                I.FieldType = Constantes.TipoCampo.Numero
                I.isMandatory = True
                I.Length = 50
                I.Letter = String.Empty
                I.Read_Only = False
                I.SectionType = "E"c
                I.TabIndex = 24
                Struct.Add(I)

                Return Struct
            Catch ex As Exception
                ' Any exception is written to the console after the ICONZ error prefix and
                ' rethrown, so no partial list is returned.
                Console.WriteLine(ICONZ._ERROR_LEYENDO & ex.Message)
                Throw ex
            End Try


        End Function
    End Class


End Namespace
