' Loads, saves, rebuilds and deletes a report workspace: a report linked to a book whose header
' table is filled from the report's SQL statement. The Id constructor reads the book and picks the
' current user's copy of its table when one exists. It also takes the SQL of the first report tied
' to that book. ReBuildTable and Save both depend on OriginalWSTableName, which is set by that
' load or by Save itself. Save creates the book and table on first use, or re-syncs an existing
' book's fields with the statement, and then stores the report; Delete removes the book before the
' report.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.[GLOBAL]

Namespace eBook.BusinessLayer
    Public Class CLS_WorkSpace

        ''' <summary>
        ''' Report record found for the book during FillControl; holds the first match, or only the
        ''' search criteria with Tablero set when nothing matched.
        ''' </summary>
        Private m_Report As CLS_CONF_REPORTES
        Private m_ConfBloq As CLS_Conf_Bloq

        Public Sub New()
            'Fill Empty Constructor

        End Sub

        ''' <summary>
        ''' Loads the workspace for a book Id; any failure during the load surfaces as a new
        ''' Exception that carries only the original message text.
        ''' </summary>
        Public Sub New(ByVal Id As Integer)
            'Fill Constructor
            FillControl(Id)
        End Sub

        ''' <summary>
        ''' Reads the book, then the first report whose Tablero equals the book Id. When the book is
        ''' not found, every property keeps its default; when no report matches, ReportId and
        ''' SqlStatement keep theirs.
        ''' </summary>
        Private Sub FillControl(ByVal BookId As Integer)
            Try
                Dim _bookInfo As eBook.EntityObjects.CLS_BookInfo
                Dim cls_Book As New DataLayer.CLS_Conf_Bloq()
                _bookInfo = cls_Book.GetBook(BookId)
                If _bookInfo IsNot Nothing Then
                    Me.Id = _bookInfo.Id
                    Me.TableName = _bookInfo.HeaderTableName
                    ' Keeps the shared table name apart from TableName, which may be swapped below
                    ' for the user's copy; ReBuildTable derives both of its table names from this
                    ' one.
                    Me.OriginalWSTableName = _bookInfo.HeaderTableName
                    ' Prefers the current user's copy when it exists: with header table CONS_WS_12
                    ' and initials ABC, TableName becomes CONS_WS_12_ABC, otherwise it stays
                    ' CONS_WS_12.
                    If Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.TableExists(Me.TableName & "_" & gUsuario.Iniciales, CONFIG.SystemConnectionString) Then
                        Me.TableName = Me.TableName & "_" & gUsuario.Iniciales
                    End If
                    'Obtener la sentencia Sql del Reporte
                    Me.m_Report = New DataLayer.CLS_CONF_REPORTES()
                    Me.m_Report.Tablero = Me.Id
                    Dim _reports As List(Of DataLayer.CLS_CONF_REPORTES)
                    ' FindBy is given m_Report as a filter with only Tablero set; if several
                    ' reports match, only the first in the returned order is used.
                    _reports = DataLayer.CLS_CONF_REPORTES.FindBy(Me.m_Report)
                    If _reports IsNot Nothing AndAlso _reports.Count > 0 Then
                        Me.m_Report = _reports(0)
                        With Me.m_Report
                            Me.ReportId = .Id
                            Me.SqlStatement = .SentenciaSql
                        End With
                    End If
                End If
                _bookInfo = Nothing
            Catch ex As Exception
                ' Only the message is carried into the new exception; the original exception is
                ' not attached as inner.
                Dim _ErrorMessage As String = "Error al crear la instancia de Workspace, " + ex.Message
                System.Console.WriteLine(_ErrorMessage)
                Throw New Exception(_ErrorMessage)
            End Try
        End Sub

        ''' <summary>
        ''' WorkspaceId is a report Id: the report is read first, and its BookWorkSpaceId leads to
        ''' the book. Returns True only on success; every other path throws.
        ''' </summary>
        Public Function Delete(ByVal WorkspaceId As Integer) As Boolean
            'Cargar el Reporte Asociado
            Dim cls_Report As New CLS_ReportBAL
            Dim _reportInfo As eBook.EntityObjects.CLS_ReportInfo
            _reportInfo = cls_Report.GetReport(WorkspaceId)
            If _reportInfo IsNot Nothing AndAlso _reportInfo.BookWorkSpaceId > 0 Then

                'Cargar el Libro Asociado
                Dim cls_BookBLO As New eBOOK.BusinessLayer.CLS_Book
                Dim _WsBookInfo As eBook.EntityObjects.CLS_BookInfo
                _WsBookInfo = cls_BookBLO.GetBook(_reportInfo.BookWorkSpaceId)

                ' Refuses to delete a book not flagged as a workspace, so an ordinary book
                ' referenced by the report is left untouched and an error is raised instead.
                If _WsBookInfo IsNot Nothing AndAlso _WsBookInfo.IsWorkSpace Then
                    'Borrar el Libro Primero
                    cls_BookBLO.DeleteLogic(_reportInfo.BookWorkSpaceId)
                    'Borrar el Reporte Asociado
                    cls_Report.DeleteLogic(WorkspaceId)
                    Delete = True
                Else
                    Throw New Exception(String.Format("El Libro de WorkSpace '{0}' asociado con el Reporte '{1}', no existe.", _reportInfo.BookWorkSpaceId, WorkspaceId))
                End If
            Else
                Throw New Exception(String.Format("El Reporte con Id '{0}', no existe.", WorkspaceId))
            End If
        End Function

        ''' <summary>
        ''' Rebuilds the user's copy first and then the shared table from the same statement.
        ''' OriginalWSTableName must already be set by the Id constructor or by Save. If the first
        ''' rebuild throws, the second is not attempted.
        ''' </summary>
        Public Sub ReBuildTable(ByVal SqlStatement As String)
            Try
                Dim _UserTableName As String = Me.OriginalWSTableName & "_" & gUsuario.Iniciales
                DataLayer.CLS_WorkSpace.ReBuildTable(SqlStatement, _UserTableName)
                DataLayer.CLS_WorkSpace.ReBuildTable(SqlStatement, Me.OriginalWSTableName)
            Catch ex As Exception
                Dim _ErrorMessage As String = "Error al Regenerar la Tabla del Reporte, " + ex.Message
                System.Console.WriteLine(_ErrorMessage)
                Throw New Exception(_ErrorMessage)
            End Try
        End Sub

        ''' <summary>
        ''' Persists a report and its questions and returns the result of CLS_ReportBAL.Save. A
        ''' BookWorkSpaceId of zero or less means no book exists yet, so one is created along with
        ''' its table. Otherwise the existing book's fields are re-synced with the statement. A null
        ''' ReportInfo throws.
        ''' </summary>
        Public Function Save(ByVal ReportInfo As eBook.EntityObjects.CLS_ReportInfo, ByVal ReportQuestions As List(Of eBook.EntityObjects.CLS_ReportQuestionInfo), ByVal SQLStatement As String) As Integer
            If ReportInfo IsNot Nothing Then
                With ReportInfo
                    If .BookWorkSpaceId <= 0 Then 'NO existe el libro, se debe crear
                        Dim cls_Book As New CLS_Book
                        'Crear tabla nueva en la Base de Datos
                        If String.IsNullOrEmpty(Me.OriginalWSTableName) Then
                            ' A table name is generated only when none was loaded, e.g. a next
                            ' available book id of 37 gives CONS_WS_37; an instance built with an
                            ' Id keeps its loaded name.
                            Dim cls_ctrl As New CLS_Conf_Bloq
                            Me.OriginalWSTableName = String.Format("CONS_WS_{0}", cls_ctrl.GetNextAvailableBookId())
                            Me.TableName = Me.OriginalWSTableName
                        End If
                        ' An empty SQLStatement argument falls back to the statement stored on the
                        ' report.
                        If String.IsNullOrEmpty(SQLStatement) Then SQLStatement = ReportInfo.SQLStatement
                        DataLayer.CLS_WorkSpace.BuildTable(SQLStatement, Me.OriginalWSTableName)
                        Dim _TemplateFields As CLS_Template_Field_Collection
                        ' Field definitions come from the schema of the SQL statement itself, not
                        ' from the table just built.
                        _TemplateFields = CLS_Template_Fields.GetFieldCollection(LORVAVEX.PROCNASA.DataAccess.SqlHelper.GetSchemaTable(SQLStatement, CONFIG.SystemConnectionString))
                        'Borrar Tabla Original de la base de datos
                        LORVAVEX.PROCNASA.DataAccess.SqlHelper.DropTable(Me.OriginalWSTableName, CONFIG.SystemConnectionString)
                        'Crear el libro
                        Dim having_extrafields As Boolean = False
                        Dim _BookInfo As New eBook.EntityObjects.CLS_BookInfo
                        _BookInfo.Name = String.Format("Libro del reporte {0}", ReportInfo.Name) 'Se crea un libro temporal, el Reporte se modificará despues
                        _BookInfo.Description = ReportInfo.Description
                        _BookInfo.IsWorkSpace = True
                        _BookInfo.HeaderTableName = Me.OriginalWSTableName
                        Dim _templateInfo As New CLS_Template
                        _templateInfo.Description = _BookInfo.Name 'Se crea un template temporal, el Reporte se modificará despues
                        _templateInfo.TemplateType = eBook.EntityObjects.CLS_TemplateInfo.eType.Workspace
                        _templateInfo.Fields = _TemplateFields
                        ' VerifyBookStruct returns the new book id, which is stored on the report
                        ' so that the report Save below links the two. The table dropped above is
                        ' rebuilt right after from the same statement, so it exists under this
                        ' name when the branch ends.
                        .BookWorkSpaceId = cls_Book.VerifyBookStruct(_BookInfo, _templateInfo, having_extrafields)
                        .ReportType = eBook.EntityObjects.CLS_ReportInfo.eReportType.WorkSpace
                        'Crear la tabla en la base de datos
                        DataLayer.CLS_WorkSpace.ReBuildTable(SQLStatement, Me.OriginalWSTableName)
                    Else 'Ya existe el libro
                        'Cargar el Libro Asociado
                        Dim cls_BookBLO As New CLS_Book
                        Dim _WsBookInfo As eBOOK.EntityObjects.CLS_BookInfo
                        ' The book's HeaderTableName, not TableName or OriginalWSTableName,
                        ' decides which table is rebuilt in this branch.
                        _WsBookInfo = cls_BookBLO.GetBook(.BookWorkSpaceId)
                        If String.IsNullOrEmpty(SQLStatement) Then SQLStatement = ReportInfo.SQLStatement
                        'Crear tabla en la base de datos
                        DataLayer.CLS_WorkSpace.ReBuildTable(SQLStatement, _WsBookInfo.HeaderTableName)
                        'Obtener los campos generados por la Sentencia que no son parte
                        'del libro asociado y se deben borrar para que se actualize el Libro
                        Dim _TemplateFields As CLS_Template_Field_Collection
                        ' Fields are read from the statement's schema after the table has been
                        ' rebuilt under the book's header table name.
                        _TemplateFields = CLS_Template_Fields.GetFieldCollection(LORVAVEX.PROCNASA.DataAccess.SqlHelper.GetSchemaTable(SQLStatement, CONFIG.SystemConnectionString))
                        ' Iterates over a separate list built with ToList, so removing from
                        ' _TemplateFields inside the loop does not disturb the enumeration; fields
                        ' with reserved names are dropped before the book is verified.
                        For Each field As CLS_Template_Fields In _TemplateFields.Cast(Of CLS_Template_Fields).ToList
                            If DataLayer.Functions.isReservedName(field.FieldName) Then
                                _TemplateFields.Remove(field)
                            End If
                        Next
                        ' Template is loaded by the book's TemplateId, and its fields are replaced
                        ' by the statement's fields before VerifyBookStruct runs.
                        Dim _templateInfo As New CLS_Template(_WsBookInfo.TemplateId)
                        _templateInfo.Fields = _TemplateFields
                        Dim add_extrafields As Boolean = False
                        cls_BookBLO.VerifyBookStruct(_WsBookInfo, _templateInfo, add_extrafields)
                    End If
                End With

                'Modificar Parámetros del Reporte y Guardarlo
                Dim cls_ReportBLO As New CLS_ReportBAL
                ' Runs for both branches, after BookWorkSpaceId and ReportType may have been set
                ' on ReportInfo above.
                Save = cls_ReportBLO.Save(ReportInfo, ReportQuestions)
            Else
                Throw New Exception("No se puede guardar un reporte nulo.")
            End If
        End Function

        Private m_Id As Integer
        Public Property Id As Integer
            Get
                Return m_Id
            End Get
            Set(value As Integer)
                m_Id = value
            End Set
        End Property

        Private m_ReportId As Integer
        Public Property ReportId As Integer
            Get
                Return m_ReportId
            End Get
            Set(ByVal Value As Integer)
                m_ReportId = Value
            End Set
        End Property

        Private m_TableName As String = String.Empty
        Public Property TableName As String
            Get
                Return m_TableName
            End Get
            Set(ByVal Value As String)
                m_TableName = Value
            End Set
        End Property

        ''' <summary>
        ''' Starts empty; FillControl or Save fills it in, and ReBuildTable builds both of its table
        ''' names from it.
        ''' </summary>
        Private m_OriginalWSTableName As String = String.Empty
        Public Property OriginalWSTableName As String
            Get
                Return m_OriginalWSTableName
            End Get
            Set(ByVal Value As String)
                m_OriginalWSTableName = Value
            End Set
        End Property

        Private m_SqlStatement As String = String.Empty
        Public Property SqlStatement As String
            Get
                Return m_SqlStatement
            End Get
            Set(ByVal Value As String)
                m_SqlStatement = Value
            End Set
        End Property

        ''' <summary>
        ''' Cache behind SessionWorkSpaceInfo; stays Nothing until the first read or set.
        ''' </summary>
        Private m_SessionWorkSpaceInfo As CLS_SessionWorkSpace

        ''' <summary>
        ''' Loaded lazily on the first read, using ReportId as it is at that moment; a later change
        ''' to ReportId does not refresh it unless the property is first set to Nothing.
        ''' </summary>
        Public Property SessionWorkSpaceInfo As CLS_SessionWorkSpace
            Get
                If Me.m_SessionWorkSpaceInfo Is Nothing Then
                    Me.m_SessionWorkSpaceInfo = Me.GetSessionWorkSpaceInfo()
                End If
                Return Me.m_SessionWorkSpaceInfo
            End Get
            Set(value As CLS_SessionWorkSpace)
                Me.m_SessionWorkSpaceInfo = value
            End Set
        End Property

        ''' <summary>
        ''' Searches session records by ReportId and the current user's initials. Returns the first
        ''' match, or a new empty CLS_SessionWorkSpace when none exists, so callers get an object
        ''' rather than Nothing.
        ''' </summary>
        Public Function GetSessionWorkSpaceInfo() As CLS_SessionWorkSpace
            Try
                Dim _bal As New CLS_SessionWorkSpace()
                Dim _SessionWorkSpaces As List(Of CLS_SessionWorkSpace)
                With _bal
                    .ReportId = Me.ReportId
                    .UserInitials = gUsuario.Iniciales
                End With
                _SessionWorkSpaces = CLS_SessionWorkSpace.FindBy(_bal)
                If _SessionWorkSpaces IsNot Nothing AndAlso _SessionWorkSpaces.Count > 0 Then
                    Return _SessionWorkSpaces.Item(0)
                Else
                    Return New CLS_SessionWorkSpace
                End If
            Catch ex As Exception
                Dim _ErrorMessage As String = "Error al Obtener la información de la sesión de trabajo, " + ex.Message
                System.Console.WriteLine(_ErrorMessage)
                Throw New Exception(_ErrorMessage)
            End Try
        End Function

#Region " Funciones Compartidas "

        ''' <summary>
        ''' Instance wrapper that uses no instance state.
        ''' </summary>
        Public Function GetSimpleHelpTable() As DataTable
            Return DataLayer.CLS_WorkSpace.GetSimpleHelpTable()
        End Function

        Public Shared Function GetWorkSpacesAvailable() As DataTable
            Return DataLayer.CLS_WorkSpace.GetWorkSpacesAvailable()
        End Function

#End Region

    End Class
End Namespace
