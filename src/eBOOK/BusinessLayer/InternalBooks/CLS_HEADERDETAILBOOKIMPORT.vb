' Wraps a data-layer header/detail import configuration as an internal book. It translates between
' the configuration's flat list of tagged field entries and three typed relation lists: header,
' detail and source. Constructors either load a configuration by Id or take one directly, and sort
' its entries into the lists by the tags HFR, DFR and SRC. Save and UpdateBook validate the
' in-memory values, rebuild the configuration's entries from the lists and then call its Insert,
' Update or UpdateBook. m_Config is the shared state: loading sets it, saving creates it if
' absent, and Delete does nothing without it.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

Namespace eBook.BusinessLayer.InternalBooks
    ''' <summary>
    ''' Implements IInternalBook with fixed metadata and a template layout, and adds persistence and
    ''' search on top of the data-layer configuration object.
    ''' </summary>
    Public Class CLS_HEADERDETAILBOOKIMPORT
        Inherits CLS_InternalBook
        Implements IInternalBook

#Region "Local Variables"
        ''' <summary>
        ''' The data-layer object that Save, UpdateBook and Delete act on; it stays Nothing for an
        ''' instance built with the parameterless constructor until Save or UpdateBook creates it.
        ''' </summary>
        Private m_Config As CLS_HEADERDETAIL_IMPORT
        Private m_Id As Integer
        Private m_HeaderBook As Integer
        Private m_DetailBook As Integer
        Private m_ImportBook As Integer
        ''' <summary>
        ''' Each of the three relation lists maps to one ConfigType tag in the stored configuration:
        ''' HFR for header, DFR for detail and SRC for source.
        ''' </summary>
        Private m_HeaderFieldRelations As List(Of CLS_FIELDRELATION)
        Private m_DetailFieldRelations As List(Of CLS_FIELDRELATION)
        Private m_SourceRelationships As List(Of CLS_FIELDRELATION)

        ''' <summary>
        ''' Returned as is by FixedHeaderTable, so every instance reports a fixed header table.
        ''' </summary>
        Public Const m_FixedTableName As Boolean = True
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Leaves every Id at 0 and m_Config at Nothing, which is what FindBy compares against to
        ''' tell set criteria from defaults, and what makes the first Save insert.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Fetches the stored configuration for this Id and unpacks it; any failure in the fetch or
        ''' the unpacking propagates out of the constructor.
        ''' </summary>
        Public Sub New(Id As Integer)
            LoadConfig(Id)
        End Sub

        ''' <summary>
        ''' Unpacks an already fetched configuration without another lookup, as FindBy does for each
        ''' match; passing Nothing raises an exception.
        ''' </summary>
        Public Sub New(Config As CLS_HEADERDETAIL_IMPORT)
            LoadConfig(Config)
        End Sub

#End Region

#Region "Properties"

        Public Property Id() As Integer
            Get
                Return m_Id
            End Get
            Set
                m_Id = Value
            End Set
        End Property

        Public Property HeaderBook() As Integer
            Get
                Return m_HeaderBook
            End Get
            Set
                m_HeaderBook = Value
            End Set
        End Property

        Public Property DetailBook() As Integer
            Get
                Return m_DetailBook
            End Get
            Set
                m_DetailBook = Value
            End Set
        End Property

        Public Property ImportBook() As Integer
            Get
                Return m_ImportBook
            End Get
            Set
                m_ImportBook = Value
            End Set
        End Property

        ''' <summary>
        ''' The getter never returns Nothing, because reading it creates an empty list, so callers
        ''' can Add to it directly.
        ''' </summary>
        Public Property HeaderFieldRelations() As List(Of CLS_FIELDRELATION)
            Get
                If m_HeaderFieldRelations Is Nothing Then
                    m_HeaderFieldRelations = New List(Of CLS_FIELDRELATION)
                End If

                Return m_HeaderFieldRelations
            End Get
            Set
                ' The assigned value replaces the field as given, so assigning Nothing is
                ' possible; the next read then yields a new empty list.
                If m_HeaderFieldRelations Is Nothing Then
                    m_HeaderFieldRelations = New List(Of CLS_FIELDRELATION)
                End If
                m_HeaderFieldRelations = Value
            End Set
        End Property

        Public Property DetailFieldRelations() As List(Of CLS_FIELDRELATION)
            Get
                If m_DetailFieldRelations Is Nothing Then
                    m_DetailFieldRelations = New List(Of CLS_FIELDRELATION)
                End If

                Return m_DetailFieldRelations
            End Get
            Set
                If m_DetailFieldRelations Is Nothing Then
                    m_DetailFieldRelations = New List(Of CLS_FIELDRELATION)
                End If
                m_DetailFieldRelations = Value
            End Set
        End Property

        Public Property SourceRelationships() As List(Of CLS_FIELDRELATION)
            Get
                If m_SourceRelationships Is Nothing Then
                    m_SourceRelationships = New List(Of CLS_FIELDRELATION)
                End If

                Return m_SourceRelationships
            End Get
            Set
                If m_SourceRelationships Is Nothing Then
                    m_SourceRelationships = New List(Of CLS_FIELDRELATION)
                End If
                m_SourceRelationships = Value
            End Set
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Logs failures with the constructor prefix and rethrows them, so callers see the
        ''' exception raised by the data layer or by the overload below.
        ''' </summary>
        Private Sub LoadConfig(ConfigId As Integer)
            Try
                m_Config = New CLS_HEADERDETAIL_IMPORT(ConfigId)
                LoadConfig(m_Config)
            Catch Exception As Exception
                Console.WriteLine("HeaderDetailImportData.Constructor: " & Exception.Message)
                Throw Exception
            End Try
        End Sub

        ''' <summary>
        ''' Copies the book Ids and Id from the configuration, then sorts each field entry into a
        ''' relation list by its tag. Relations are appended to the lists; only constructors call
        ''' this, so the lists start out empty.
        ''' </summary>
        Private Sub LoadConfig(Config As CLS_HEADERDETAIL_IMPORT)
            Try
                ' Only a null configuration is rejected here; zero book Ids pass through and are
                ' caught later by IsValid when saving.
                If Config Is Nothing = False Then
                    m_Config = Config
                    With m_Config
                        DetailBook = .DetailBook
                        HeaderBook = .HeaderBook
                        Id = .Id
                        ImportBook = .ImportBook

                        ' A missing or empty FieldConfig leaves all three lists empty, which is
                        ' allowed on load but makes Save and UpdateBook fail validation.
                        If .FieldConfig Is Nothing = False Then
                            If .FieldConfig.Count > 0 Then

                                ' Null entries are skipped, so the list counts can be lower than
                                ' FieldConfig.Count.
                                For Each FieldConfig As CLS_HeaderDetailImportFieldConfiguration In .FieldConfig
                                    If FieldConfig Is Nothing = False Then
                                        With FieldConfig
                                            Dim FieldRelation As CLS_FIELDRELATION
                                            ' Trimming and uppercasing let a stored tag such as "
                                            ' hfr " match HFR. An entry with any other tag matches
                                            ' no case and is dropped, so it is lost the next time
                                            ' Save rebuilds FieldConfig.
                                            Select Case .ConfigType.Trim.ToUpper
                                                Case "HFR"
                                                    If HeaderFieldRelations Is Nothing Then
                                                        HeaderFieldRelations = New List(Of CLS_FIELDRELATION)
                                                    End If

                                                    FieldRelation = New CLS_FIELDRELATION
                                                    FieldRelation.SourceField = .SourceField
                                                    FieldRelation.TargetField = .TargetField

                                                    HeaderFieldRelations.Add(FieldRelation)
                                                Case "DFR"
                                                    If DetailFieldRelations Is Nothing Then
                                                        DetailFieldRelations = New List(Of CLS_FIELDRELATION)
                                                    End If

                                                    FieldRelation = New CLS_FIELDRELATION
                                                    FieldRelation.SourceField = .SourceField
                                                    FieldRelation.TargetField = .TargetField

                                                    DetailFieldRelations.Add(FieldRelation)
                                                Case "SRC"
                                                    If SourceRelationships Is Nothing Then
                                                        SourceRelationships = New List(Of CLS_FIELDRELATION)
                                                    End If

                                                    FieldRelation = New CLS_FIELDRELATION
                                                    FieldRelation.SourceField = .SourceField
                                                    FieldRelation.TargetField = .TargetField

                                                    SourceRelationships.Add(FieldRelation)
                                            End Select
                                        End With
                                    End If
                                Next
                            End If
                        End If
                    End With
                Else
                    ' Turns a null configuration into an exception that the catch below logs and
                    ' rethrows.
                    Throw New Exception("The configuration entered is not valid.")
                End If
            Catch Exception As Exception
                Console.WriteLine("HeaderDetailImportData.Constructor: " & Exception.Message)
                Throw Exception
            End Try
        End Sub

        ''' <summary>
        ''' Validates the state, writes the Ids and all three relation lists into m_Config, and
        ''' inserts when Id is 0 or updates otherwise. The result is whatever the data layer's
        ''' Insert or Update returns.
        ''' </summary>
        Public Function Save() As Integer
            Try
                ' IsValid either returns True or throws, so in practice every call past this point
                ' runs with valid Ids and non-empty header and source lists.
                If IsValid() Then
                    ' An instance built with the parameterless constructor has no configuration
                    ' yet, so one is created here for the first insert.
                    If m_Config Is Nothing Then
                        m_Config = New CLS_HEADERDETAIL_IMPORT
                    End If

                    With m_Config
                        .DetailBook = DetailBook
                        .HeaderBook = HeaderBook
                        .Id = Id
                        .ImportBook = ImportBook
                        ' FieldConfig is rebuilt from scratch on each call. The stored entries
                        ' then mirror the in-memory lists in the order HFR, DFR, SRC, with null
                        ' relations dropped. For example, 2 header, 0 detail and 1 source relation
                        ' give 3 entries.
                        .FieldConfig = New List(Of CLS_HeaderDetailImportFieldConfiguration)

                        Dim FieldConfig As CLS_HeaderDetailImportFieldConfiguration

                        ' The field is used directly here because IsValid has already ensured the
                        ' header list is not Nothing.
                        For Each Relation As CLS_FIELDRELATION In m_HeaderFieldRelations
                            If Relation Is Nothing = False Then
                                FieldConfig = New CLS_HeaderDetailImportFieldConfiguration
                                FieldConfig.ConfigType = "HFR"
                                FieldConfig.SourceField = Relation.SourceField
                                FieldConfig.TargetField = Relation.TargetField

                                .FieldConfig.Add(FieldConfig)
                            End If
                        Next

                        ' Detail relations are optional: IsValid does not require them, so an
                        ' empty or absent list just adds no DFR entries.
                        If m_DetailFieldRelations Is Nothing = False Then
                            For Each Relation As CLS_FIELDRELATION In m_DetailFieldRelations
                                If Relation Is Nothing = False Then
                                    FieldConfig = New CLS_HeaderDetailImportFieldConfiguration
                                    FieldConfig.ConfigType = "DFR"
                                    FieldConfig.SourceField = Relation.SourceField
                                    FieldConfig.TargetField = Relation.TargetField

                                    .FieldConfig.Add(FieldConfig)
                                End If
                            Next
                        End If

                        If SourceRelationships Is Nothing = False Then
                            For Each Relation As CLS_FIELDRELATION In SourceRelationships
                                If Relation Is Nothing = False Then
                                    FieldConfig = New CLS_HeaderDetailImportFieldConfiguration
                                    FieldConfig.ConfigType = "SRC"
                                    FieldConfig.SourceField = Relation.SourceField
                                    FieldConfig.TargetField = Relation.TargetField

                                    .FieldConfig.Add(FieldConfig)
                                End If
                            Next
                        End If

                        ' Id 0 means the configuration has never been stored.
                        If Id = 0 Then
                            Dim InsertResult As Integer = .Insert
                            ' Reads back the configuration's Id after Insert, so this object
                            ' carries whatever Id the insert left there. A nonzero value sends
                            ' later Save calls to Update.
                            Id = .Id
                            Return InsertResult
                        Else
                            Return .Update
                        End If
                    End With
                End If
            Catch Exception As Exception
                Console.WriteLine("HeaderDetailImportData.Save: " & Exception.Message)
                Throw Exception
            End Try
        End Function

        ''' <summary>
        ''' Delegates to the configuration's DeleteLogic and returns its result.
        ''' </summary>
        Public Function Delete() As Integer
            Try
                If m_Config Is Nothing = False Then
                    Return m_Config.DeleteLogic
                End If
                ' Without a loaded or saved configuration there is nothing to delete, and -1
                ' reports that.
                Return -1
            Catch Exception As Exception
                Console.WriteLine("HeaderDetailImportData.Delete: " & Exception.Message)
                Throw Exception
            End Try
        End Function

        ''' <summary>
        ''' Checks the rules in a fixed order and throws on the first that fails instead of
        ''' returning False. For example, HeaderBook 3 with both DetailBook and ImportBook at 0
        ''' reports only the detail book message.
        ''' </summary>
        Private Function IsValid() As Boolean
            Try
                ' Book Ids must be positive; 0, which is the default, and negative values are both
                ' rejected.
                If m_HeaderBook <= 0 Then
                    Throw New Exception("Header Book Id is required.")
                ElseIf m_DetailBook <= 0 Then
                    Throw New Exception("Detail Book Id is required")
                ElseIf m_ImportBook <= 0 Then
                    Throw New Exception("Import Book Id is required")
                ElseIf m_HeaderFieldRelations Is Nothing OrElse m_HeaderFieldRelations.Count <= 0 Then
                    Throw New Exception("No hay relaciones definidas para el Encabezado.")
                ElseIf m_SourceRelationships Is Nothing OrElse m_SourceRelationships.Count <= 0 Then
                    Throw New Exception("No hay relaciones definidas para la fuente de datos.")
                End If

                Return True
            Catch Exception As Exception
                Console.WriteLine("HeaderDetailImportData.Validation: " & Exception.Message)
                Throw Exception
            End Try
        End Function

        ''' <summary>
        ''' Rebuilds m_Config exactly as Save does, then asks the data layer to apply it to the
        ''' books, passing the truncate flag through. It neither inserts nor changes Id.
        ''' </summary>
        Public Function UpdateBook(TruncateBookTables As Boolean) As Integer
            Try
                If IsValid() Then

                    If m_Config Is Nothing Then
                        m_Config = New CLS_HEADERDETAIL_IMPORT
                    End If

                    With m_Config
                        .DetailBook = DetailBook
                        .HeaderBook = HeaderBook
                        .Id = Id
                        .ImportBook = ImportBook
                        .FieldConfig = New List(Of CLS_HeaderDetailImportFieldConfiguration)

                        Dim FieldConfig As CLS_HeaderDetailImportFieldConfiguration

                        For Each Relation As CLS_FIELDRELATION In m_HeaderFieldRelations
                            If Relation Is Nothing = False Then
                                FieldConfig = New CLS_HeaderDetailImportFieldConfiguration
                                FieldConfig.ConfigType = "HFR"
                                FieldConfig.SourceField = Relation.SourceField
                                FieldConfig.TargetField = Relation.TargetField

                                .FieldConfig.Add(FieldConfig)
                            End If
                        Next

                        If m_DetailFieldRelations Is Nothing = False Then
                            For Each Relation As CLS_FIELDRELATION In m_DetailFieldRelations
                                If Relation Is Nothing = False Then
                                    FieldConfig = New CLS_HeaderDetailImportFieldConfiguration
                                    FieldConfig.ConfigType = "DFR"
                                    FieldConfig.SourceField = Relation.SourceField
                                    FieldConfig.TargetField = Relation.TargetField

                                    .FieldConfig.Add(FieldConfig)
                                End If
                            Next
                        End If

                        ' The property is used here, so an unset source list reads as empty,
                        ' though IsValid has already required at least one source relation.
                        For Each Relation As CLS_FIELDRELATION In SourceRelationships
                            If Relation Is Nothing = False Then
                                FieldConfig = New CLS_HeaderDetailImportFieldConfiguration
                                FieldConfig.ConfigType = "SRC"
                                FieldConfig.SourceField = Relation.SourceField
                                FieldConfig.TargetField = Relation.TargetField

                                .FieldConfig.Add(FieldConfig)
                            End If
                        Next

                        ' The returned value comes from the data layer's UpdateBook unchanged.
                        Return .UpdateBook(TruncateBookTables)
                    End With
                End If
            Catch Exception As Exception
                Console.WriteLine("HeaderDetailImportData.UpdateBook: " & Exception.Message)
                Throw Exception
            End Try
        End Function

        ''' <summary>
        ''' Builds a search filter from only those properties of Config that differ from a new
        ''' instance's defaults, queries the data layer, and wraps each non-null match in a new
        ''' instance. When nothing matches, the function ends without a Return and gives Nothing,
        ''' not an empty list.
        ''' </summary>
        Public Shared Function FindBy(Config As CLS_HEADERDETAILBOOKIMPORT) _
            As List(Of CLS_HEADERDETAILBOOKIMPORT)
            Try

                Dim result As List(Of CLS_HEADERDETAIL_IMPORT)

                If Config Is Nothing = False Then
                    ' A new instance provides the default values (0 for every Id), so any property
                    ' still at its default is left out of the filter.
                    Dim OriginalConfig = New CLS_HEADERDETAILBOOKIMPORT
                    Dim FilterConfig As New CLS_HEADERDETAIL_IMPORT
                    With Config
                        ' Example: a Config with only HeaderBook = 7 produces a filter with
                        ' HeaderBook 7 and every other field left as the new filter object has it.
                        If .DetailBook <> OriginalConfig.DetailBook Then
                            FilterConfig.DetailBook = .DetailBook
                        End If
                        If .HeaderBook <> OriginalConfig.HeaderBook Then
                            FilterConfig.HeaderBook = .HeaderBook
                        End If
                        If .Id <> OriginalConfig.Id Then
                            FilterConfig.Id = .Id
                        End If
                        If .ImportBook <> OriginalConfig.ImportBook Then
                            FilterConfig.ImportBook = .ImportBook
                        End If
                    End With

                    ' Only the four Ids go into the filter; relation lists on Config play no part
                    ' in the search.
                    result = CLS_HEADERDETAIL_IMPORT.FindBy(FilterConfig)

                    If (result Is Nothing = False) AndAlso (result.Count > 0) Then

                        Dim HeadList = New List(Of CLS_HEADERDETAILBOOKIMPORT)

                        For Each ResultConfig As CLS_HEADERDETAIL_IMPORT In result
                            If ResultConfig Is Nothing = False Then
                                ' The configuration-taking constructor unpacks each match, so the
                                ' results come back with their relation lists already filled.
                                HeadList.Add(New CLS_HEADERDETAILBOOKIMPORT(ResultConfig))
                            End If
                        Next

                        Return HeadList
                    End If
                Else
                    ' A null Config is treated as a usage error rather than as a request for
                    ' everything.
                    Throw New Exception("No data entered")
                End If

            Catch Exception As Exception
                Console.WriteLine("HeaderDetailData.FindBy.Error: " & Exception.Message)
                Throw Exception
            End Try
        End Function

        ''' <summary>
        ''' Passes straight through to the data layer, which builds the report table.
        ''' </summary>
        Public Shared Function GetSimpleReportTable() As DataTable
            Return CLS_HEADERDETAIL_IMPORT.GetSimpleReportTable()
        End Function

        Public ReadOnly Property Version() As String Implements IInternalBook.Version
            Get
                Return "5.2.3.7"
            End Get
        End Property


        ''' <summary>
        ''' Reads the class-wide constant, so the answer is the same for every instance.
        ''' </summary>
        Public ReadOnly Property FixedHeaderTable() As Boolean Implements IInternalBook.FixedHeaderTable
            Get
                Return m_FixedTableName
            End Get
        End Property


        Public ReadOnly Property BookName() As String Implements IInternalBook.BookName
            Get
                Return "Encabezado_Detalle_ImportData"
            End Get
        End Property

        Public ReadOnly Property BookDescription() As String Implements IInternalBook.BookDescription
            Get
                Return "Relacion de encabezado y detalle."
            End Get
        End Property

        ''' <summary>
        ''' Builds the layout that the template uses for this book: three Id fields in section E and
        ''' three relation columns in section D. Any failure is logged and rethrown.
        ''' </summary>
        Public Function GetTemplateFieldStruct() As CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
            Try
                Dim FieldList As CLS_Template_Field_Collection = Nothing

                FieldList = New CLS_Template_Field_Collection

                Dim Field = New CLS_Template_Fields
                ' The section E fields share X = 5 and step down by 20 on Y (5, 25, 45), and their
                ' tab indexes go 0, 4, 8 in letter order A, B, C.
                Field.Coord_X = 5
                Field.Coord_Y = 5
                Field.Description = "Header Book: Defines the name of the header book to use."
                Field.FieldName = "HeaderBook"
                Field.FieldType = "ID"
                Field.isMandatory = True
                Field.Letter = "A"
                Field.Read_Only = True
                Field.SectionType = "E"c
                Field.TabIndex = 0
                FieldList.Add(Field)

                Field = New CLS_Template_Fields
                Field.Coord_X = 5
                Field.Coord_Y = 25
                Field.Description = "Detail Book: Defines the name of the detail book to use."
                Field.FieldName = "DetailBook"
                Field.FieldType = "ID"
                Field.isMandatory = True
                Field.Letter = "B"
                Field.Read_Only = True
                Field.SectionType = "E"c
                Field.TabIndex = 4
                FieldList.Add(Field)

                Field = New CLS_Template_Fields
                Field.Coord_X = 5
                Field.Coord_Y = 45
                Field.Description = "Import Book: Defines the name of the source book to use."
                Field.FieldName = "ImportBook"
                Field.FieldType = "ID"
                Field.isMandatory = True
                Field.Letter = "C"
                Field.Read_Only = True
                Field.SectionType = "E"c
                Field.TabIndex = 8
                FieldList.Add(Field)

                ' The section D fields set no coordinates or letters, only tab indexes 0, 4 and 8,
                ' matching the order of the section E fields above.
                Field = New CLS_Template_Fields
                Field.Description = "Header Field: The name of the field in the header book to relate."
                Field.FieldName = "NFR1"
                Field.FieldType = "C"
                Field.isMandatory = True
                Field.Read_Only = True
                Field.SectionType = "D"c
                Field.TabIndex = 0
                FieldList.Add(Field)

                Field = New CLS_Template_Fields
                Field.Description = "Detail Field: The name of the field in the detail book to relate."
                Field.FieldName = "DFR1"
                Field.FieldType = "C"
                Field.isMandatory = True
                Field.Read_Only = True
                Field.SectionType = "D"c
                Field.TabIndex = 4
                FieldList.Add(Field)

                Field = New CLS_Template_Fields
                Field.Description = "Source Field: The name of the field in the import book to use."
                Field.FieldName = "SRC1"
                ' The source column uses type AC, unlike the C of the header and detail columns,
                ' and keeps the name SRC1 as it stands.
                Field.FieldType = "AC"
                Field.isMandatory = True
                Field.Read_Only = True
                Field.SectionType = "D"c
                Field.TabIndex = 8
                FieldList.Add(Field)

                Return FieldList

            Catch Exception As Exception
                Console.WriteLine("HeaderDetailImportData.GetTemplateFieldStruct.Error: " & Exception.Message)
                Throw Exception
            End Try
        End Function
#End Region
    End Class

End Namespace
