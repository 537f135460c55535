' Describes the internal book AgendaResptasReporte to the internal-book framework: its name,
' description, version, fixed-table flag and field layout. The class holds no data-access object
' or connection string, and none of its members reads or writes records. GetTemplateFieldStruct
' builds a new five-field collection on each call.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

Namespace eBook.BusinessLayer.InternalBooks
    Public Class CLS_ScheduleResptasReportesBAL
        Inherits CLS_InternalBook
        Implements IInternalBook

        ''' <summary>
        ''' BookName and BookDescription return the same text as these constants, but as separate
        ''' literals, so any edit must be made in both places.
        ''' </summary>
        Public Const m_BookName As String = "AgendaResptasReporte"
        Public Const m_BookDescription As String = "Config. Respuestas Reportes Agenda"
        Public Const m_FixedTableName As Boolean = True

        ''' <summary>
        ''' The class declares no instance state of its own, so the constructor has nothing to set
        ''' up.
        ''' </summary>
        Public Sub New()
        End Sub

#Region "IInternalBook Members"

        Public ReadOnly Property BookName() As String Implements IInternalBook.BookName
            Get
                Return "AgendaResptasReporte"
            End Get
        End Property

        Public ReadOnly Property BookDescription() As String Implements IInternalBook.BookDescription
            Get
                Return "Config. Respuestas Reportes Agenda"
            End Get
        End Property

        Public ReadOnly Property Version() As String Implements IInternalBook.Version
            Get
                ' This is the same version string that iScheduleConfig reports.
                Return "V.4.2.8.9"
            End Get
        End Property

        ''' <summary>
        ''' Matches m_FixedTableName.
        ''' </summary>
        Public ReadOnly Property FixedHeaderTable() As Boolean Implements IInternalBook.FixedHeaderTable
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Builds five mandatory descriptors in one column at X 5, with Y from 5 to 85 in steps of
        ''' 20. All of them are in section "E", with BaseField 0 and Length 50. Code_Resp,
        ''' Code_Report and Code_Sch use Buscador_Avanzado, while IdInstancia and IdDetInstancia use
        ''' Alfanumerico. Every field shares TabIndex 5 instead of taking distinct values.
        ''' </summary>
        Public Function GetTemplateFieldStruct() As BusinessLayer.CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
            Dim Template As New CLS_Template_Field_Collection()
            Dim field As New CLS_Template_Fields()

            With field
                .BaseField = 0
                .Coord_X = 5
                .Coord_Y = 5
                .Description = "Code_Resp"
                .FieldName = "Code_Resp"
                .FieldType = eTipocampo.Buscador_Avanzado
                .isMandatory = True
                .Letter = String.Empty
                .Length = 50
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 5
                Template.Add(field)
            End With

            ' Each field gets its own new descriptor object, as in the schedule configuration
            ' book.
            field = New CLS_Template_Fields()
            With field
                .BaseField = 0
                .Coord_X = 5
                .Coord_Y = 25
                .Description = "Code_Report"
                .FieldName = "Code_Report"
                .FieldType = eTipocampo.Buscador_Avanzado
                .isMandatory = True
                .Letter = String.Empty
                .Length = 50
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 5
                Template.Add(field)
            End With

            field = New CLS_Template_Fields()
            With field
                .BaseField = 0
                .Coord_X = 5
                .Coord_Y = 45
                .Description = "Code_Sch"
                .FieldName = "Code_Sch"
                .FieldType = eTipocampo.Buscador_Avanzado
                .isMandatory = True
                .Letter = String.Empty
                .Length = 50
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 5
                Template.Add(field)
            End With

            ' IdInstancia and IdDetInstancia are plain alphanumeric entries of up to 50
            ' characters, not lookups like the three code fields above.
            field = New CLS_Template_Fields()
            With field
                .BaseField = 0
                .Coord_X = 5
                .Coord_Y = 65
                .Description = "IdInstancia"
                .FieldName = "IdInstancia"
                .FieldType = eTipocampo.Alfanumerico
                .isMandatory = True
                .Letter = String.Empty
                .Length = 50
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 5
                Template.Add(field)
            End With

            field = New CLS_Template_Fields()
            With field
                .BaseField = 0
                .Coord_X = 5
                .Coord_Y = 85
                .Description = "IdDetInstancia"
                .FieldName = "IdDetInstancia"
                .FieldType = eTipocampo.Alfanumerico
                .isMandatory = True
                .Letter = String.Empty
                .Length = 50
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 5
                Template.Add(field)
            End With

            'Section_Type = N -> None
            'Section_Type = H -> Header
            'Section_Type = D -> Detail
            'Section_Type = E -> External

            Return Template
        End Function

#End Region

    End Class
End Namespace
