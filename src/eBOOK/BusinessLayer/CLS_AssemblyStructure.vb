' Registers a satellite assembly's default books and removes them again, and wraps several
' data-layer helpers. CLS_AssemblyStructure is abstract. A subclass supplies its identity and a
' list of CLS_BookStructure from GetDefaultBookStruct. ExecuteAssemblyBookStructure walks that
' list, verifies each book through CLS_Book and registers the resulting id under the assembly
' name. Progress is reported through row 0 of ProgressTable and the ProgressPercent event.
' UnInstallSatellite deletes the menus, configuration and registrations keyed by that same name.
' CLS_BookDataset forwards header, details and connection-string assignments to the wrapped
' data-layer dataset, and CLS_Bitacora routes saves to insert or update by Id.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Datasets
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports System.Windows
Imports LORVAVEX.PROCNASA.Data.GeneralTables
Imports System.Windows.Forms
Imports Estuder_BAL = LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports Chk_Net_BAL = LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer

Namespace eBook.BusinessLayer

#Region "Assembly Book Configuration"
    ''' <summary>
    ''' Pairs an assembly field with a book field, its section type and documentation text; the
    ''' string members start as empty strings rather than Nothing.
    ''' </summary>
    Public Class CLS_AppExtAssemblyBookField
        Public Property AssemblyField As String = String.Empty
        Public Property BookField As String = String.Empty
        Public Property SectionType As Mod_Enums.eSectionType
        Public Property FieldDocumentation As String = String.Empty
    End Class
#End Region


#Region "Assembly BAL"
    ''' <summary>
    ''' Clase que determina la estructura de documentación
    ''' que existirá por defecto en el libro.
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class CLS_AssemblyStructure
        Implements IDefaultBooks

        'Obtiene la información de progreso 
        Public Event ProgressPercent(ByVal percent As Integer)

        ''' <summary>
        ''' On a fresh instance the backing field is still Nothing, so this always creates a new
        ''' table; a caller may replace it later through the property.
        ''' </summary>
        Public Sub New()
            If ProgressTable Is Nothing Then
                ProgressTable = New ProgressTableDataTable()
            End If
        End Sub

#Region "Properties"

        ''' <summary>
        ''' Row 0 of this table is the single progress record that ExecuteAssemblyBookStructure
        ''' resets and advances; assigning another table lets a caller observe or share that
        ''' progress.
        ''' </summary>
        Public Property ProgressTable() As ProgressTableDataTable
            Get
                Return m_ProgressTable
            End Get
            Set(value As ProgressTableDataTable)
                m_ProgressTable = value
            End Set
        End Property

#End Region

#Region "MustOverride Methods"

        ''' <summary>
        ''' GetAssemblyName is used as the book's ModuleName, as the registration key and as the key
        ''' for every deletion in UnInstallSatellite, so it must return the same value on every
        ''' call.
        ''' </summary>
        Public MustOverride Function GetAssemblyName() As String Implements IDefaultBooks.GetAssemblyName
        Public MustOverride Function GetAssemblyDescription() As String Implements IDefaultBooks.GetAssemblyDescription
        Public MustOverride Function GetAssemblyIcon() As System.Drawing.Image Implements IDefaultBooks.GetAssemblyIcon
        Public MustOverride Function GetAssemblyUrl() As String Implements IDefaultBooks.GetAssemblyUrl

#End Region
        ''' <summary>
        ''' Protected so derived classes can reach the table directly, bypassing the property.
        ''' </summary>
        Protected m_ProgressTable As ProgressTableDataTable

#Region "Function"

        ''' <summary>
        ''' Registra todos los libros que serán validados y creados
        ''' por default para cada proyecto.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Function ExecuteAssemblyBookStructure() As Integer Implements IDefaultBooks.ExecuteAssemblyBookStructure
            ' Counts the books processed; this count is the return value, so a Nothing or empty
            ' list yields 0.
            Dim cont As Integer = 0
            Dim lBookStruct = GetDefaultBookStruct()
            ' With no books the progress table is left untouched and nothing is registered.
            If lBookStruct IsNot Nothing AndAlso lBookStruct.Count > 0 Then
                If ProgressTable Is Nothing Then ProgressTable = New ProgressTableDataTable()
                ' Guarantees a row exists, because the cast below reads Rows(0) unconditionally.
                If ProgressTable IsNot Nothing AndAlso ProgressTable.Rows.Count <= 0 Then
                    ProgressTable.Rows.Add(ProgressTable.NewRow)
                End If
                Dim lProgressTableRow = CType(ProgressTable.Rows(0), ProgressTableRow)
                ' VB's / is floating division and CInt rounds to nearest, to even on ties, so the
                ' final Value is step times count rather than exactly 100. Example: 3 books give
                ' 33 each, ending at 99; 6 books give 17, ending at 102; 200 books give 0.5, which
                ' rounds to 0, so Value never moves.
                Dim progressStep As Integer = CInt(100 / lBookStruct.Count)
                lProgressTableRow.Value = 0
                lProgressTableRow.Maximum = 100
                ' Lets the window repaint the reset progress before the first, possibly slow,
                ' verification.
                Application.DoEvents()
                Dim book As CLS_BookStructure
                Dim lBookBAL As New CLS_Book()
                For Each book In lBookStruct
                    ' Shows the description when present and otherwise the name; IIf evaluates
                    ' both arguments, which is harmless here because both are plain property
                    ' reads.
                    lProgressTableRow.Message = String.Format(Mod_Titles.Str_VerifyingBook, IIf(String.IsNullOrEmpty(book.Book.Description), book.Book.Name, book.Book.Description))
                    ' Looks up an already stored book with the same name, which takes precedence
                    ' over the subclass's configured book when it exists.
                    Dim lBook As CLS_BookInfo = lBookBAL.GetBook(book.Book.Name)
                    ' Snapshot of the configured book taken before book.Book may be replaced, so
                    ' the mandatory settings defined by the subclass survive the swap below.
                    Dim lBookConfig As CLS_BookInfo = DirectCast(CLS_Reflection.CopyPropertyValues(book.Book), CLS_BookInfo)
                    ' The Book setter rejects a book without a Name, so the stored record must
                    ' carry one.
                    If lBook IsNot Nothing Then
                        book.Book = lBook
                    End If
                    Dim isChanged As Boolean = False
                    ' These three values are forced on every book, whether it came from storage or
                    ' from the subclass.
                    book.Book.IsForModule = True
                    book.Template.TemplateType = CLS_TemplateInfo.eType.ModuleTemplate
                    book.Book.ModuleName = GetAssemblyName()
                    ' Mandatory parameters and process always come from the subclass's
                    ' configuration, overwriting whatever the stored record had.
                    book.Book.MandatoryParameters = lBookConfig.MandatoryParameters
                    book.Book.MandatoryProcess = lBookConfig.MandatoryProcess
                    ' Creates or adjusts the book and template as needed and returns the book's
                    ' id, which is what gets registered.
                    Dim lBookId As Integer = lBookBAL.VerifyBookStruct(book.Book, book.Template, isChanged)
                    ' Records the book structure against this assembly and the verified id, so the
                    ' satellite's books can later be found and deleted by assembly name.
                    CLS_AppExtAssemblyBookConfig.RegisterBookStruct(GetAssemblyName, lBookId, book)
                    cont += 1
                    ' Progress accumulates per book; see the rounding example above for the final
                    ' value.
                    lProgressTableRow.Value += progressStep
                    Application.DoEvents()
                    ' Subscribers receive the cumulative value, not the per-book step.
                    RaiseEvent ProgressPercent(lProgressTableRow.Value)
                    book = Nothing
                Next
            End If
            Return cont
        End Function

        ''' <summary>
        ''' Ellimina toda la configuración que está relacionado a 
        ''' este Satellite
        ''' </summary>
        ''' <param name="ProjectId">Identificador de proyecto al cual se le desinstalo la satelite</param>
        Public Overridable Function UnInstallSatellite(ByVal ProjectId As Integer) As Boolean Implements IDefaultBooks.UnInstallSatellite
            'Ellimina los menús que se crearon para el Satellite.
            Dim menu As New Estuder_BAL.CLS_MENU
            ' The first three removal steps are outside the Try, so an exception in any of them
            ' stops the uninstall and propagates to the caller.
            menu.DeleteSatelliteMenu(GetAssemblyName)
            'Elimina toda la información asociada a la Satellite desde el Administrador de Satellites
            Dim mAssemblyBookConfig As New CLS_AppExtAssemblyBookConfig()
            mAssemblyBookConfig.DeleteAssemblyInformation(GetAssemblyName)
            'Eliminanto el Satelite al servicio de Soporte Remoto.
            Dim lBAL_Satellite As New Chk_Net_BAL.CLS_SatelliteBAL()
            lBAL_Satellite.UnregisterSatellite(GetAssemblyName)
            ' Any failure while contacting the license service is swallowed, so a successful local
            ' cleanup still returns True.
            Try
                Dim _Proxy = New Chk_Net_BAL.CLS_LicenseServiceProxy
                _Proxy.LicenseServiceActive()
                _Proxy.UnregisterSatellite(ProjectId, GetAssemblyName)
            Catch
            End Try
            ' The only return; reaching it means the local deletions ran, not that the license
            ' service unregistered the satellite.
            Return True
        End Function

        ''' <summary>
        ''' Supplies the books ExecuteAssemblyBookStructure verifies; each entry needs a Book with a
        ''' Name and a non-Nothing Template, because the loop writes TemplateType on it.
        ''' </summary>
        Public MustOverride Function GetDefaultBookStruct() As List(Of CLS_BookStructure) Implements IDefaultBooks.GetDefaultBookStruct

#End Region

    End Class

#End Region

#Region "Clases Relacionadas"

    ''' <summary>
    ''' Thin facade over CLS_TAB_EST for resolving bindings between books and fields.
    ''' </summary>
    Public Class CLS_BindingBAL

        ''' <summary>
        ''' The connection string of this instance is used by GetBindingTableId only.
        ''' </summary>
        Private mTablaEst As New CLS_TAB_EST()
        Public Property ConnectionString As String
            Get
                Return mTablaEst.ConnectionString
            End Get
            Set(ByVal value As String)
                mTablaEst.ConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' Obtiene el Bind de la tabla TAB_EST
        ''' </summary>
        ''' <param name="BookName">Nombre de la tabla que se quiere obtener el bind</param>
        ''' <param name="FieldName">Nombre de la columna </param>
        ''' <param name="FieldDescription">Descripción de la columna</param>
        Public Function GetBindingTableId(ByVal BookName As String, ByVal FieldName As String, ByVal FieldDescription As String) As Integer
            Return mTablaEst.GetBindingId(BookName, FieldName, FieldDescription)
        End Function

        ''' <summary>
        ''' Obtiene el nombre de la tabla o libro que está relacionado al Bind
        ''' </summary>
        ''' <param name="BindingId">Identificador del bind</param>
        ''' <remarks></remarks>
        Public Function GetBindingBookTableFromId(ByVal BindingId As Integer) As String
            ' Stays Nothing when BindingId is zero or negative, or when no binding record with a
            ' positive Id is found.
            Dim TableName As String = Nothing
            If BindingId > 0 Then
                ' Uses a fresh CLS_TAB_EST rather than mTablaEst, so the ConnectionString set on
                ' this object does not reach this lookup.
                Dim mTabEstInfo As CLS_TabEstInfo = New CLS_TAB_EST().GetTab_Est(BindingId)
                If mTabEstInfo IsNot Nothing AndAlso mTabEstInfo.Id > 0 Then
                    Dim mBookBAL As New CLS_Book()
                    ' The binding record's table name is passed to GetBookId, and its result is
                    ' returned as a string.
                    TableName = mBookBAL.GetBookId(mTabEstInfo.TableName)
                End If
            End If
            Return TableName
        End Function

    End Class

    ''' <summary>
    ''' Static facade that forwards log-entry reads and writes to DataLayer.CLS_Bitacora.
    ''' </summary>
    Public Class CLS_Bitacora

        Public Shared Function GetEntityObject(ByVal Id As Integer) As CLS_Bitacora_Info
            Return DataLayer.CLS_Bitacora.GetEntityObject(Id)
        End Function

        ''' <summary>
        ''' Función utilizada para guardar cambios en la entidad del log de transacciones
        ''' </summary>
        ''' <remarks>Datos de la bitácora (Instancia de la clase CLS_BitacoraInfo)</remarks>
        Public Shared Function Save(ByVal Bitacora As CLS_Bitacora_Info) As Integer
            Try
                If Not Bitacora Is Nothing Then
                    ' Example: a new entry with Id 0 is inserted; any other Id, including a
                    ' negative one, goes to Update. Either way the data layer's result is
                    ' returned.
                    If Bitacora.Id = 0 Then 'Cuando el Identificador se igual a cero se inserta la información
                        Return DataLayer.CLS_Bitacora.Insert(Bitacora)
                    Else
                        Return DataLayer.CLS_Bitacora.Update(Bitacora)
                    End If
                Else
                    ' Thrown inside the Try, so it is caught below and rewrapped with the
                    ' Err_LogTransError2 message.
                    Throw New Exception(Mod_MsgErr.Err_LogTransError1)
                End If
            Catch ex As Exception
                ' The rethrown exception carries only the formatted message, not the original
                ' exception or its type.
                Dim msg As String = String.Format(Mod_MsgErr.Err_LogTransError2, ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Wraps the data-layer CLS_BookDataset; assigning HeaderTable, DetailsTable or
    ''' ConnectionString here also assigns it on the wrapped dataset.
    ''' </summary>
    Public Class CLS_BookDataset

        ''' <summary>
        ''' Assigned by every constructor, and used by Update, FillTable and the property setters.
        ''' </summary>
        Dim mDataSet As DataLayer.Datasets.CLS_BookDataset
        Public Property HeaderTable() As System.Data.DataTable
            Get
                Return Me.mHeaderTable
            End Get
            Set(value As System.Data.DataTable)
                Me.mHeaderTable = value
                ' Pushed through so the wrapped dataset works with the same table instance.
                mDataSet.HeaderTable = Me.mHeaderTable
            End Set
        End Property
        Private mHeaderTable As System.Data.DataTable
        Private mConnectionString As String
        Public Property ConnectionString() As String
            Get
                Return Me.mConnectionString
            End Get
            Set(value As String)
                Me.mConnectionString = value
                mDataSet.ConnectionString = Me.mConnectionString
            End Set
        End Property
        Public Sub New(BookId As Integer)
            ' mConnectionString is still Nothing during construction, so this sets the wrapped
            ' dataset's ConnectionString to Nothing; set the ConnectionString property afterwards
            ' to supply one.
            mDataSet = New DataLayer.Datasets.CLS_BookDataset(BookId) With {.ConnectionString = Me.mConnectionString}
            Me.mHeaderTable = mDataSet.HeaderTable
        End Sub

        Public Sub New(BookId As Integer, DesiredFilter As String)
            mDataSet = New DataLayer.Datasets.CLS_BookDataset(BookId, DesiredFilter) With {.ConnectionString = Me.mConnectionString}
            Me.mHeaderTable = mDataSet.HeaderTable
        End Sub

        ''' <summary>
        ''' Constructor al se desea cargar 
        ''' </summary>
        ''' <param name="BookId"></param>
        ''' <param name="DesiredFilter"></param>
        ''' <param name="OrderString"></param>
        ''' <param name="LoadDetails"></param>
        ''' <remarks></remarks>
        Public Sub New(BookId As Integer, DesiredFilter As String, OrderString As String, LoadDetails As Boolean)
            ' Only this branch captures DetailsTable; otherwise it stays Nothing until assigned.
            If (LoadDetails) Then
                mDataSet = New DataLayer.Datasets.CLS_BookDataset(BookId, DesiredFilter, OrderString, True) With {.ConnectionString = Me.mConnectionString}
                Me.mHeaderTable = mDataSet.HeaderTable
                Me.mDetailsTable = mDataSet.DetailsTable
            Else
                mDataSet = New DataLayer.Datasets.CLS_BookDataset(BookId, DesiredFilter, OrderString) With {.ConnectionString = Me.mConnectionString}
                Me.mHeaderTable = mDataSet.HeaderTable
            End If
        End Sub

        ''' <summary>
        ''' Here the connection string reaches the data layer at construction and is also stored, so
        ''' the getter reports it.
        ''' </summary>
        Public Sub New(pConnectionString As String, BookId As Integer, DesiredFilter As String)
            mDataSet = New DataLayer.Datasets.CLS_BookDataset(pConnectionString, BookId, DesiredFilter)
            Me.mHeaderTable = mDataSet.HeaderTable
            Me.mConnectionString = pConnectionString
        End Sub

        Public Sub New(BookName As String)
            mDataSet = New DataLayer.Datasets.CLS_BookDataset(BookName) With {.ConnectionString = Me.mConnectionString}
            Me.mHeaderTable = mDataSet.HeaderTable
        End Sub

        Public Sub New(BookName As String, DesiredFilter As String)
            mDataSet = New DataLayer.Datasets.CLS_BookDataset(BookName, DesiredFilter) With {.ConnectionString = Me.mConnectionString}
            Me.mHeaderTable = mDataSet.HeaderTable
        End Sub

        Public Sub New(BookId As Integer, DesiredFilter As String, OrderString As String)
            mDataSet = New DataLayer.Datasets.CLS_BookDataset(BookId, DesiredFilter, OrderString) With {.ConnectionString = Me.mConnectionString}
            Me.mHeaderTable = mDataSet.HeaderTable
        End Sub

        Public Sub New(BookName As String, DesiredFilter As String, OrderString As String)
            mDataSet = New DataLayer.Datasets.CLS_BookDataset(BookName, DesiredFilter, OrderString) With {.ConnectionString = Me.mConnectionString}
            Me.mHeaderTable = mDataSet.HeaderTable
        End Sub

        ''' <summary>
        ''' The connection string goes to the data layer but is not stored here, so this object's
        ''' ConnectionString getter still returns Nothing.
        ''' </summary>
        Public Sub New(BookId As Integer, DesiredFilter As String, OrderString As String, pConnectionString As String)
            mDataSet = (New DataLayer.Datasets.CLS_BookDataset(BookId, DesiredFilter, OrderString, pConnectionString))
            Me.mHeaderTable = mDataSet.HeaderTable
        End Sub

        Public Sub New(BookName As String, DesiredFilter As String, OrderString As String, pConnectionString As String)
            mDataSet = (New DataLayer.Datasets.CLS_BookDataset(BookName, DesiredFilter, OrderString, pConnectionString))
            Me.mHeaderTable = mDataSet.HeaderTable
        End Sub

        ''' <summary>
        ''' Loads within the caller's transaction; the matching Update overload takes the same
        ''' transaction object.
        ''' </summary>
        Public Sub New(BookName As String, DesiredFilter As String, Transaction As CLS_SqlCommandWithTransaction)
            mDataSet = New DataLayer.Datasets.CLS_BookDataset(BookName, DesiredFilter, Transaction)
            Me.mHeaderTable = mDataSet.HeaderTable

        End Sub

        Private mDetailsTable As System.Data.DataTable
        Public Property DetailsTable() As System.Data.DataTable
            Get
                Return Me.mDetailsTable
            End Get
            Set(value As System.Data.DataTable)
                Me.mDetailsTable = value
                mDataSet.DetailsTable = Me.mDetailsTable
            End Set
        End Property

        ''' <summary>
        ''' Only stored; it is not linked to the wrapped dataset.
        ''' </summary>
        Private mBookDataSet As System.Data.DataSet
        Public Property BookDataSet() As System.Data.DataSet
            Get
                Return Me.mBookDataSet
            End Get
            Set(value As System.Data.DataSet)
                Me.mBookDataSet = value
            End Set
        End Property

        ''' <summary>
        ''' Actualiza los datos de la tabla
        ''' </summary>
        Public Sub Update()
            ' Does nothing when no wrapped dataset exists; failures are written to the console and
            ' rethrown with the Err_UpdateTable message, dropping the original exception.
            Try
                If Me.mDataSet IsNot Nothing Then
                    Me.mDataSet.Update()
                End If
            Catch ex As Exception
                Dim msg As String = String.Format(Mod_MsgErr.Err_UpdateTable, ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Sub

        ''' <summary>
        ''' Same handling as Update, with the write done within the given transaction.
        ''' </summary>
        Public Sub Update(Transaction As CLS_SqlCommandWithTransaction)
            Try
                If Me.mDataSet IsNot Nothing Then
                    Me.mDataSet.Update(Transaction)
                End If
            Catch ex As Exception
                Dim msg As String = String.Format(Mod_MsgErr.Err_UpdateTable, ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Sub

        ''' <summary>
        ''' Reloads through the wrapped dataset with the given filter, with the same
        ''' console-and-rewrap error handling under the Err_Fill message.
        ''' </summary>
        Public Sub FillTable(predefinedFilter As String)
            Try
                If Me.mDataSet IsNot Nothing Then
                    mDataSet.FillTable(predefinedFilter)
                End If
            Catch ex As Exception
                Dim msg As String = String.Format(Mod_MsgErr.Err_Fill, ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Sub

    End Class
#End Region

#Region "Book Structure"

    ''' <summary>
    ''' Clase que describe la estructura del libro ,documentación,
    ''' configuración y documentación de campos y seccion.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CLS_BookStructure

        ''' <summary>
        ''' Leaves IdentificationCode empty and Book and Template as Nothing; the setter checks
        ''' apply only once values are assigned.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Assigns through the validating setters, so an empty identification code or a nameless
        ''' book throws here.
        ''' </summary>
        Public Sub New(Identification_Code As String, BookCfg As CLS_BookInfo, Documentation As String, TemplateCfg As CLS_Template)
            Me.IdentificationCode = Identification_Code
            Me.Book = BookCfg
            Me.BookDocumentation = Documentation
            Me.Template = TemplateCfg
        End Sub

        Private mIdentificationCode As String = String.Empty
        ''' <summary>
        ''' Es el indentificador que se utiliza para regustar la documentación del libro,
        ''' Se recomienda que se utilice el GUID de la clase instanciada.
        ''' </summary>
        ''' <value> GUID del libro a registrar </value>
        ''' <returns>Identificado que se utilizará para registar el libro</returns>
        ''' <remarks></remarks>
        Public Property IdentificationCode As String
            Get
                Return Me.mIdentificationCode
            End Get
            Set(value As String)
                ' Whitespace-only codes are rejected too; both Nothing and blank values raise
                ' NullReferenceException with the Err_BookStructNoIdent message.
                If value IsNot Nothing AndAlso value.Trim <> String.Empty Then
                    Me.mIdentificationCode = value
                Else
                    Throw New NullReferenceException(Mod_MsgErr.Err_BookStructNoIdent)
                End If
            End Set
        End Property

        Private mBook As CLS_BookInfo
        ''' <summary>
        ''' Configuración del libro que se documentará
        ''' </summary>
        ''' <returns>Configuración del libro</returns>
        ''' <remarks></remarks>
        Public Property Book() As CLS_BookInfo
            Get
                Return Me.mBook
            End Get
            Set(value As CLS_BookInfo)
                ' A Name is required because ExecuteAssemblyBookStructure looks stored books up by
                ' it.
                If value IsNot Nothing AndAlso Not String.IsNullOrEmpty(value.Name) Then
                    Me.mBook = value
                Else
                    Throw New Exception(Mod_MsgErr.Err_BookStructNoInfo)
                End If
            End Set
        End Property

        Private mTemplate As CLS_Template
        ''' <summary>
        ''' Configuración de la plantilla con la cual se creará el LIBRO
        ''' </summary>
        ''' <returns>Configuración de la plantilla del libro</returns>
        ''' <remarks></remarks>
        Public Property Template() As CLS_Template
            Get
                Return Me.mTemplate
            End Get
            Set(value As CLS_Template)
                ' Not validated, but ExecuteAssemblyBookStructure writes TemplateType on this
                ' object, so it must be set before that runs.
                Me.mTemplate = value
            End Set
        End Property

        Private mBookDocumentation As String = String.Empty
        ''' <summary>
        ''' Propiedad que se utilizará para registrar la documentación 
        ''' del libro.
        ''' </summary>
        ''' <returns>Documentación de la tabla</returns>
        ''' <remarks></remarks>
        Public Property BookDocumentation() As String
            Get
                Return Me.mBookDocumentation
            End Get
            Set(value As String)
                ' Stored as given; Nothing is accepted.
                Me.mBookDocumentation = value
            End Set
        End Property

    End Class
#End Region


End Namespace
