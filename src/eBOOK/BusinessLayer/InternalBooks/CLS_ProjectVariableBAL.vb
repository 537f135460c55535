' Business-layer wrapper for project variables, stored under a program name, a section name and a
' variable name. Reads and deletes pass through to one CLS_ProjectVariableDAL. Save first runs
' ConfigurationIsValid, then inserts or updates and converts every error into a single wrapped
' exception. CreateNewAccountingProjectVariables uses Save to seed the month and year variables
' for one section, then pushes that process month into the alert configuration. The IInternalBook
' members return literal values, and GetTemplateFieldStruct returns the form layout for a
' variable's value slots.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace eBook.BusinessLayer.InternalBooks
Public Class CLS_ProjectVariableBAL
    Inherits CLS_InternalBook
    Implements IInternalBook

    ''' <summary>
    ''' All data calls in this class go through this one DAL instance, including those made by
    ''' CreateNewAccountingProjectVariables.
    ''' </summary>
    Private m_ProjectVariableDAL As New CLS_ProjectVariableDAL

    Public Const m_FixedTableName As Boolean = True

    ''' <summary>
    ''' The value is held on the DAL, not here; get and set simply forward to it.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return m_ProjectVariableDAL.ConnectionString
        End Get
        Set(ByVal AValue As String)
            m_ProjectVariableDAL.ConnectionString = AValue
        End Set
    End Property
    ''' <summary>
    ''' Id is narrowed with CShort because the DAL lookup takes an Int16. Values outside -32768 to
    ''' 32767 raise OverflowException here, before the DAL is reached.
    ''' </summary>
    Public Function GetProjectVariable(ByVal Id As Integer) As CLS_ProjectVariableInfo
        Return m_ProjectVariableDAL.GetProjectVariable(CShort(Id))
    End Function
    Public Function GetAllProjectVariables() As System.Collections.Generic.List(Of CLS_ProjectVariableInfo)
        Return m_ProjectVariableDAL.GetAllProjectVariables()
    End Function
    ''' <summary>
    ''' Only checks that the object and its four identifying strings are not Nothing, so an empty
    ''' string passes. It never returns False. Each failure throws with a message naming the missing
    ''' member, so the caller gets a reason rather than a flag.
    ''' </summary>
    Public Function ConfigurationIsValid(ByVal ProjectVariableInfo As CLS_ProjectVariableInfo) As Boolean
        If ProjectVariableInfo Is Nothing Then
            Throw New Exception("ProjectVariableInfo debe estar instanciado")
        End If
        If ProjectVariableInfo.ProgramName Is Nothing Then
            Throw New Exception("ProgramName no se encuentra definido")
        End If
        If ProjectVariableInfo.SectionName Is Nothing Then
            Throw New Exception("SectionName no se encuentra definido")
        End If
        If ProjectVariableInfo.VariableType Is Nothing Then
            Throw New Exception("VariableType no se encuentra definido")
        End If
        If ProjectVariableInfo.VariableName Is Nothing Then
            Throw New Exception("VariableName no se encuentra definido")
        End If
        Return True
    End Function
    ''' <summary>
    ''' Validation runs first, so a missing member surfaces as an exception. Id 0 inserts and
    ''' returns the DAL's Insert result as Int16. Otherwise the number of affected rows decides the
    ''' result: Id 12 with one row updated returns 12, and Id 12 with zero rows returns -1.
    ''' </summary>
    Public Function Save(ByVal ProjectVariableInfo As CLS_ProjectVariableInfo) As Int16
        Try
            If ConfigurationIsValid(ProjectVariableInfo) Then
                If ProjectVariableInfo.Id = 0 Then
                    Return m_ProjectVariableDAL.Insert(ProjectVariableInfo)
                Else
                    ' CShort on the row count and on the Id throws OverflowException when either
                    ' exceeds Int16. The Catch below rewraps that exception like any other.
                    Dim rowsAff As Int16 = CShort(m_ProjectVariableDAL.Update(ProjectVariableInfo))
                    If rowsAff > 0 Then
                        Return CShort(ProjectVariableInfo.Id)
                    Else
                        Return -1
                    End If
                End If
            End If
        Catch ex As Exception
            ' Every failure, validation included, reaches the caller as a new Exception whose
            ' message adds a prefix to the original. No inner exception is attached, so the
            ' original stack trace is not carried along.
            Throw New Exception(String.Format("No se pudo guardar la Variable del Proyecto debido a que: {0}", ex.Message))
        End Try
        Return -1
    End Function
    ''' <summary>
    ''' The Int16 Id is widened for the DAL and its result is narrowed back, so a result beyond the
    ''' Int16 range raises OverflowException.
    ''' </summary>
    Public Function Delete(ByVal Id As Int16) As Int16
        Return CShort(m_ProjectVariableDAL.DeleteProjectVariable(CInt(Id)))
    End Function
    ''' <summary>
    ''' Looks a variable up by program, section and variable name instead of by Id.
    ''' </summary>
    Public Function GetProjectVariable(ByVal ProgramName As String, ByVal SectionName As String, ByVal VariableName As String) As CLS_ProjectVariableInfo
        Return m_ProjectVariableDAL.GetProjectVariable(ProgramName, SectionName, VariableName)
    End Function
    ''' <summary>
    ''' Seeds the accounting period for one section. It creates two variables under program
    ''' Contabilidad with SectionName set to Code: MesProceso holds the current month and AñoProceso
    ''' the current year. Both are new objects with the default Id, so Save takes the insert path
    ''' for each.
    ''' </summary>
    Public Function CreateNewAccountingProjectVariables(ByVal Code As String) As Integer
        Try
            Dim MyProjectVariable As New CLS_ProjectVariableInfo
            MyProjectVariable.ProgramName = "Contabilidad"
            MyProjectVariable.SectionName = Code
            MyProjectVariable.VariableName = "MesProceso"
            ' Now.Date.Month gives 1 to 12, so a call made in March stores 3.
            MyProjectVariable.NumeroValue = Now.Date.Month
            ' The value Save returns is ignored. A failure inside Save still throws, which stops
            ' the method before the second variable and the alert update.
            Save(MyProjectVariable)
            MyProjectVariable = New CLS_ProjectVariableInfo
            MyProjectVariable.ProgramName = "Contabilidad"
            MyProjectVariable.SectionName = Code
            MyProjectVariable.VariableName = "AñoProceso"
            MyProjectVariable.NumeroValue = Now.Date.Year
            Save(MyProjectVariable)
            ' Once both variables are saved, the alert configuration is updated with this
            ' section's process month. The filter is an SQL fragment built from Code with each
            ' single quote doubled, so Code AB'1 becomes AND BASE_DATA.SECTION_ID LIKE 'AB''1' and
            ' stays inside the literal.
            Dim MyAlertasBAL As New CLS_AlertasConfigBAL
            MyAlertasBAL.UpdateProcessMonth(String.Format("AND BASE_DATA.SECTION_ID LIKE '{0}'", Replace(Code, "'", "''")), "Contabilidad", Code)
        Catch ex As Exception
            ' Only the message is rethrown, so the caller sees Save's wrapped text, or the alert
            ' error, without the original exception object.
            Throw New Exception(ex.Message)
        End Try
        ' Returns 0 whenever no step threw.
        Return 0
    End Function
    ''' <summary>
    ''' Version, BookName and BookDescription are literals written inside the getters rather than
    ''' class constants, so they can only be read through an instance.
    ''' </summary>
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
    ReadOnly Property BookName() As String Implements IInternalBook.BookName
        Get
            Return "ProjectVariables"
        End Get
    End Property
    ReadOnly Property BookDescription() As String Implements IInternalBook.BookDescription
        Get
            Return "Variables del Proyecto"
        End Get
    End Property
    ''' <summary>
    ''' Builds a fresh form layout on each call. ProgramName and Enabled share row Y 5 at X 5 and X
    ''' 150. The remaining fields stack at X 5, with Y rising by 20 up to 165. TabIndex goes 0 and
    ''' 2, then climbs by 4 from 4 to 32. ProgramName, SectionName and VariableType are mandatory,
    ''' and VariableType is read-only.
    ''' </summary>
    Public Function GetTemplateFieldStruct() As CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
        Dim MyStruct As CLS_Template_Field_Collection = Nothing
        Try

            MyStruct = New CLS_Template_Field_Collection
            Dim FieldInfo As New CLS_Template_Fields
            FieldInfo.BaseField = 1
            FieldInfo.Coord_X = 5
            FieldInfo.Coord_Y = 5
            FieldInfo.Description = "Programa"
            FieldInfo.FieldName = "ProgramName"
            FieldInfo.FieldType = "INTEGER"
            FieldInfo.isMandatory = True
            FieldInfo.Letter = String.Empty
            FieldInfo.Read_Only = False
            FieldInfo.SectionType = "E"
            FieldInfo.TabIndex = 0
            FieldInfo.Width = 100
            MyStruct.Add(FieldInfo)

            ' Only the first field sets BaseField; every later field keeps the default from
            ' CLS_Template_Fields.
            FieldInfo = New CLS_Template_Fields
            FieldInfo.Coord_X = 150
            FieldInfo.Coord_Y = 5
            FieldInfo.Description = "Activa"
            FieldInfo.FieldName = "Enabled"
            FieldInfo.FieldType = "INTEGER"
            FieldInfo.isMandatory = False
            FieldInfo.Letter = String.Empty
            FieldInfo.Read_Only = False
            FieldInfo.SectionType = "E"
            FieldInfo.TabIndex = 2
            FieldInfo.Width = 50
            MyStruct.Add(FieldInfo)

            FieldInfo = New CLS_Template_Fields
            FieldInfo.Coord_X = 5
            FieldInfo.Coord_Y = 25
            FieldInfo.Description = "Seccion"
            FieldInfo.FieldName = "SectionName"
            FieldInfo.FieldType = "INTEGER"
            FieldInfo.isMandatory = True
            FieldInfo.Length = 100
            FieldInfo.Letter = String.Empty
            FieldInfo.Read_Only = False
            FieldInfo.SectionType = "E"
            FieldInfo.TabIndex = 4
            FieldInfo.Width = 100
            MyStruct.Add(FieldInfo)

            FieldInfo = New CLS_Template_Fields
            FieldInfo.Coord_X = 5
            FieldInfo.Coord_Y = 45
            FieldInfo.Description = "Tipo de Dato"
            FieldInfo.FieldName = "VariableType"
            FieldInfo.FieldType = "INTEGER"
            FieldInfo.isMandatory = True
            FieldInfo.Length = 50
            FieldInfo.Letter = String.Empty
            FieldInfo.Read_Only = True
            FieldInfo.SectionType = "E"
            FieldInfo.TabIndex = 8
            MyStruct.Add(FieldInfo)

            FieldInfo = New CLS_Template_Fields
            FieldInfo.Coord_X = 5
            FieldInfo.Coord_Y = 65
            FieldInfo.Description = "Nombre"
            FieldInfo.FieldName = "VariableName"
            FieldInfo.FieldType = "INTEGER"
            FieldInfo.isMandatory = False
            FieldInfo.Length = 50
            FieldInfo.Letter = String.Empty
            FieldInfo.Read_Only = False
            FieldInfo.SectionType = "E"
            FieldInfo.TabIndex = 12
            FieldInfo.Width = 112
            MyStruct.Add(FieldInfo)

            FieldInfo = New CLS_Template_Fields
            FieldInfo.Coord_X = 5
            FieldInfo.Coord_Y = 85
            FieldInfo.Description = "Descripcion"
            FieldInfo.FieldName = "VariableDescription"
            FieldInfo.FieldType = "INTEGER"
            FieldInfo.isMandatory = False
            FieldInfo.Length = 50
            FieldInfo.Letter = String.Empty
            FieldInfo.Read_Only = False
            FieldInfo.SectionType = "E"
            FieldInfo.TabIndex = 16
            FieldInfo.Width = 112
            MyStruct.Add(FieldInfo)

            ' One field per value slot follows. StringValue allows up to 1000 characters,
            ' BooleanValue carries Letter S, CurrencyValue has type CURRENCY, and DateValue is
            ' laid out as a STRING of up to 255.
            FieldInfo = New CLS_Template_Fields
            FieldInfo.Coord_X = 5
            FieldInfo.Coord_Y = 105
            FieldInfo.Description = "VarPremium"
            FieldInfo.FieldName = "StringValue"
            FieldInfo.FieldType = "STRING"
            FieldInfo.isMandatory = False
            FieldInfo.Length = 1000
            FieldInfo.Letter = String.Empty
            FieldInfo.Read_Only = False
            FieldInfo.SectionType = "E"
            FieldInfo.TabIndex = 20
            MyStruct.Add(FieldInfo)

            FieldInfo = New CLS_Template_Fields
            FieldInfo.Coord_X = 5
            FieldInfo.Coord_Y = 125
            FieldInfo.Description = "varBooleana"
            FieldInfo.FieldName = "BooleanValue"
            FieldInfo.FieldType = "BOOLEAN"
            FieldInfo.isMandatory = False
            FieldInfo.Length = 50
            FieldInfo.Letter = "S"
            FieldInfo.Read_Only = False
            FieldInfo.SectionType = "E"
            FieldInfo.TabIndex = 24
            FieldInfo.Width = 112
            MyStruct.Add(FieldInfo)

            FieldInfo = New CLS_Template_Fields
            FieldInfo.Coord_X = 5
            FieldInfo.Coord_Y = 145
            FieldInfo.Description = "varCurrency"
            FieldInfo.FieldName = "CurrencyValue"
            FieldInfo.FieldType = "CURRENCY"
            FieldInfo.isMandatory = False
            FieldInfo.Length = 50
            FieldInfo.Letter = String.Empty
            FieldInfo.Read_Only = False
            FieldInfo.SectionType = "E"
            FieldInfo.TabIndex = 28
            FieldInfo.Width = 200
            MyStruct.Add(FieldInfo)

            FieldInfo = New CLS_Template_Fields
            FieldInfo.Coord_X = 5
            FieldInfo.Coord_Y = 165
            FieldInfo.Description = "VarDate"
            FieldInfo.FieldName = "DateValue"
            FieldInfo.FieldType = "STRING"
            FieldInfo.isMandatory = False
            FieldInfo.Length = 255
            FieldInfo.Letter = String.Empty
            FieldInfo.Read_Only = False
            FieldInfo.SectionType = "E"
            FieldInfo.TabIndex = 32
            FieldInfo.Width = 112
            MyStruct.Add(FieldInfo)

        Catch ex As Exception
            ' The error is logged to the console and then rethrown. Throw ex restarts the
            ' exception's stack trace at this method.
            Console.WriteLine(String.Format("Estructura de Constantes {0}", ex.Message))
            Throw ex
        End Try
        Return MyStruct
    End Function
End Class
End Namespace
