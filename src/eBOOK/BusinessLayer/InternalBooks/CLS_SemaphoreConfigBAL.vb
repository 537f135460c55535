' Business-layer access to semaphore configuration records, which also describes this record type
' as an internal book and defines the fields of its editing form. Every data call goes to one
' private data-layer object, so the ConnectionString set on an instance is the one its Save,
' Delete and lookup calls use. Save chooses insert or update from the record's Id.
' GetTemplateFieldStruct builds a fresh list of sixteen field definitions on each call, laid out
' in two columns. The IInternalBook properties return fixed constants for name, description,
' version and the fixed-header flag.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer

Namespace eBook.BusinessLayer.InternalBooks
''' <summary>
''' Implements IInternalBook through BookName, BookDescription, Version, FixedHeaderTable and
''' GetTemplateFieldStruct, each answering from constants or literals rather than stored data.
''' </summary>
Public Class CLS_SemaphoreConfigBAL
    Inherits CLS_InternalBook
    Implements IInternalBook
    ''' <summary>
    ''' A constant rather than instance data, so it can be read from the type without creating an
    ''' object; BookName returns it unchanged.
    ''' </summary>
    Public Const [m_BookName] = "iSemaphoreConfig"
    Public Const [m_BookDescription] = "Configuración de Semáforos"
    Public ReadOnly Property [BookName] As String Implements IInternalBook.BookName
        Get
            Return m_BookName
        End Get
    End Property
#Region "Propiedades Generales"
    ''' <summary>
    ''' Each business object owns its own data-layer instance, and ConnectionString only reads and
    ''' writes that instance's setting. Two business objects therefore do not share a connection,
    ''' and the value should be set before the data calls that rely on it.
    ''' </summary>
    Private oCLS_SemaphoreConfigDAL As New CLS_SemaphoreConfigDAL
    Public Property ConnectionString() As String
        Get
            Return oCLS_SemaphoreConfigDAL.ConnectionString
        End Get
        Set(value As String)
            oCLS_SemaphoreConfigDAL.ConnectionString = value
        End Set
    End Property
    Public Const [ProgramName] = "Semaphore"
#End Region
    '*************************************************************************
    '*************************************************************************
    '* Apartado para los metodos de acceso a datos en la tabla principal
    '*************************************************************************
    '*************************************************************************
    Public Const [PrincipalSectionName] = "SemaforoPrincipal"


    ''' <summary>
    ''' Returns the record's Id. An Id equal to Nothing, which for an Integer is 0, means a new
    ''' record, and the DAL's Insert result is returned. Any other Id updates the row and returns
    ''' the caller's own Id, e.g. Id 17 updates and returns 17.
    ''' </summary>
    Public Function Save(ByVal SemaphoreConfigInfo As CLS_SemaphoreConfigInfo) As Integer
        Dim Msg As String
        Try
            If SemaphoreConfigInfo IsNot Nothing Then
                If SemaphoreConfigInfo.Id = Nothing Then
                    Return oCLS_SemaphoreConfigDAL.Insert(SemaphoreConfigInfo)
                Else
                    oCLS_SemaphoreConfigDAL.Update(SemaphoreConfigInfo)
                    Return SemaphoreConfigInfo.Id
                End If
            Else
                ' This throw is caught just below and rewrapped, so the caller sees the message
                ' "Se genero la siguiente excepcion. No se puede guardar un objeto vacío.".
                Throw New Exception("No se puede guardar un objeto vacío.")
            End If
        Catch ex As Exception
            ' Any failure, including one raised by the DAL, is written to the console and replaced
            ' by a plain Exception carrying only the prefixed message. The original exception's
            ' type and stack trace are not attached.
            Msg = String.Format("Se genero la siguiente excepcion. {0}", ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function
    '*************************************************************************
    '* Apartado para los metodos de acceso a datos en la tabla detalle
    '*************************************************************************
    Public Const [DetalleSectionName] = "SemaforoDetalle"


    ''' <summary>
    ''' Returns the DAL's Integer result unchanged. Unlike Save, it does no validation and no
    ''' console logging or exception wrapping.
    ''' </summary>
    Public Function Delete(ByVal ConfigurationID As Integer) As Integer
        Return oCLS_SemaphoreConfigDAL.Delete(ConfigurationID)
    End Function

    ''' <summary>
    ''' The lookup methods below are direct pass-throughs. The Integer and String overloads of
    ''' GetEntityObject are chosen by the argument's type, and GetId resolves a code to its Id
    ''' through the same data object.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_SemaphoreConfigInfo
        Return oCLS_SemaphoreConfigDAL.GetEntityObject(Id)
    End Function

    Public Function GetEntityObject(ByVal Code As String) As CLS_SemaphoreConfigInfo
        Return oCLS_SemaphoreConfigDAL.GetEntityObject(Code)
    End Function
    Public Function GetId(ByVal Code As String) As Integer
        Return oCLS_SemaphoreConfigDAL.GetId(Code)
    End Function
    Public Function FindBy(ByVal SemaphoreConfig As CLS_SemaphoreConfigInfo) As List(Of CLS_SemaphoreConfigInfo)
        Return oCLS_SemaphoreConfigDAL.FindBy(SemaphoreConfig)
    End Function
    Public Function GetSimpleReport() As DataTable
        Return oCLS_SemaphoreConfigDAL.GetSimpleReport()
    End Function
#Region "Propiedades especiales para la definicion de libro"
    Public ReadOnly Property [BookDescription]() As String Implements IInternalBook.BookDescription
        Get
            Return m_BookDescription
        End Get
    End Property
    Public ReadOnly Property [Version]() As String Implements IInternalBook.Version
        Get
            Return "1.0A"
        End Get
    End Property
    ''' <summary>
    ''' Returns the constant declared just below, so this book always reports a fixed header table.
    ''' </summary>
    Public ReadOnly Property [FixedHeaderTable]() As Boolean Implements IInternalBook.FixedHeaderTable
        Get
            Return m_FixedTableName
        End Get
    End Property
    Public Const m_FixedTableName As Boolean = True
    ''' <summary>
    ''' A new collection and new field objects are built on every call, so changes a caller makes to
    ''' the result do not reach later calls. Every field uses SectionType "E" and BaseField 0, and
    ''' only Code is mandatory.
    ''' </summary>
    Public Function GetTemplateFieldStruct() As CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
        Dim olst_Fields As New CLS_Template_Field_Collection


        Dim Entity1 As CLS_Template_Fields
        ' Entity1 is reused as a variable, but each field starts from its own New instance, so
        ' values set for one entry never carry into the next.
        Entity1 = New CLS_Template_Fields
        Entity1.BaseField = 0
        ' The left column sits at X 2 and steps down by 20: Code at 23, Name 43, Description 63,
        ' the five percentage fields 83 to 163, then the three mail fields 183 to 223.
        Entity1.Coord_X = 2
        Entity1.Coord_Y = 23
        Entity1.Description = "Código"
        Entity1.FieldName = "Code"
        Entity1.FieldType = "Caracteres"
        Entity1.isMandatory = True
        Entity1.Letter = ""
        Entity1.Read_Only = False
        Entity1.SectionType = "E"
        ' Tab indexes are not consecutive (0, 4, 10, 12...) and do not follow the vertical layout.
        ' The mail fields lower down at Y 183 to 223 take 12 to 14, ahead of the percentage fields
        ' above them at 17 to 21, and the right column follows with 22 to 26.
        Entity1.TabIndex = 0
        Entity1.Width = 112
        Entity1.Length = 50
        olst_Fields.Add(Entity1)

        Entity1 = New CLS_Template_Fields
        Entity1.BaseField = 0
        Entity1.Coord_X = 2
        Entity1.Coord_Y = 43
        Entity1.Description = "Nombre"
        Entity1.FieldName = "Name"
        Entity1.FieldType = "Caracteres"
        Entity1.isMandatory = False
        Entity1.Letter = ""
        Entity1.Length = 50
        Entity1.Read_Only = False
        Entity1.SectionType = "E"
        Entity1.TabIndex = 4
        Entity1.Width = 300
        olst_Fields.Add(Entity1)

        Entity1 = New CLS_Template_Fields
        Entity1.BaseField = 0
        Entity1.Coord_X = 2
        Entity1.Coord_Y = 63
        Entity1.Description = "Descripción"
        Entity1.FieldName = "Description"
        Entity1.FieldType = "Caracteres"
        Entity1.isMandatory = False
        Entity1.Letter = ""
        ' Description allows 500 characters, against 50 for Code and Name and 200 for each mail
        ' field.
        Entity1.Length = 500
        Entity1.Read_Only = False
        Entity1.SectionType = "E"
        Entity1.TabIndex = 10
        Entity1.Width = 300
        olst_Fields.Add(Entity1)

        Entity1 = New CLS_Template_Fields
        Entity1.BaseField = 0
        Entity1.Coord_X = 2
        Entity1.Coord_Y = 183
        Entity1.Description = "Correo Responsable"
        ' The three mail fields are added to the list before the percentage fields even though
        ' they are drawn below them. List order, Y position and tab order are independent of each
        ' other.
        Entity1.FieldName = "CorreoResponsable"
        Entity1.FieldType = "Caracteres"
        Entity1.isMandatory = False
        Entity1.Length = 200
        Entity1.Read_Only = False

        Entity1.Letter = ""
        Entity1.SectionType = "E"
        Entity1.TabIndex = 12
        Entity1.Width = 112
        olst_Fields.Add(Entity1)

        Entity1 = New CLS_Template_Fields
        Entity1.BaseField = 0
        Entity1.Coord_X = 2
        Entity1.Coord_Y = 203
        Entity1.Description = "Correo COPIA"
        Entity1.FieldName = "CorreoCopia"
        Entity1.FieldType = "Caracteres"
        Entity1.isMandatory = False
        Entity1.Length = 200
        Entity1.Read_Only = False

        Entity1.Letter = ""
        Entity1.SectionType = "E"
        Entity1.TabIndex = 13
        Entity1.Width = 112
        olst_Fields.Add(Entity1)

        Entity1 = New CLS_Template_Fields
        Entity1.BaseField = 0
        Entity1.Coord_X = 2
        Entity1.Coord_Y = 223
        Entity1.Description = "Correo Oculto"
        Entity1.FieldName = "CorreoOculto"
        Entity1.FieldType = "Caracteres"
        Entity1.isMandatory = False
        Entity1.Length = 200
        Entity1.Read_Only = False

        Entity1.Letter = ""
        Entity1.SectionType = "E"
        Entity1.TabIndex = 14
        Entity1.Width = 112
        olst_Fields.Add(Entity1)


        Entity1 = New CLS_Template_Fields
        Entity1.BaseField = 0
        Entity1.Coord_X = 2
        Entity1.Coord_Y = 83
        Entity1.Description = "Verde para Porcentaje a partir de"
        Entity1.FieldName = "VerdePorcentaje"
        Entity1.FieldType = "Numerico"
        Entity1.isMandatory = False
        ' Each numeric field carries its own Letter value ('%', 'A', '0', '5', '+' down the
        ' column). The right-hand column repeats the same sequence row by row.
        Entity1.Letter = "%"
        Entity1.Length = 50
        Entity1.Read_Only = False
        Entity1.Width = 112
        Entity1.SectionType = "E"
        Entity1.TabIndex = 17
        olst_Fields.Add(Entity1)

        Entity1 = New CLS_Template_Fields
        Entity1.BaseField = 0
        Entity1.Coord_X = 2
        Entity1.Coord_Y = 103
        Entity1.Description = "Amarillo para Porcentaje a partir de"
        Entity1.FieldName = "AmarilloPorcentaje"
        Entity1.FieldType = "Numerico"
        Entity1.isMandatory = False
        Entity1.Letter = "A"
        Entity1.Length = 50
        Entity1.Read_Only = False
        Entity1.Width = 112
        Entity1.SectionType = "E"
        Entity1.TabIndex = 18
        olst_Fields.Add(Entity1)

        Entity1 = New CLS_Template_Fields
        Entity1.BaseField = 0
        Entity1.Coord_X = 2
        Entity1.Coord_Y = 123
        Entity1.Description = "Ovro para Porcentaje a partir de"
        Entity1.FieldName = "OrroPorcentaje"
        Entity1.FieldType = "Numerico"
        Entity1.isMandatory = False
        Entity1.Letter = "0"
        Entity1.Length = 50
        Entity1.Read_Only = False
        Entity1.Width = 112
        Entity1.SectionType = "E"
        Entity1.TabIndex = 19
        olst_Fields.Add(Entity1)

        Entity1 = New CLS_Template_Fields
        Entity1.BaseField = 0
        Entity1.Coord_X = 2
        Entity1.Coord_Y = 143
        Entity1.Description = "Rojo para Porcentaje a partir de"
        Entity1.FieldName = "RojoPorcentaje"
        Entity1.FieldType = "Numerico"
        Entity1.isMandatory = False
        Entity1.Letter = "5"
        Entity1.Length = 50
        Entity1.Read_Only = False
        Entity1.Width = 112
        Entity1.SectionType = "E"
        Entity1.TabIndex = 20
        olst_Fields.Add(Entity1)


        Entity1 = New CLS_Template_Fields
        Entity1.BaseField = 0
        Entity1.Coord_X = 2
        Entity1.Coord_Y = 163
        Entity1.Description = "Negro para Porcentaje a partir de"
        Entity1.FieldName = "NegroPorcentaje"
        Entity1.FieldType = "Numerico"
        Entity1.isMandatory = False
        Entity1.Letter = "+"
        Entity1.Length = 50
        Entity1.Read_Only = False
        Entity1.Width = 112
        Entity1.SectionType = "E"
        Entity1.TabIndex = 21
        olst_Fields.Add(Entity1)

        Entity1 = New CLS_Template_Fields
        Entity1.BaseField = 0
        ' The right-hand column at X 243 repeats the five percentage fields with a C suffix at the
        ' same Y values, 83 to 163, so each plain and C pair shares a row.
        Entity1.Coord_X = 243
        Entity1.Coord_Y = 83
        Entity1.Description = "Verde para Porcentaje Corrección a partir de"
        Entity1.FieldName = "VerdePorcentajeC"
        Entity1.FieldType = "Numerico"
        Entity1.isMandatory = False
        Entity1.Letter = "%"
        Entity1.Length = 50
        Entity1.Read_Only = False
        Entity1.Width = 112

        Entity1.SectionType = "E"
        Entity1.TabIndex = 22
        olst_Fields.Add(Entity1)

        Entity1 = New CLS_Template_Fields
        Entity1.BaseField = 0
        Entity1.Coord_X = 243
        Entity1.Coord_Y = 103
        Entity1.Description = "Amarillo para Porcentaje Corrección a partir de"
        Entity1.FieldName = "AmarilloPorcentajeC"
        Entity1.FieldType = "Numerico"
        Entity1.isMandatory = False
        Entity1.Letter = "A"
        Entity1.Length = 50
        Entity1.Read_Only = False
        Entity1.Width = 112

        Entity1.SectionType = "E"
        Entity1.TabIndex = 23
        olst_Fields.Add(Entity1)

        Entity1 = New CLS_Template_Fields
        Entity1.BaseField = 0
        Entity1.Coord_X = 243
        Entity1.Coord_Y = 123
        Entity1.Description = "Ovro para Porcentaje Corrección a partir de"
        Entity1.FieldName = "OrroPorcentajeC"
        Entity1.FieldType = "Numerico"
        Entity1.isMandatory = False
        Entity1.Letter = "0"
        Entity1.Length = 50
        Entity1.Read_Only = False
        Entity1.Width = 112
        Entity1.SectionType = "E"
        Entity1.TabIndex = 24
        olst_Fields.Add(Entity1)

        Entity1 = New CLS_Template_Fields
        Entity1.BaseField = 0
        Entity1.Coord_X = 243
        Entity1.Coord_Y = 143
        Entity1.Description = "Rojo para Porcentaje Corrección a partir de"
        Entity1.FieldName = "RojoPorcentajeC"
        Entity1.FieldType = "Numerico"
        Entity1.isMandatory = False
        Entity1.Letter = "5"
        Entity1.Length = 50
        Entity1.Read_Only = False
        Entity1.Width = 112
        Entity1.SectionType = "E"
        Entity1.TabIndex = 25
        olst_Fields.Add(Entity1)


        Entity1 = New CLS_Template_Fields
        Entity1.BaseField = 0
        Entity1.Coord_X = 243
        Entity1.Coord_Y = 163
        Entity1.Description = "Negro para Porcentaje Corrección a partir de"
        Entity1.FieldName = "NegroPorcentajeC"
        Entity1.FieldType = "Numerico"
        Entity1.isMandatory = False
        Entity1.Letter = "+"
        Entity1.Length = 50
        Entity1.Read_Only = False
        Entity1.Width = 112
        Entity1.SectionType = "E"
        Entity1.TabIndex = 26
        olst_Fields.Add(Entity1)

        ' The collection comes back in insertion order, not in tab or Y order.
        Return olst_Fields
    End Function
#End Region
End Class
End Namespace
