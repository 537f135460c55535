' Describes and maintains the schedule settings book that lives in a database header table: it
' reports the book's identity, lists the form fields that make up its header, and writes or seeds
' the settings record. Save and CreateInitialCatalog both find the header table by looking up
' m_BookName through CLS_Book.GetBook. Each then counts the rows of that table to choose what to
' do. Save sends the info object to CLS_ScheduleUserBookConfigurationDAL for an update when rows
' exist and for an insert when the table is empty, while CreateInitialCatalog only inserts a
' default row into an empty table. Reading goes through the same data layer class.
Imports System
Imports System.Windows.Forms
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace eBook.BusinessLayer.InternalBooks

''' <summary>
''' Plugs the schedule settings into the internal-book framework through IInternalBook. The Shared
''' members Save and GetEntityObject can be called without an instance, while the interface members
''' and the seeding step need one.
''' </summary>
Public Class CLS_ScheduleUserBookConfigurationBAL
    Inherits CLS_InternalBook
    Implements IInternalBook


    ''' <summary>
    ''' Key passed to CLS_Book.GetBook in Save and CreateInitialCatalog; renaming it changes which
    ''' book record, and so which header table, both methods act on.
    ''' </summary>
    Public Const m_BookName As String = "iScheduleUserConfig"
    Public Const m_BookDescription As String = "Config. Colores de la Agenda"
    ''' <summary>
    ''' FixedHeaderTable returns a literal True rather than reading this constant, so changing the
    ''' constant alone leaves that property as it is.
    ''' </summary>
    Public Const m_FixedTableName As Boolean = True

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
            Return "0.1"
        End Get
    End Property

    Public ReadOnly Property FixedHeaderTable As Boolean Implements IInternalBook.FixedHeaderTable
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Builds the header layout from scratch on every call, with one CLS_Template_Fields per
    ''' column, in on-screen order. Every entry sits at Coord_X 5, and Coord_Y grows by 20 per
    ''' entry, from 5 for the first to 425 for the twenty-second, so a field inserted in the middle
    ''' needs every later Y shifted by 20 to avoid overlap. All entries share TabIndex 5 and
    ''' SectionType E. The FieldName values are the column names that CreateInitialCatalog's insert
    ''' and the XML reader in CLS_ScheduleUserConfiguration also spell out, so renaming one means
    ''' changing it in each of those places.
    ''' </summary>
    Public Function GetTemplateFieldStruct() As CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
        Dim localStructCollection As New CLS_Template_Field_Collection
        Dim localStruct As CLS_Template_Fields

        ' The hours are declared as varchar of length 50, like every text setting here, so the
        ' template itself puts no numeric check on them.
        localStruct = New CLS_Template_Fields
        localStruct.BaseField = 0
        localStruct.Coord_X = 5
        localStruct.Coord_Y = 5
        localStruct.Description = "Hora Inicio Jornada Laboral"
        localStruct.FieldName = "m_InitialHour"
        localStruct.FieldType = "varchar"
        localStruct.isMandatory = True
        localStruct.Letter = String.Empty
        localStruct.Length = 50
        localStruct.Read_Only = False
        localStruct.SectionType = "E"c
        localStruct.TabIndex = 5
        localStructCollection.Add(localStruct)

        localStruct = New CLS_Template_Fields
        localStruct.BaseField = 0
        localStruct.Coord_X = 5
        localStruct.Coord_Y = 25
        localStruct.Description = "Hora Final Jornada Laboral"
        localStruct.FieldName = "m_FinalHour"
        localStruct.FieldType = "varchar"
        localStruct.isMandatory = True
        localStruct.Letter = String.Empty
        localStruct.Length = 50
        localStruct.Read_Only = False
        localStruct.SectionType = "E"c
        localStruct.TabIndex = 5
        localStructCollection.Add(localStruct)

        localStruct = New CLS_Template_Fields
        localStruct.BaseField = 0
        localStruct.Coord_X = 5
        localStruct.Coord_Y = 45
        localStruct.Description = "Intervalo en Minutos entre Fechas"
        localStruct.FieldName = "m_Interval"
        ' Stored as varchar although the value is numeric; CInt is what turns it into a number
        ' when CLS_ScheduleUserConfiguration reads the XML copy, and it throws on non-numeric
        ' text.
        localStruct.FieldType = "varchar"
        localStruct.isMandatory = True
        localStruct.Letter = String.Empty
        localStruct.Length = 50
        localStruct.Read_Only = False
        localStruct.SectionType = "E"c
        localStruct.TabIndex = 5
        localStructCollection.Add(localStruct)

        localStruct = New CLS_Template_Fields
        localStruct.BaseField = 0
        localStruct.Coord_X = 5
        localStruct.Coord_Y = 65
        localStruct.Description = "Dias Anticipación"
        localStruct.FieldName = "m_AnticipationDays"
        localStruct.FieldType = "varchar"
        localStruct.isMandatory = True
        localStruct.Letter = String.Empty
        localStruct.Length = 50
        localStruct.Read_Only = False
        localStruct.SectionType = "E"c
        localStruct.TabIndex = 5
        localStructCollection.Add(localStruct)

        localStruct = New CLS_Template_Fields
        localStruct.BaseField = 0
        localStruct.Coord_X = 5
        localStruct.Coord_Y = 85
        localStruct.Description = "Ver Ultimas Actividades Expiradas"
        localStruct.FieldName = "m_ViewExpiredActivities"
        ' The flag is stored as text too; the XML reader turns it into a Boolean with CBool.
        localStruct.FieldType = "varchar"
        localStruct.isMandatory = True
        localStruct.Letter = String.Empty
        localStruct.Length = 50
        localStruct.Read_Only = False
        localStruct.SectionType = "E"c
        localStruct.TabIndex = 5
        localStructCollection.Add(localStruct)

        localStruct = New CLS_Template_Fields
        localStruct.BaseField = 0
        localStruct.Coord_X = 5
        localStruct.Coord_Y = 105
        localStruct.Description = "Color Duración"
        ' The XML reader treats each color column as the signed 32-bit value from Color.ToArgb in
        ' text form, so 50 characters are ample: the longest such value, -2147483648, has 11.
        localStruct.FieldName = "m_DurationColor"
        localStruct.FieldType = "varchar"
        localStruct.isMandatory = True
        localStruct.Letter = String.Empty
        localStruct.Length = 50
        localStruct.Read_Only = False
        localStruct.SectionType = "E"c
        localStruct.TabIndex = 5
        localStructCollection.Add(localStruct)

        localStruct = New CLS_Template_Fields
        localStruct.BaseField = 0
        localStruct.Coord_X = 5
        localStruct.Coord_Y = 125
        localStruct.Description = "Color Texto"
        localStruct.FieldName = "m_TextColor"
        localStruct.FieldType = "varchar"
        localStruct.isMandatory = True
        localStruct.Letter = String.Empty
        localStruct.Length = 50
        localStruct.Read_Only = False
        localStruct.SectionType = "E"c
        localStruct.TabIndex = 5
        localStructCollection.Add(localStruct)

        localStruct = New CLS_Template_Fields
        localStruct.BaseField = 0
        localStruct.Coord_X = 5
        localStruct.Coord_Y = 145
        localStruct.Description = "Color de Fondo"
        localStruct.FieldName = "m_BackgroundColor"
        localStruct.FieldType = "varchar"
        localStruct.isMandatory = True
        localStruct.Letter = String.Empty
        localStruct.Length = 50
        localStruct.Read_Only = False
        localStruct.SectionType = "E"c
        localStruct.TabIndex = 5
        localStructCollection.Add(localStruct)

        localStruct = New CLS_Template_Fields
        localStruct.BaseField = 0
        localStruct.Coord_X = 5
        localStruct.Coord_Y = 165
        localStruct.Description = "Color Duración en Ejecución"
        localStruct.FieldName = "m_DurationInProcessColor"
        localStruct.FieldType = "varchar"
        localStruct.isMandatory = True
        localStruct.Letter = String.Empty
        localStruct.Length = 50
        localStruct.Read_Only = False
        localStruct.SectionType = "E"c
        localStruct.TabIndex = 5
        localStructCollection.Add(localStruct)

        localStruct = New CLS_Template_Fields
        localStruct.BaseField = 0
        localStruct.Coord_X = 5
        localStruct.Coord_Y = 185
        localStruct.Description = "Color Texto en Ejecución"
        localStruct.FieldName = "m_TextInProcessColor"
        localStruct.FieldType = "varchar"
        localStruct.isMandatory = True
        localStruct.Letter = String.Empty
        localStruct.Length = 50
        localStruct.Read_Only = False
        localStruct.SectionType = "E"c
        localStruct.TabIndex = 5
        localStructCollection.Add(localStruct)

        localStruct = New CLS_Template_Fields
        localStruct.BaseField = 0
        localStruct.Coord_X = 5
        localStruct.Coord_Y = 205
        localStruct.Description = "Color Fondo en Ejecución"
        localStruct.FieldName = "m_BackgroundInProcessColor"
        localStruct.FieldType = "varchar"
        localStruct.isMandatory = True
        localStruct.Letter = String.Empty
        localStruct.Length = 50
        localStruct.Read_Only = False
        localStruct.SectionType = "E"c
        localStruct.TabIndex = 5
        localStructCollection.Add(localStruct)

        localStruct = New CLS_Template_Fields
        localStruct.BaseField = 0
        localStruct.Coord_X = 5
        localStruct.Coord_Y = 225
        localStruct.Description = "Color Duración Terminado"
        localStruct.FieldName = "m_DurationFinishedColor"
        localStruct.FieldType = "varchar"
        localStruct.isMandatory = True
        localStruct.Letter = String.Empty
        localStruct.Length = 50
        localStruct.Read_Only = False
        localStruct.SectionType = "E"c
        localStruct.TabIndex = 5
        localStructCollection.Add(localStruct)

        localStruct = New CLS_Template_Fields
        localStruct.BaseField = 0
        localStruct.Coord_X = 5
        localStruct.Coord_Y = 245
        localStruct.Description = "Color Texto Terminado"
        localStruct.FieldName = "m_TextFinishedColor"
        localStruct.FieldType = "varchar"
        localStruct.isMandatory = True
        localStruct.Letter = String.Empty
        localStruct.Length = 50
        localStruct.Read_Only = False
        localStruct.SectionType = "E"c
        localStruct.TabIndex = 5
        localStructCollection.Add(localStruct)

        localStruct = New CLS_Template_Fields
        localStruct.BaseField = 0
        localStruct.Coord_X = 5
        localStruct.Coord_Y = 265
        localStruct.Description = "Color Fondo Terminado"
        localStruct.FieldName = "m_BackgroundFinishedColor"
        localStruct.FieldType = "varchar"
        localStruct.isMandatory = True
        localStruct.Letter = String.Empty
        localStruct.Length = 50
        localStruct.Read_Only = False
        localStruct.SectionType = "E"c
        localStruct.TabIndex = 5
        localStructCollection.Add(localStruct)

        localStruct = New CLS_Template_Fields
        localStruct.BaseField = 0
        localStruct.Coord_X = 5
        localStruct.Coord_Y = 285
        localStruct.Description = "Color Duración en Pausa"
        localStruct.FieldName = "m_DurationCancelledColor"
        localStruct.FieldType = "varchar"
        localStruct.isMandatory = True
        localStruct.Letter = String.Empty
        localStruct.Length = 50
        localStruct.Read_Only = False
        localStruct.SectionType = "E"c
        localStruct.TabIndex = 5
        localStructCollection.Add(localStruct)

        localStruct = New CLS_Template_Fields
        localStruct.BaseField = 0
        localStruct.Coord_X = 5
        localStruct.Coord_Y = 305
        localStruct.Description = "Color Texto en Pausa"
        localStruct.FieldName = "m_TextCancelledColor"
        localStruct.FieldType = "varchar"
        localStruct.isMandatory = True
        localStruct.Letter = String.Empty
        localStruct.Length = 50
        localStruct.Read_Only = False
        localStruct.SectionType = "E"c
        localStruct.TabIndex = 5
        localStructCollection.Add(localStruct)

        localStruct = New CLS_Template_Fields
        localStruct.BaseField = 0
        localStruct.Coord_X = 5
        localStruct.Coord_Y = 325
        localStruct.Description = "Color Fondo en Pausa"
        localStruct.FieldName = "m_BackgroundCancelledColor"
        localStruct.FieldType = "varchar"
        localStruct.isMandatory = True
        localStruct.Letter = String.Empty
        localStruct.Length = 50
        localStruct.Read_Only = False
        localStruct.SectionType = "E"c
        localStruct.TabIndex = 5
        localStructCollection.Add(localStruct)

        localStruct = New CLS_Template_Fields
        localStruct.BaseField = 0
        localStruct.Coord_X = 5
        localStruct.Coord_Y = 345
        localStruct.Description = "Color Duración Finalizado"
        ' The Finalizado trio is the last color group, and the XML reader treats these three
        ' columns as optional, so older files without them still load.
        localStruct.FieldName = "m_DurationFinalizadoColor"
        localStruct.FieldType = "varchar"
        localStruct.isMandatory = True
        localStruct.Letter = String.Empty
        localStruct.Length = 50
        localStruct.Read_Only = False
        localStruct.SectionType = "E"c
        localStruct.TabIndex = 5
        localStructCollection.Add(localStruct)

        localStruct = New CLS_Template_Fields
        localStruct.BaseField = 0
        localStruct.Coord_X = 5
        localStruct.Coord_Y = 365
        localStruct.Description = "Color Texto Finalizado"
        localStruct.FieldName = "m_TextFinalizadoColor"
        localStruct.FieldType = "varchar"
        localStruct.isMandatory = True
        localStruct.Letter = String.Empty
        localStruct.Length = 50
        localStruct.Read_Only = False
        localStruct.SectionType = "E"c
        localStruct.TabIndex = 5
        localStructCollection.Add(localStruct)

        localStruct = New CLS_Template_Fields
        localStruct.BaseField = 0
        localStruct.Coord_X = 5
        localStruct.Coord_Y = 385
        localStruct.Description = "Color Fondo Finalizado"
        localStruct.FieldName = "m_BackgroundFinalizadoColor"
        localStruct.FieldType = "varchar"
        localStruct.isMandatory = True
        localStruct.Letter = String.Empty
        localStruct.Length = 50
        localStruct.Read_Only = False
        localStruct.SectionType = "E"c
        localStruct.TabIndex = 5
        localStructCollection.Add(localStruct)

        ' m_Flags and m_UserFields differ from the rest: they are int and not mandatory, and their
        ' Description repeats the field name.
        localStruct = New CLS_Template_Fields
        localStruct.BaseField = 0
        localStruct.Coord_X = 5
        localStruct.Coord_Y = 405
        localStruct.Description = "m_Flags"
        localStruct.FieldName = "m_Flags"
        localStruct.FieldType = "int"
        localStruct.isMandatory = False
        localStruct.Letter = String.Empty
        localStruct.Length = 50
        localStruct.Read_Only = False
        localStruct.SectionType = "E"c
        localStruct.TabIndex = 5
        localStructCollection.Add(localStruct)

        localStruct = New CLS_Template_Fields
        localStruct.BaseField = 0
        localStruct.Coord_X = 5
        localStruct.Coord_Y = 425
        localStruct.Description = "m_UserFields"
        localStruct.FieldName = "m_UserFields"
        localStruct.FieldType = "int"
        localStruct.isMandatory = False
        localStruct.Letter = String.Empty
        localStruct.Length = 50
        localStruct.Read_Only = False
        localStruct.SectionType = "E"c
        localStruct.TabIndex = 5
        localStructCollection.Add(localStruct)

        ' A new collection is built on each call, so changes a caller makes to it do not carry
        ' over to later calls.
        Return localStructCollection

    End Function

    ''' <summary>
    ''' Chooses between update and insert by whether the header table holds any row at all, not by a
    ''' key. Errors are shown to the user in a message box and not rethrown, and no Return statement
    ''' is reached, so the caller gets 0 on success and on failure alike.
    ''' </summary>
    Public Shared Function Save(ByVal ScheduleUserConfigurationInfo As CLS_ScheduleUserConfigurationInfo) As Integer

        Dim dal As New CLS_ScheduleUserBookConfigurationDAL
        Dim dtExistsRecords As DataTable
        Dim BookInfo As CLS_BookInfo
        Try
            Dim cls_Book As New CLS_Book
            BookInfo = New CLS_BookInfo
            BookInfo = cls_Book.GetBook(m_BookName)
            ' Reads every row and column only to count them. The (nolock) table hint lets SQL
            ' Server read without waiting on other sessions' locks, at the cost of possibly seeing
            ' uncommitted rows. The table name is concatenated in from the book record.
            dtExistsRecords = SqlHelper.ExecuteDatatable("select * from " & BookInfo.HeaderTableName & " (nolock)", CONFIG.CONN_STRING_BOOK)


            If dtExistsRecords IsNot Nothing Then
                ' Any existing row, even one, sends the info to the DAL's Update, and only an
                ' empty table gets an Insert, so saves after the first go to Update instead of
                ' adding rows.
                If dtExistsRecords.Rows.Count > 0 Then
                    dal.Update(ScheduleUserConfigurationInfo)
                Else
                    dal.Insert(ScheduleUserConfigurationInfo)
                End If
            Else
                ' Reached only when ExecuteDatatable hands back Nothing; the user is told, and
                ' nothing is written.
                MessageBox.Show("No Existe el Registro de Configuraciones.", String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If


        Catch ex As Exception
            ' Failures in the book lookup, the count query or the DAL call all land here, and
            ' because the exception is swallowed, this message is the only signal.
            MessageBox.Show("Error al Guardar Configuraciones: " & ex.Message, String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Function

    ''' <summary>
    ''' Reads the stored settings through the data layer class.
    ''' CLS_ScheduleUserConfiguration.GetEntityObject returns the same info type but fills it from
    ''' an XML file, and nothing here links the two sources.
    ''' </summary>
    Public Shared Function GetEntityObject() As CLS_ScheduleUserConfigurationInfo
        Dim dal As New CLS_ScheduleUserBookConfigurationDAL
        Return dal.GetEntityObject
    End Function

    ''' <summary>
    ''' Seeds the header table with one default row, but only when the table is empty, so calling it
    ''' again after setup leaves saved settings untouched. Unlike Save, it logs errors to the
    ''' console and rethrows them, so the caller must handle failures. It returns 0 on every path
    ''' that does not throw.
    ''' </summary>
    Public Function CreateInitialCatalog() As Integer

        Try
            Dim cls_Book As New CLS_Book
            Dim dtExistsRecords As DataTable
            Dim BookInfo As New CLS_BookInfo
            BookInfo = cls_Book.GetBook(m_BookName)
            dtExistsRecords = SqlHelper.ExecuteDatatable("select * from " & BookInfo.HeaderTableName & " (nolock)", CONFIG.CONN_STRING_BOOK)

            If dtExistsRecords IsNot Nothing Then
                ' A non-empty table is left as it is, even if its row has blanks in the columns
                ' this insert would fill.
                If dtExistsRecords.Rows.Count = 0 Then
                    ' The values pair with the column list by position. The first four go to the
                    ' two hours, the interval and the anticipation days, and the next ten go to
                    ' the ten color columns in the order listed. Columns not listed here receive
                    ' whatever the table defines for them: the text and background Cancelled
                    ' colors, the Finalizado colors, m_ViewExpiredActivities, m_Flags and
                    ' m_UserFields.
                    SqlHelper.ExecuteNonQuery("insert into " & BookInfo.HeaderTableName & _
                                                   " (m_InitialHour,m_FinalHour,m_Interval,m_AnticipationDays,m_DurationColor,m_TextColor,m_BackgroundColor,m_DurationInprocessColor,m_TextInProcessColor,m_BackgroundInProcessColor,m_DurationFinishedColor,m_TextFinishedColor,m_BackgroundFinishedColor,m_DurationCancelledColor) " & _
                                                   "values" & _
                                                   "(8,19,15,3, -16777077,-1,-10185235,-256,-8355712,-8355712,-16777077,-5658199,-16777216,-65536)", CONFIG.CONN_STRING_BOOK)

                End If
            End If


        Catch ex As Exception
            Console.WriteLine("Error al Crear Catálogo Inicial: " & ex.Message)
            ' Rethrowing makes a seeding failure stop the caller instead of passing silently.
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' The book's default-data step that the verification calls: seeds the default settings.
    ''' </summary>
    Public Function CreateOrUpdateHelperMonths() As Integer
        ' All of CreateInitialCatalog's rules apply here unchanged, including the empty-table
        ' check and the rethrow on failure.
        Return CreateInitialCatalog()
    End Function

End Class
End Namespace
