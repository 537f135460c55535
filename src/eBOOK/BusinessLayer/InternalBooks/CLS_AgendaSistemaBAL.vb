Namespace eBook.BusinessLayer.InternalBooks

    ''' <summary>
    ''' Internal book "iAgendaSistema". The system agenda: the book whose activities the default agenda
    ''' configuration (CLS_ScheduleConfigBAL.GetOrInstallDefaultSchedule) shows.
    ''' </summary>
    Public Class CLS_AgendaSistemaBAL
        Inherits CLS_InternalBook
        Implements IInternalBook

        ''' <summary>
        ''' m_BookName is the value BookName returns for IInternalBook. m_BookDescription and
        ''' m_Version likewise back BookDescription and Version.
        ''' </summary>
        Public Const m_BookName As String = "iAgendaSistema"
        Public Const m_BookDescription As String = "Agenda Predeterminada de Sistema"
        Public Const m_Version As String = "1.0"

        Public ReadOnly Property BookName As String Implements IInternalBook.BookName
            Get
                Return m_BookName
            End Get
        End Property

        Public ReadOnly Property BookDescription As String Implements IInternalBook.BookDescription
            Get
                Return m_BookDescription
            End Get
        End Property

        Public ReadOnly Property Version As String Implements IInternalBook.Version
            Get
                Return m_Version
            End Get
        End Property

        ''' <summary>
        ''' Returns True. The search key book returns False because its name has blanks, so its
        ''' tables take the engine's names instead.
        ''' </summary>
        Public ReadOnly Property FixedHeaderTable As Boolean Implements IInternalBook.FixedHeaderTable
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Each array gives a field's name, caption, type and length, with the length written as
        ''' text.
        ''' </summary>
        Public Function GetTemplateFieldStruct() As CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
            ' Both date fields pass "0" as their length. TipoActividad uses
            ' eTipocampo.Buscador_Avanzado rather than a CLS_FIELD_TYPES value, which ties it to
            ' the advanced search, and it has a length of 50. Asunto takes 250 characters, and
            ' Descripcion 1000.
            Return CLS_InternalBookRows.Fields({"Asunto", "Asunto", CLS_FIELD_TYPES.TEXTO, "250"},
                {"TipoActividad", "Tipo de Actividad", eTipocampo.Buscador_Avanzado, "50"},
                {"FechaInicio", "Fecha de Inicio", CLS_FIELD_TYPES.FECHA, "0"},
                {"FechaFin", "Fecha de Fin", CLS_FIELD_TYPES.FECHA, "0"},
                {"Estado", "Estado", CLS_FIELD_TYPES.TEXTO, "50"},
                {"Descripcion", "Descripción", CLS_FIELD_TYPES.TEXTO, "1000"})
        End Function

    End Class

End Namespace
