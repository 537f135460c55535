' Holds the fixed name and entry template of an internal book with seven fields: a person's name,
' an association name, Cargos, a date, an expiry date and two amounts. Only the first two fields
' are mandatory and the other five may be left empty. As in the other book classes here, a shared
' function and an instance property both return the constant name. GetTemplateFieldStruct returns
' a newly built collection each time it is called.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer

Namespace eBook.BusinessLayer

    Public Class CLS_RH_HIST_ASOCIACIONES
        Inherits CLS_InternalBook

        ''' <summary>
        ''' A single constant backs both accessors, so renaming the book means changing only this
        ''' value.
        ''' </summary>
        Public Const m_BookName As String = "RH_Asociaciones_Sist"

        Public Shared Function getBookName() As String
            Return m_BookName
        End Function

        ''' <summary>
        ''' Gives code that holds an instance the same name that getBookName returns without one.
        ''' </summary>
        Public ReadOnly Property BookName As String
            Get
                Return m_BookName
            End Get
        End Property

        ''' <summary>
        ''' Entries are added in tab order, so the collection's order matches the on-screen order. Y
        ''' starts at 5 and grows by 20, and the tab index starts at 0 and grows by 4, which puts
        ''' the seventh entry at Y = 5 + 6 × 20 = 125 with tab index 24.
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

                ' The association name has Length 250 while the person's name has 50, and it is
                ' the last mandatory entry in this template.
                I = New CLS_Template_Fields
                I.Coord_X = 5
                I.Coord_Y = 25
                I.Description = ICONZ._ASOCIACIONES
                I.FieldName = "Nombre_Asociacion"
                I.FieldType = Constantes.TipoCampo.Caracter
                I.isMandatory = True
                I.Length = 250
                I.Letter = String.Empty
                I.Read_Only = False
                I.SectionType = "E"c
                I.TabIndex = 4
                Struct.Add(I)

                I = New CLS_Template_Fields
                I.Coord_X = 5
                I.Coord_Y = 45
                ' Unlike the other captions in this template, this one is a literal string and is
                ' not taken from ICONZ.
                I.Description = "Cargos"
                I.FieldName = "Cargos"
                I.FieldType = Constantes.TipoCampo.Numero
                I.isMandatory = False
                I.Length = 250
                I.Letter = String.Empty
                I.Read_Only = False
                I.SectionType = "E"c
                I.TabIndex = 8
                Struct.Add(I)

                ' Both date entries use FechaHora and are optional, so the template requires
                ' neither date.
                I = New CLS_Template_Fields
                I.Coord_X = 5
                I.Coord_Y = 65
                I.Description = ICONZ._FECHA
                I.FieldName = "Fecha"
                I.FieldType = Constantes.TipoCampo.FechaHora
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


                ' Each entry starts from a new CLS_Template_Fields instance, so no two entries in
                ' the collection share one object.
                I = New CLS_Template_Fields
                I.Coord_X = 5
                I.Coord_Y = 105
                I.Description = ICONZ._MONTO_FONARPE1
                I.FieldName = "Monto_Fonarpe1"
                I.FieldType = Constantes.TipoCampo.Numero
                I.isMandatory = False
                I.Length = 50
                I.Letter = String.Empty
                I.Read_Only = False
                I.SectionType = "E"c
                I.TabIndex = 20
                Struct.Add(I)

                I = New CLS_Template_Fields
                I.Coord_X = 5
                I.Coord_Y = 125
                I.Description = ICONZ._MONTO_FONARPE2
                I.FieldName = "Monto_Fonarpe2"
                I.FieldType = Constantes.TipoCampo.Numero
                I.isMandatory = False
                I.Length = 250
                I.Letter = String.Empty
                I.Read_Only = False
                I.SectionType = "E"c
                I.TabIndex = 24
                Struct.Add(I)


                Return Struct
            Catch ex As Exception
                ' Errors are written to the console after the ICONZ error prefix and rethrown to
                ' the caller.
                Console.WriteLine(ICONZ._ERROR_LEYENDO & ex.Message)
                Throw ex
            End Try


        End Function
    End Class


End Namespace
