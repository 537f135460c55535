' Holds the business rules for schedule configuration records of the internal book
' iScheduleConfig, and also describes that book to the internal-book framework. Reads, saves and
' deletes go straight to one data-access object created in the constructor. The connection string
' is stored only on that object, so it must be set before any data call. Save runs validation
' first, then CreateView, then an insert or an update chosen by Id. GetOrInstallDefaultSchedule
' looks up the default agenda by its code. When it is missing, the method gets a book id through a
' second data object that has the same connection string, then inserts a fixed default record.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports System.Windows.Forms

Namespace eBook.BusinessLayer.InternalBooks
    ''' <summary>
    ''' Business layer for the internal book "iScheduleConfig". All data access goes through the
    ''' CLS_ScheduleConfigDAL held in ScheduleConfigDAL. ConnectionString only passes through to that object, and
    ''' GetOrInstallDefaultSchedule also copies it into a second data object.
    ''' </summary>
    Public Class CLS_ScheduleConfigBAL
        Inherits CLS_InternalBook
        Implements IInternalBook

        ''' <summary>
        ''' The IInternalBook properties below return their own literals instead of these constants.
        ''' BookName matches m_BookName, but BookDescription and Version return text that differs
        ''' from m_BookDescription and m_Version, so each value must be edited where it is used.
        ''' </summary>
        Public Const m_BookName As String = "iScheduleConfig"
        Public Const m_BookDescription As String = "Configuracion de Agendas"
        Public Const m_Version = "4.2.8.9"
        ''' <summary>
        ''' GetOrInstallDefaultSchedule looks up and inserts the default agenda configuration under
        ''' this code. The same text is also passed there as a literal to GetBookId, so both must
        ''' change together.
        ''' </summary>
        Public Const m_DefaultAgendaCode As String = "iAgendaSistema"

        ''' <summary>
        ''' Every method shares this one data-access object, and it is assigned only in the
        ''' constructor.
        ''' </summary>
        Private Property ScheduleConfigDAL As CLS_ScheduleConfigDAL

        Public Const m_FixedTableName As Boolean = True

        Public Sub New()
            ScheduleConfigDAL = New CLS_ScheduleConfigDAL
        End Sub

        ''' <summary>
        ''' This property passes straight through to the data-access object, and this class keeps no
        ''' copy. GetOrInstallDefaultSchedule reads it to configure CLS_Conf_Bloq, so set it before
        ''' calling that method.
        ''' </summary>
        Public Property ConnectionString() As String
            Get
                Return ScheduleConfigDAL.ConnectionString
            End Get
            Set(ByVal value As String)
                ScheduleConfigDAL.ConnectionString = value
            End Set
        End Property

#Region "CRUD"

        Public Function GetScheduleConfig(Id As Integer) As CLS_ScheduleConfigInfo
            Return ScheduleConfigDAL.GetScheduleConfig(Id)
        End Function

        ''' <summary>
        ''' This looks up a record by its configuration code. GetOrInstallDefaultSchedule calls the
        ''' same data-layer lookup directly rather than through this method.
        ''' </summary>
        Public Function GetScheduleConfig(Code As String) As CLS_ScheduleConfigInfo
            Return ScheduleConfigDAL.GetScheduleConfig(Code)
        End Function

        ''' <summary>
        ''' Returns True only when every check passes, and the checks stop at the first failure, so
        ''' only one message appears even if several fields are missing. A failed check throws, the
        ''' exception is caught here and shown in a warning dialog, and the function ends without a
        ''' Return, so it yields False. Callers therefore get no exception and no reason, only
        ''' False.
        ''' </summary>
        Public Function ConfigurationIsValid(ByVal ConfigurationInfo As CLS_ScheduleConfigInfo) As Boolean
            Try
                If ConfigurationInfo Is Nothing Then
                    Throw New Exception("No se puede validar Configuracion, porque no fue Instanciada, razon por la cual su Estado es Nulo")
                End If

                ' Val reads the book id as a number, so 0 and negative values fail. For example,
                ' BookId 12 passes, while 0 shows the book-required message.
                If Val(ConfigurationInfo.BookId) <= 0 Then
                    Throw New Exception("Libro Interno No ha sido Definido, es Obligatorio")
                End If

                ' IsNullOrEmpty rejects Nothing and zero-length text, but it accepts a code made
                ' only of spaces.
                If String.IsNullOrEmpty(ConfigurationInfo.Code) Then
                    Throw New Exception("Codigo de Configuracion es Obligatorio")
                End If

                If String.IsNullOrEmpty(CStr(ConfigurationInfo.Id)) Then
                    Throw New Exception("Codigo de Configuracion es Obligatorio")
                End If


                If String.IsNullOrEmpty(ConfigurationInfo.Name) Then
                    Throw New Exception("Nombre de Configuracion es Obligatorio")
                End If

                Return True

            Catch ex As Exception
                MessageBox.Show("No se guardo Configuracion de Agenda, porque presento el siguiente Error en Validacion : " & ex.Message,
                                "Advertencia Validacion de Configuracion de Agenda", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

        End Function

        ''' <summary>
        ''' Returns the record id on success. It returns -1 when validation fails or when an update
        ''' touches no row. An exception shows an information dialog, after which the function falls
        ''' through and returns 0, the Integer default, so callers must treat both 0 and -1 as
        ''' failure.
        ''' </summary>
        Public Function Save(ScheduleConfigInfo As CLS_ScheduleConfigInfo) As Integer
            Try
                If ConfigurationIsValid(ScheduleConfigInfo) Then
                    ' CreateView runs before the row is written, for both new and existing
                    ' records. An exception from it goes to the Catch below and stops the save.
                    ScheduleConfigDAL.CreateView(ScheduleConfigInfo)

                    ' An Id of 0 marks a new record, and any other value, including a negative
                    ' one, goes to Update.
                    If ScheduleConfigInfo.Id = 0 Then
                        ' The insert result is returned unchanged, and its meaning is set by the
                        ' data layer.
                        Return ScheduleConfigDAL.Insert(ScheduleConfigInfo)
                    Else
                        ' Update's result is read as an affected-row count. For Id 7, a result of
                        ' 1 returns 7 and a result of 0 returns -1.
                        Return If(ScheduleConfigDAL.Update(ScheduleConfigInfo) > 0, ScheduleConfigInfo.Id, -1)
                    End If
                Else
                    Return -1
                End If
            Catch ex As Exception
                MessageBox.Show("No se guardo Configuracion de Agenda, porque presento el siguiente Error : " & ex.Message,
                                "Guardando registro de Configuracion de Agenda", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Function

        ''' <summary>
        ''' There is no validation or confirmation here, and the data layer's result is returned
        ''' unchanged.
        ''' </summary>
        Public Function Delete(ConfigurationID As Integer) As Integer
            Return ScheduleConfigDAL.Delete(ConfigurationID)
        End Function
#End Region

        ''' <summary>
        ''' Returns the id of the default agenda configuration and creates the record when it is
        ''' absent. Unlike Save, the new record skips ConfigurationIsValid and CreateView and goes
        ''' straight to Insert. Failures are not caught here, so they reach the caller as exceptions
        ''' rather than dialogs.
        ''' </summary>
        Public Function GetOrInstallDefaultSchedule() As Integer
            Dim scheduleInfo As CLS_ScheduleConfigInfo
            scheduleInfo = ScheduleConfigDAL.GetScheduleConfig(m_DefaultAgendaCode)

            ' AndAlso stops Id from being read when the lookup returned Nothing. A record found
            ' with an Id of 0 or less counts as missing, so a new one is installed.
            If Not scheduleInfo Is Nothing AndAlso scheduleInfo.Id > 0 Then Return scheduleInfo.Id
            ' The helper takes this object's connection string when it is created, so both data
            ' objects work with the same connection string.
            Dim confide_Bloq = New DataLayer.CLS_Conf_Bloq With {.ConnectionString = ConnectionString}

            ' Si existe la configuracion se sale
            Dim bookId As Integer = confide_Bloq.GetBookId("iAgendaSistema")

            ' If GetBookId returns 0 or less, the method throws instead of inserting a record.
            If (bookId > 0) Then
                scheduleInfo = New CLS_ScheduleConfigInfo
                scheduleInfo.BookId = bookId
                scheduleInfo.Code = m_DefaultAgendaCode
                scheduleInfo.Description = "Agenda Predeterminada de Sistema"
                scheduleInfo.Name = "Agendario Sistema"
                scheduleInfo.Notificar = True
                scheduleInfo.EsAvanzada = "N"
                ' Whatever Insert returns is passed on without being checked.
                Return ScheduleConfigDAL.Insert(scheduleInfo)
            Else
                Throw New Exception("No se Pudo Instalar Libro : " & m_DefaultAgendaCode)
            End If
        End Function

        ''' <summary>
        ''' The whole criteria object is handed to the data layer, which decides which of its
        ''' properties filter the result.
        ''' </summary>
        Public Function FindBy(ScheduleConfigInfo As CLS_ScheduleConfigInfo) As List(Of CLS_ScheduleConfigInfo)
            Return ScheduleConfigDAL.FindBy(ScheduleConfigInfo)
        End Function

        Public Function GetSimpleHelpTable() As DataTable
            Return ScheduleConfigDAL.GetSimpleHelpTable()
        End Function

#Region "IInternalBook Members"

        Public ReadOnly Property BookName() As String Implements IInternalBook.BookName
            Get
                Return "iScheduleConfig"
            End Get
        End Property

        Public ReadOnly Property BookDescription() As String Implements IInternalBook.BookDescription
            Get
                Return "Configuracion de Agendario"
            End Get
        End Property

        ''' <summary>
        ''' This value carries a "V." prefix that m_Version lacks.
        ''' </summary>
        Public ReadOnly Property Version() As String Implements IInternalBook.Version
            Get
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
        ''' Builds this book's field layout from 21 descriptors placed in one column at X 5. Y rises
        ''' by 20 from 5 to 405, and every descriptor is in section "E". TabIndex rises by 5 from 0
        ''' to 95, except IsAllDayEventStr, which takes 47. Only Id, Code and Name are marked
        ''' mandatory, and ConfigurationIsValid makes its own checks without reading these flags.
        ''' When adding a field, continue the Y step of 20 and choose an unused TabIndex.
        ''' </summary>
        Public Function GetTemplateFieldStruct() As BusinessLayer.CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
            Dim Template As New CLS_Template_Field_Collection()
            Dim field As New CLS_Template_Fields()

            With field
                ' Id, Code, Description, Name and StrEventState take BaseField values 1 to 5, and
                ' every other field uses 0.
                .BaseField = 1
                .Coord_X = 5
                .Coord_Y = 5
                .Description = "Id"
                .FieldName = "Id"
                .FieldType = eTipocampo.Numerico
                .isMandatory = True
                ' Id is the only field in this template that sets no Length.
                .Letter = String.Empty
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 0
                Template.Add(field)
            End With

            ' A new descriptor is created before each field, so every entry added to the
            ' collection is its own object rather than the one added before it.
            field = New CLS_Template_Fields()
            With field
                .BaseField = 2
                .Coord_X = 5
                .Coord_Y = 25
                .Description = "Codigo de Configuracion de Agenda"
                .FieldName = "Code"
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
                .BaseField = 3
                .Coord_X = 5
                .Coord_Y = 45
                .Description = "Descripcion Configuracion de Agenda"
                .FieldName = "Description"
                .FieldType = eTipocampo.Alfanumerico
                .isMandatory = False
                .Letter = String.Empty
                .Length = 500
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 10
                Template.Add(field)
            End With

            field = New CLS_Template_Fields()
            With field
                .BaseField = 4
                .Coord_X = 5
                .Coord_Y = 65
                .Description = "Nombre Configuracion de Agenda"
                .FieldName = "Name"
                .FieldType = eTipocampo.Buscador_Avanzado
                .isMandatory = True
                .Letter = "A"
                .Length = 50
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 15
                Template.Add(field)
            End With

            field = New CLS_Template_Fields()
            With field
                .BaseField = 0
                .Coord_X = 5
                .Coord_Y = 85
                .Description = "Libro Relacionado"
                .FieldName = "Book"
                .FieldType = eTipocampo.Buscador_Avanzado
                .isMandatory = False
                .Letter = "D"
                .Length = 50
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 20
                Template.Add(field)
            End With

            field = New CLS_Template_Fields()
            With field
                .BaseField = 0
                .Coord_X = 5
                .Coord_Y = 105
                .Description = "Blonques Configurados"
                .FieldName = "BookBloq"
                .FieldType = eTipocampo.Buscador_Avanzado
                .isMandatory = False
                .Letter = "N"
                .Length = 50
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 25
                Template.Add(field)
            End With

            field = New CLS_Template_Fields()
            With field
                .BaseField = 0
                .Coord_X = 5
                .Coord_Y = 125
                .Description = "Camp. Configurados"
                .FieldName = "Book_Camp"
                .FieldType = eTipocampo.Buscador_Avanzado
                .isMandatory = False
                .Letter = "C"
                .Length = 50
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 30
                Template.Add(field)
            End With

            field = New CLS_Template_Fields()
            With field
                .BaseField = 0
                .Coord_X = 5
                .Coord_Y = 145
                ' CalendarType is the first field to set a DefaultValue. Every DefaultValue in
                ' this template is the string "0".
                .DefaultValue = "0"
                .Description = "Tipo calendario Evento"
                .FieldName = "CalendarType"
                .FieldType = eTipocampo.Buscador_Avanzado
                .isMandatory = False
                .Letter = "L"
                .Length = 50
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 35
                Template.Add(field)
            End With

            field = New CLS_Template_Fields()
            With field
                .BaseField = 5
                .Coord_X = 5
                .Coord_Y = 165
                .Description = "StrEventState"
                .FieldName = "StrEventState"
                .FieldType = eTipocampo.Alfanumerico
                .isMandatory = False
                .Letter = String.Empty
                .Length = 500
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 40
                Template.Add(field)
            End With

            field = New CLS_Template_Fields()
            With field
                .BaseField = 0
                .Coord_X = 5
                .Coord_Y = 185
                .DefaultValue = "0"
                .Description = "Recurrente"
                .FieldName = "IsRecurrentStr"
                .FieldType = eTipocampo.ComboBox
                .isMandatory = False
                .Letter = "L"
                .Length = 50
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 45
                Template.Add(field)
            End With

            field = New CLS_Template_Fields()
            With field
                .BaseField = 0
                .Coord_X = 5
                .Coord_Y = 205
                .DefaultValue = "0"
                .Description = "IsAllDayEventStr"
                .FieldName = "IsAllDayEventStr"
                .FieldType = eTipocampo.ComboBox
                .isMandatory = False
                .Letter = "L"
                .Length = 50
                .Read_Only = False
                .SectionType = "E"
                ' A TabIndex of 47 places this field between IsRecurrentStr at 45 and
                ' RecurrenceInfo at 50 without shifting the later values.
                .TabIndex = 47
                Template.Add(field)
            End With

            field = New CLS_Template_Fields()
            With field
                .BaseField = 0
                .Coord_X = 5
                .Coord_Y = 225
                .Description = "RecurrenceInfo"
                .FieldName = "RecurrenceInfo"
                .FieldType = eTipocampo.Alfanumerico
                .isMandatory = False
                .Letter = String.Empty
                .Length = 500
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 50
                Template.Add(field)
            End With

            field = New CLS_Template_Fields()
            With field
                .BaseField = 0
                .Coord_X = 5
                .Coord_Y = 245
                .Description = "XMLIntface"
                .FieldName = "XMLIntface"
                .FieldType = eTipocampo.Alfanumerico
                .isMandatory = False
                .Letter = String.Empty
                .Length = 500
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 55
                Template.Add(field)
            End With

            field = New CLS_Template_Fields()
            With field
                .BaseField = 0
                .Coord_X = 5
                .Coord_Y = 265
                .Description = "ProcUnLockXML"
                .FieldName = "ProcUnLockXML"
                .FieldType = eTipocampo.Alfanumerico
                .isMandatory = False
                .Letter = String.Empty
                .Length = 500
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 60
                Template.Add(field)
            End With

            field = New CLS_Template_Fields()
            With field
                .BaseField = 0
                .Coord_X = 5
                .Coord_Y = 285
                .DefaultValue = "0"
                .Description = "FontSize"
                .FieldName = "FontSize"
                .FieldType = eTipocampo.Buscador_Avanzado
                .isMandatory = False
                .Letter = String.Empty
                .Length = 50
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 65
                Template.Add(field)
            End With

            field = New CLS_Template_Fields()
            With field
                .BaseField = 0
                .Coord_X = 5
                .Coord_Y = 305
                .DefaultValue = "0"
                .Description = "Width"
                .FieldName = "Width"
                .FieldType = eTipocampo.Buscador_Avanzado
                .isMandatory = False
                .Letter = String.Empty
                .Length = 50
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 70
                Template.Add(field)
            End With

            field = New CLS_Template_Fields()
            With field
                .BaseField = 0
                .Coord_X = 5
                .Coord_Y = 325
                .DefaultValue = "0"
                .Description = "Height"
                .FieldName = "Height"
                .FieldType = eTipocampo.Buscador_Avanzado
                .isMandatory = False
                .Letter = String.Empty
                .Length = 50
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 75
                Template.Add(field)
            End With

            field = New CLS_Template_Fields()
            With field
                .BaseField = 0
                .Coord_X = 5
                .Coord_Y = 345
                .DefaultValue = "0"
                .Description = "BordeIzq"
                .FieldName = "BordeIzq"
                .FieldType = eTipocampo.Buscador_Avanzado
                .isMandatory = False
                .Letter = String.Empty
                .Length = 50
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 80
                Template.Add(field)
            End With

            field = New CLS_Template_Fields()
            With field
                .BaseField = 0
                .Coord_X = 5
                .Coord_Y = 365
                .DefaultValue = "0"
                .Description = "BordeDer"
                .FieldName = "BordeDer"
                .FieldType = eTipocampo.Buscador_Avanzado
                .isMandatory = False
                .Letter = String.Empty
                .Length = 50
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 85
                Template.Add(field)
            End With

            field = New CLS_Template_Fields()
            With field
                .BaseField = 0
                .Coord_X = 5
                .Coord_Y = 385
                .DefaultValue = "0"
                .Description = "EventDueDateFeld"
                .FieldName = "EventDueDateFeld"
                .FieldType = eTipocampo.Buscador_Avanzado
                .isMandatory = False
                .Letter = String.Empty
                .Length = 50
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 90
                Template.Add(field)
            End With

            field = New CLS_Template_Fields()
            With field
                .BaseField = 0
                .Coord_X = 5
                .Coord_Y = 405
                .Description = "EsAvanzada"
                .FieldName = "EsAvanzada"
                .FieldType = eTipocampo.Alfanumerico
                .isMandatory = False
                .Letter = String.Empty
                ' A Length of 1 matches the single-character "N" that GetOrInstallDefaultSchedule
                ' writes for EsAvanzada.
                .Length = 1
                .Read_Only = False
                .SectionType = "E"
                .TabIndex = 95
                Template.Add(field)
            End With

            'Section_Type = N -> None
            'Section_Type = H -> Header
            'Section_Type = D -> Detail
            'Section_Type = E -> External

            Return Template
        End Function

        ''' <summary>
        ''' Any exception from the data layer is replaced by a new Exception whose message wraps the
        ''' original message. Only the message is carried over, not the original exception or its
        ''' stack trace.
        ''' </summary>
        Public Function GetSchedulesConfig() As DataTable
            Try
                Return ScheduleConfigDAL.GetSchedulesConfig()
            Catch ex As Exception
                Throw New Exception(String.Format("No se pudo obtener Configuraciones de Agendas : {0} ", ex.Message))
            End Try
        End Function

#End Region

    End Class
End Namespace
