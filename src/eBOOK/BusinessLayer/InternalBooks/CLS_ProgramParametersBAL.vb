' Business-layer wrapper for program parameter records. It makes them available as an internal
' book by returning constant name, description, version and fixed-header values through
' IInternalBook. Every read, save and delete is forwarded to the single CLS_ProgramParametersDAL
' the object creates. The connection string is stored only on that DAL, so what a caller sets here
' is what the DAL holds for its later calls. GetTemplateFieldStruct builds, on each call, the list
' of editable fields with their position, type and length.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks


Namespace eBook.BusinessLayer.InternalBooks
''' <summary>
''' Inheriting CLS_InternalBook and implementing IInternalBook lets this class be handled like the
''' other internal books. The Public Const members below supply the values that the interface
''' properties report.
''' </summary>
Public Class CLS_ProgramParametersBAL
    Inherits CLS_InternalBook
    Implements IInternalBook

    ''' <summary>
    ''' These are Public Const so other code can read the book's identity without an instance.
    ''' BookName, BookDescription and Version only return them.
    ''' </summary>
    Public Const m_BookName As String = "ProgramParameters"
    Public Const m_BookDescription As String = "Parametros de los programas"
    Public Const m_Version As String = "4.0.4.6"

    ''' <summary>
    ''' This DAL is created with the object and never replaced, so every call through this instance
    ''' shares it, along with its connection string.
    ''' </summary>
    Private m_ProgramParametersDAL As New CLS_ProgramParametersDAL
    Private m_ConnectionString As String
    ''' <summary>
    ''' FixedHeaderTable reports this flag, so the interface always sees True for this book.
    ''' </summary>
    Public Const m_FixedTableName As Boolean = True

    ''' <summary>
    ''' The property has no storage of its own. Get and set pass straight to the DAL, so the value
    ''' set here is exactly the one stored on the DAL.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return m_ProgramParametersDAL.ConnectionString
        End Get
        Set(ByVal AValue As String)
            m_ProgramParametersDAL.ConnectionString = AValue
        End Set
    End Property
    ''' <summary>
    ''' The overloads differ only in how the record is found: from an already loaded DataRow, by Id,
    ''' by Name together with ProcedureId, or with no argument for all records. Each returns
    ''' whatever the DAL builds.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Row As System.Data.DataRow) As CLS_ProgramParametersInfo
        Return m_ProgramParametersDAL.GetEntityObjects(Row)
    End Function
    Public Function GetEntityObjects(ByVal Id As Integer) As CLS_ProgramParametersInfo
        Return m_ProgramParametersDAL.GetEntityObjects(Id)
    End Function
    Public Function GetEntityObjects(ByVal Name As String, ByVal ProcedureId As Integer) As CLS_ProgramParametersInfo
        Return m_ProgramParametersDAL.GetEntityObjects(Name, ProcedureId)
    End Function
    Public Function GetEntityObjects() As System.Collections.Generic.List(Of CLS_ProgramParametersInfo)
        Return m_ProgramParametersDAL.GetEntityObjects()
    End Function
    ''' <summary>
    ''' Unlike GetEntityObjects(Id), this returns a list for the given Id, in the form the DAL
    ''' produces it.
    ''' </summary>
    Public Function GetEntityObjectsList(ByVal Id As Integer) As System.Collections.Generic.List(Of CLS_ProgramParametersInfo)
        Return m_ProgramParametersDAL.GetEntityObjectsList(Id)
    End Function
    ''' <summary>
    ''' Id 0 marks a new record. It is inserted and the DAL's Insert result is returned. Any other
    ''' Id is updated and that same Id comes back; for example, Id 7 is updated and 7 is returned.
    ''' The result of Update is not checked.
    ''' </summary>
    Public Function Save(ByVal ProgramParameterInfo As CLS_ProgramParametersInfo) As Integer
        Dim retval As Integer
        If ProgramParameterInfo.Id = 0 Then
            retval = m_ProgramParametersDAL.Insert(ProgramParameterInfo)
        Else
            m_ProgramParametersDAL.Update(ProgramParameterInfo)
            retval = ProgramParameterInfo.Id
        End If
        Return retval
    End Function
    ''' <summary>
    ''' Returns the DAL's Delete result unchanged.
    ''' </summary>
    Public Function Delete(ByVal Id As Integer) As Integer
        Return m_ProgramParametersDAL.Delete(Id)
    End Function
    ''' <summary>
    ''' The DAL's table is passed through without filtering or reshaping.
    ''' </summary>
    Public Function GetSimpleTableHelp() As System.Data.DataTable
        Return m_ProgramParametersDAL.GetSimpleTableHelp()
    End Function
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
    ReadOnly Property Version() As String Implements IInternalBook.Version
        Get
            Return m_Version
        End Get
    End Property

    ReadOnly Property FixedHeaderTable() As Boolean Implements IInternalBook.FixedHeaderTable
        Get
            Return m_FixedTableName
        End Get
    End Property
    ''' <summary>
    ''' A new collection is built on every call, so a caller can change it without affecting later
    ''' calls. All fields sit in one column at X 5, with Y rising by 20 per field from 5 to 225.
    ''' Only Name is mandatory. BaseField is 1 for Name, 2 for Description and 3 for every later
    ''' field.
    ''' </summary>
    Public Function GetTemplateFieldStruct() As CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
        Dim MyStruct As New CLS_Template_Field_Collection

        ' Name is the only field here with no Length set, so it keeps whatever default
        ' CLS_Template_Fields gives it.
        Dim FieldInfo As New CLS_Template_Fields
        FieldInfo.BaseField = 1
        FieldInfo.Coord_X = 5
        FieldInfo.Coord_Y = 5
        FieldInfo.Description = "Nombre"
        FieldInfo.FieldName = "Name"
        FieldInfo.FieldType = "STRING"
        FieldInfo.isMandatory = True
        FieldInfo.Letter = String.Empty
        FieldInfo.Read_Only = False
        FieldInfo.SectionType = "E"
        FieldInfo.TabIndex = 0
        MyStruct.Add(FieldInfo)

        ' Description sits at Y 25 with TabIndex 5. From here on, every field sets Length 50,
        ' except AditionalParams.
        FieldInfo = New CLS_Template_Fields
        FieldInfo.BaseField = 2
        FieldInfo.Coord_X = 5
        FieldInfo.Coord_Y = 25
        FieldInfo.Description = "Descripcion"
        FieldInfo.FieldName = "Description"
        FieldInfo.FieldType = "STRING"
        FieldInfo.isMandatory = False
        FieldInfo.Letter = String.Empty
        FieldInfo.Length = 50
        FieldInfo.Read_Only = False
        FieldInfo.SectionType = "E"
        FieldInfo.TabIndex = 5
        MyStruct.Add(FieldInfo)

        ' Every field from ProgramCode onward shares TabIndex 15.
        FieldInfo = New CLS_Template_Fields
        FieldInfo.BaseField = 3
        FieldInfo.Coord_X = 5
        FieldInfo.Coord_Y = 45
        FieldInfo.Description = "Codigo del programa"
        FieldInfo.FieldName = "ProgramCode"
        FieldInfo.FieldType = "STRING"
        FieldInfo.isMandatory = False
        FieldInfo.Letter = String.Empty
        FieldInfo.Length = 50
        FieldInfo.Read_Only = False
        FieldInfo.SectionType = "E"
        FieldInfo.TabIndex = 15
        MyStruct.Add(FieldInfo)

        ' ProcedureId is laid out as a STRING field of Length 50, the same as the text fields
        ' around it.
        FieldInfo = New CLS_Template_Fields
        FieldInfo.BaseField = 3
        FieldInfo.Coord_X = 5
        FieldInfo.Coord_Y = 65
        FieldInfo.Description = "Procedimiento asociado"
        FieldInfo.FieldName = "ProcedureId"
        FieldInfo.FieldType = "STRING"
        FieldInfo.isMandatory = False
        FieldInfo.Letter = String.Empty
        FieldInfo.Length = 50
        FieldInfo.Read_Only = False
        FieldInfo.SectionType = "E"
        FieldInfo.TabIndex = 15
        MyStruct.Add(FieldInfo)

        FieldInfo = New CLS_Template_Fields
        FieldInfo.BaseField = 3
        FieldInfo.Coord_X = 5
        FieldInfo.Coord_Y = 85
        FieldInfo.Description = "Categoria del programa"
        FieldInfo.FieldName = "Category"
        FieldInfo.FieldType = "STRING"
        FieldInfo.isMandatory = False
        FieldInfo.Letter = String.Empty
        FieldInfo.Length = 50
        FieldInfo.Read_Only = False
        FieldInfo.SectionType = "E"
        FieldInfo.TabIndex = 15
        MyStruct.Add(FieldInfo)

        ' Each BOOLEAN field sets Letter to S or N. Enabled and Sortable carry S, while Grouped,
        ' Moveable and Creatable carry N.
        FieldInfo = New CLS_Template_Fields
        FieldInfo.BaseField = 3
        FieldInfo.Coord_X = 5
        FieldInfo.Coord_Y = 105
        FieldInfo.Description = "Campo activo"
        FieldInfo.FieldName = "Enabled"
        FieldInfo.FieldType = "BOOLEAN"
        FieldInfo.isMandatory = False
        FieldInfo.Letter = "S"
        FieldInfo.Length = 50
        FieldInfo.Read_Only = False
        FieldInfo.SectionType = "E"
        FieldInfo.TabIndex = 15
        MyStruct.Add(FieldInfo)

        FieldInfo = New CLS_Template_Fields
        FieldInfo.BaseField = 3
        FieldInfo.Coord_X = 5
        FieldInfo.Coord_Y = 125
        FieldInfo.Description = "Modificable"
        FieldInfo.FieldName = "Modificable"
        FieldInfo.FieldType = "STRING"
        FieldInfo.isMandatory = False
        FieldInfo.Letter = String.Empty
        FieldInfo.Length = 50
        FieldInfo.Read_Only = False
        FieldInfo.SectionType = "E"
        FieldInfo.TabIndex = 15
        MyStruct.Add(FieldInfo)

        FieldInfo = New CLS_Template_Fields
        FieldInfo.BaseField = 3
        FieldInfo.Coord_X = 5
        FieldInfo.Coord_Y = 145
        FieldInfo.Description = "Agrupado"
        FieldInfo.FieldName = "Grouped"
        FieldInfo.FieldType = "BOOLEAN"
        FieldInfo.isMandatory = False
        FieldInfo.Letter = "N"
        FieldInfo.Length = 50
        FieldInfo.Read_Only = False
        FieldInfo.SectionType = "E"
        FieldInfo.TabIndex = 15
        MyStruct.Add(FieldInfo)

        FieldInfo = New CLS_Template_Fields
        FieldInfo.BaseField = 3
        FieldInfo.Coord_X = 5
        FieldInfo.Coord_Y = 165
        FieldInfo.Description = "Ordenable"
        FieldInfo.FieldName = "Sortable"
        FieldInfo.FieldType = "BOOLEAN"
        FieldInfo.isMandatory = False
        FieldInfo.Letter = "S"
        FieldInfo.Length = 50
        FieldInfo.Read_Only = False
        FieldInfo.SectionType = "E"
        FieldInfo.TabIndex = 15
        MyStruct.Add(FieldInfo)

        FieldInfo = New CLS_Template_Fields
        FieldInfo.BaseField = 3
        FieldInfo.Coord_X = 5
        FieldInfo.Coord_Y = 185
        FieldInfo.Description = "Vandejable"
        FieldInfo.FieldName = "Moveable"
        FieldInfo.FieldType = "BOOLEAN"
        FieldInfo.isMandatory = False
        FieldInfo.Letter = "N"
        FieldInfo.Length = 50
        FieldInfo.Read_Only = False
        FieldInfo.SectionType = "E"
        FieldInfo.TabIndex = 15
        MyStruct.Add(FieldInfo)

        FieldInfo = New CLS_Template_Fields
        FieldInfo.BaseField = 3
        FieldInfo.Coord_X = 5
        FieldInfo.Coord_Y = 205
        FieldInfo.Description = "Creable"
        FieldInfo.FieldName = "Creatable"
        FieldInfo.FieldType = "BOOLEAN"
        FieldInfo.isMandatory = False
        FieldInfo.Letter = "N"
        FieldInfo.Length = 50
        FieldInfo.Read_Only = False
        FieldInfo.SectionType = "E"
        FieldInfo.TabIndex = 15
        MyStruct.Add(FieldInfo)

        ' AditionalParams is the last and longest field, with Length 500 at Y 225. It also carries
        ' Letter N even though it is a STRING.
        FieldInfo = New CLS_Template_Fields
        FieldInfo.BaseField = 3
        FieldInfo.Coord_X = 5
        FieldInfo.Coord_Y = 225
        FieldInfo.Description = "Parametros adicionales"
        FieldInfo.FieldName = "AditionalParams"
        FieldInfo.FieldType = "STRING"
        FieldInfo.isMandatory = False
        FieldInfo.Letter = "N"
        FieldInfo.Length = 500
        FieldInfo.Read_Only = False
        FieldInfo.SectionType = "E"
        FieldInfo.TabIndex = 15
        MyStruct.Add(FieldInfo)

        Return MyStruct
    End Function

End Class
End Namespace
