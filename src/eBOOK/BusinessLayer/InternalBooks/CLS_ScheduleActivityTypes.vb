' Business-layer wrapper for schedule activity types, each identified only by its Name. Reads and
' writes go to one CLS_ScheduleActivityTypeDAL. Save validates the record first, then inserts or
' updates it. CreateInitialCatalog seeds five default types when the help table is missing or
' empty, and CreateOrUpdateHelperMonths simply delegates to it. The IInternalBook members report
' the book's constants and a one-field layout.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace eBook.BusinessLayer.InternalBooks
Public Class CLS_ScheduleActivityTypes
    Inherits CLS_InternalBook
    Implements IInternalBook

#Region "Sys"
    ''' <summary>
    ''' These are Public Const so other code can read the book's name and description without an
    ''' instance. The properties below return them.
    ''' </summary>
    Public Const m_BookName As String = "TiposAct_Sistema"
    Public Const m_BookDescription As String = "Tipos de Actividades de la Agenda"
#End Region


    ''' <summary>
    ''' This DAL is created with the object and shared by every method here, including the seeding
    ''' of the catalog.
    ''' </summary>
    Private m_ScheduleActivityTypeDAL As New CLS_ScheduleActivityTypeDAL
    Public Const m_FixedTableName As Boolean = True
    ReadOnly Property BookName() As String Implements IInternalBook.BookName
        Get
            Return m_BookName
        End Get
    End Property
    ReadOnly Property BookDescription() As String Implements IInternalBook.BookDescription
        Get
            Return m_BookDescription
        End Get
    End Property
    Public Property ConnectionString() As String
        Get
            Return m_ScheduleActivityTypeDAL.ConnectionString
        End Get
        Set(ByVal AValue As String)
            m_ScheduleActivityTypeDAL.ConnectionString = AValue
        End Set
    End Property
    ''' <summary>
    ''' The five defaults are seeded only when the help table is Nothing or has no rows; if any row
    ''' exists, nothing is inserted. Each name is still checked with FindBy before Insert, so a name
    ''' already present is not added twice. No Return statement is reached, so a successful call
    ''' yields the Integer default of 0.
    ''' </summary>
    Public Function CreateInitialCatalog() As Integer
        Dim regType As CLS_ScheduleActivityTypeInfo
        Dim regsType As List(Of CLS_ScheduleActivityTypeInfo)
        Dim mytable As DataTable
        ' This local is declared here and reused as the Catch variable, which VB allows by naming
        ' an existing local in the Catch clause.
        Dim ex As Exception
        Try
            mytable = m_ScheduleActivityTypeDAL.GetSimpleHelpTable
            If mytable Is Nothing OrElse mytable.Rows.Count <= 0 Then
                ' Only Name is set. The same object serves both as the FindBy criteria and as the
                ' record that gets inserted.
                regType = New CLS_ScheduleActivityTypeInfo
                regType.Name = "Visita"
                regsType = m_ScheduleActivityTypeDAL.FindBy(regType)
                If regsType Is Nothing OrElse regsType.Count = 0 Then
                    m_ScheduleActivityTypeDAL.Insert(regType)
                End If

                regType = New CLS_ScheduleActivityTypeInfo
                regType.Name = "Reunion"
                regsType = m_ScheduleActivityTypeDAL.FindBy(regType)
                If regsType Is Nothing OrElse regsType.Count = 0 Then
                    m_ScheduleActivityTypeDAL.Insert(regType)
                End If
                regType = New CLS_ScheduleActivityTypeInfo
                regType.Name = "Seguimiento"
                regsType = m_ScheduleActivityTypeDAL.FindBy(regType)
                If regsType Is Nothing OrElse regsType.Count = 0 Then
                    m_ScheduleActivityTypeDAL.Insert(regType)
                End If
                regType = New CLS_ScheduleActivityTypeInfo
                regType.Name = "Pendiente"
                regsType = m_ScheduleActivityTypeDAL.FindBy(regType)
                If regsType Is Nothing OrElse regsType.Count = 0 Then
                    m_ScheduleActivityTypeDAL.Insert(regType)
                End If
                regType = New CLS_ScheduleActivityTypeInfo
                regType.Name = "Otro"
                regsType = m_ScheduleActivityTypeDAL.FindBy(regType)
                If regsType Is Nothing OrElse regsType.Count = 0 Then
                    m_ScheduleActivityTypeDAL.Insert(regType)
                End If
            End If
        Catch ex
            Console.WriteLine("No se pudo crear el Tipo de Actividad [GD]. Error: " & ex.Message)
            ' The error is logged to the console before being rethrown. Throw ex restarts the
            ' stack trace at this method.
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' The book's default-data step that the verification calls: seeds the activity types.
    ''' </summary>
    Public Function CreateOrUpdateHelperMonths() As Integer
        Return CreateInitialCatalog()
    End Function
    Public Function GetSimpleHelpTable() As System.Data.DataTable
        Return m_ScheduleActivityTypeDAL.GetSimpleHelpTable
    End Function
    Public Function GetActivityType(ByVal Id As Integer) As CLS_ScheduleActivityTypeInfo
        Return m_ScheduleActivityTypeDAL.GetActivityType(Id)
    End Function
    Public Function FindBy(ByVal ActivityTypeInfo As CLS_ScheduleActivityTypeInfo) As System.Collections.Generic.List(Of CLS_ScheduleActivityTypeInfo)
        Return m_ScheduleActivityTypeDAL.FindBy(ActivityTypeInfo)
    End Function
    ''' <summary>
    ''' Id 0 inserts and returns the DAL's Insert result. Any other Id is updated and that same Id
    ''' is returned. ConfigurationIsValid throws on a bad record, so the result is assigned on every
    ''' path that returns normally.
    ''' </summary>
    Public Function Save(ByVal ActivityTypeInfo As CLS_ScheduleActivityTypeInfo) As Integer
        If ConfigurationIsValid(ActivityTypeInfo) Then
            If ActivityTypeInfo.Id = 0 Then
                Save = m_ScheduleActivityTypeDAL.Insert(ActivityTypeInfo)
            Else
                m_ScheduleActivityTypeDAL.Update(ActivityTypeInfo)
                Save = ActivityTypeInfo.Id
            End If
        End If
    End Function
    ''' <summary>
    ''' Rejects Nothing and a null or empty Name, while a Name made only of spaces passes. It never
    ''' returns False; each rejection throws with its own message.
    ''' </summary>
    Public Function ConfigurationIsValid(ByVal ActivityTypeInfo As CLS_ScheduleActivityTypeInfo) As Boolean
        If ActivityTypeInfo Is Nothing Then
            Throw New Exception("No se encontró el objeto [ActivityTypeInfo]")
        ElseIf String.IsNullOrEmpty(ActivityTypeInfo.Name) Then
            Throw New Exception("No se ingresó el nombre del Tipo de Actividad")
        End If
        Return True
    End Function
    ReadOnly Property Version() As String Implements IInternalBook.Version
        Get
            Return "2.21.11.22"
        End Get
    End Property
    ReadOnly Property FixedHeaderTable() As Boolean Implements IInternalBook.FixedHeaderTable
        Get
            Return m_FixedTableName
        End Get
    End Property
    ''' <summary>
    ''' The layout holds a single mandatory, read-only Name field of up to 1000 characters. Any
    ''' error is logged to the console and rethrown.
    ''' </summary>
    Public Function GetTemplateFieldStruct() As CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
        Dim MyStruct As CLS_Template_Field_Collection = Nothing
        Try
            MyStruct = New CLS_Template_Field_Collection
            Dim FieldInfo As New CLS_Template_Fields
            FieldInfo.Coord_X = 5
            FieldInfo.Coord_Y = 5
            FieldInfo.Description = "Nombre"
            FieldInfo.FieldName = "Name"
            FieldInfo.FieldType = "STRING"
            FieldInfo.isMandatory = True
            FieldInfo.Length = 1000
            FieldInfo.Letter = String.Empty
            FieldInfo.Read_Only = True
            FieldInfo.SectionType = "E"
            FieldInfo.TabIndex = 0
            MyStruct.Add(FieldInfo)
        Catch ex As Exception
            Console.WriteLine("Problemas con la Estructura de Tipos de Actividades | " & ex.Message)
            Throw ex
        End Try
        Return MyStruct
    End Function
End Class
End Namespace
