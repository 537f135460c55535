' Works out, for one book, whether it is a list tied to a CRM master book and, if it is, loads
' that master's document and field information for later calls. The constructor runs LoadInfo
' once. LoadInfo checks that an internal book named Maestro_CRM exists, then that the current book
' is a CRM list, then fetches the master book, builds a CLS_Book_Document over it and reads the
' list's field table. setNumDocto and FieldisinParentBook rely on that state and do nothing, or
' answer False, when a step did not complete.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

Namespace eBook.BusinessLayer
Public Class CLS_CRM
    ''' <summary>
    ''' Master book resolved by LoadInfo; FieldisinParentBook compares field owners against its
    ''' Name.
    ''' </summary>
    Private _masterBook As EntityObjects.CLS_BookInfo


    ''' <summary>
    ''' The book is stored in the backing field before LoadInfo runs, because LoadInfo reads it
    ''' through CurrentBook. LoadInfo catches its own exceptions, so construction does not fail even
    ''' when the repository lookups do.
    ''' </summary>
    Sub New(ByVal CurrentBook As EntityObjects.CLS_BookInfo)
        _currentBook = CurrentBook
        LoadInfo()
    End Sub
    ReadOnly Property CurrentBookisCRMList As Boolean
        Get
            Return _currentBookIsCRMList

        End Get
    End Property
    Private _currentBookIsCRMList As Boolean
    ''' <summary>
    ''' entrada y salida del libro usado para consultar informacion del maestro_crm
    ''' </summary>
    Property CurrentBook As EntityObjects.CLS_BookInfo
        Get
            Return _currentBook
        End Get

        Set(value As EntityObjects.CLS_BookInfo)
            ' Setting a new book after construction does not rerun LoadInfo, so the CRM flags,
            ' master document and field table still describe the original book.
            _currentBook = value
        End Set
    End Property
    Private _currentBook As EntityObjects.CLS_BookInfo
    ReadOnly Property isCRMInstalled As Boolean
        Get
            Return _crmInstalled

        End Get

    End Property

    Private _crmInstalled As Boolean
    ''' <summary>
    ''' documento del maestro crm
    ''' </summary>
    Public Property MasterDocument As CLS_Book_Document
        Get
            Return _masterDocument
        End Get
        Set(value As CLS_Book_Document)
            _masterDocument = value
        End Set
    End Property
    Private _masterDocument As CLS_Book_Document
    ReadOnly Property dtFieldsInfo As DataTable
        Get
            Return _fieldsInfo
        End Get

    End Property
    ''' <summary>
    ''' Filled only when a master book is found; FieldisinParentBook expects it to have columns
    ''' named key and langvalue.
    ''' </summary>
    Private _fieldsInfo As DataTable

    ''' <summary>
    ''' Each step gates the next. A failure logged by the Catch leaves every later field at its
    ''' default: False for the flags and Nothing for the master document and field table.
    ''' </summary>
    Private Sub LoadInfo()
        Try
            _crmInstalled = isCRMInstalledOnRepository()
            If _crmInstalled Then
                ' An Id of zero or less skips the list checks, so CurrentBookisCRMList stays
                ' False.
                If CurrentBook IsNot Nothing AndAlso CurrentBook.Id > 0 Then
                    _currentBookIsCRMList = isCRMList(CurrentBook.Id)
                    If _currentBookIsCRMList Then
                        _masterBook = GetMasterBook(CurrentBook.Id)
                        If _masterBook IsNot Nothing AndAlso _masterBook.Id > 0 Then
                            _masterDocument = New CLS_Book_Document(_masterBook)
                            _fieldsInfo = CLS_CRM_LISTMASTERFIELDS.GetFieldsInfo(CurrentBook.Id)


                        Else
                            Console.WriteLine("ATENCION, el libro del crm no tiene definido el maestro crm, por favor revise su configuracion en el diseñador de libros")

                        End If
                    End If

                End If

            End If
        Catch ex As Exception
            Console.WriteLine("Error obteniendo informacion del maestro crm " & ex.Message)
        End Try
    End Sub
    Private Function isCRMInstalledOnRepository() As Boolean
        Dim isInstalled As Boolean
        Try
            ' Builds a search example for an internal book named Maestro_CRM; any match counts as
            ' installed.
            Dim masterCrminfo As New EntityObjects.CLS_BookInfo
            masterCrminfo.Name = "Maestro_CRM"
            masterCrminfo.IsInternalBook = True
            Dim books As List(Of EntityObjects.CLS_BookInfo) = New CLS_Conf_Bloq().SimpleHelp_FindBy(masterCrminfo)
            If Not books Is Nothing AndAlso books.Count > 0 Then
                isInstalled = True


            End If

        Catch ex As Exception
            Dim msg As String = String.Format("Error determinando la instalacion del maestro CRM, {0}", ex.Message)
            Console.WriteLine(msg)
            ' Rethrows with the message text only. On the constructor path LoadInfo catches it and
            ' logs it a second time.
            Throw New Exception(msg)
        End Try
        Return isInstalled
    End Function
    Private Function isCRMList(ByVal ListId As Integer) As Boolean
        Dim isList As Boolean
        Try
            isList = CLS_CRM_LISTCATALOG.isCRMList(ListId)

        Catch ex As Exception
            ' Errors are logged and swallowed here, so a failed check reads as not a CRM list.
            Console.WriteLine("Error determinando la instalacion del maestro_CRM" & ex.Message)
        End Try
        Return isList
    End Function
    Public Function GetMasterBook(ByVal listid As Integer) As EntityObjects.CLS_BookInfo
        Dim masterBook As EntityObjects.CLS_BookInfo = Nothing
        Try
            Dim BookId As Integer = CLS_CRM_LISTCATALOG.GetCRMMasterBookId(listid)
            ' A master id of zero or less returns Nothing, which LoadInfo reports as a missing
            ' master configuration.
            If BookId > 0 Then
                masterBook = New CLS_Conf_Bloq().GetBook(BookId)
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("Error obteniendo información del maestro crm, {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)

        End Try
        Return (masterBook)
    End Function
    Public Sub setNumDocto(ByVal DocumentNumber As Integer)
        Try
            ' Does nothing unless this book is a CRM list with a loaded master document.
            If _currentBookIsCRMList AndAlso Not _masterDocument Is Nothing Then
                _masterDocument.SetNumDocto(DocumentNumber)
            End If

        Catch ex As Exception
            Console.WriteLine("Error estableciendo numero de docto en maestro_crm" & ex.Message)
            ' Throw without an argument passes the original exception and its stack trace on to
            ' the caller.
            Throw

        End Try
    End Sub
    Public Function FieldisinParentBook(ByVal FieldName As String) As Boolean
        Dim res As Boolean
        Try

            ' A Nothing or blank name, an excluded field, or a missing or empty field table all
            ' fall through to False.
            If Not FieldName Is Nothing AndAlso FieldName.Trim <> String.Empty AndAlso Not isExcludedField(FieldName) AndAlso dtFieldsInfo IsNot Nothing AndAlso dtFieldsInfo.Rows.Count > 0 Then
                ' Single quotes are doubled for the DataTable filter syntax; for example, O'Nombre
                ' becomes key='O''Nombre'.
                Dim rows() As DataRow = dtFieldsInfo.Select("key='" & FieldName.Replace("'", "''") & "'", String.Empty, DataViewRowState.CurrentRows)
                If rows.Length > 0 Then

                    ' Only the first matching row is checked, and both sides are trimmed and
                    ' upper-cased. For example, a langvalue of " maestro_crm " matches a master
                    ' named Maestro_CRM.
                    If rows(0)("langvalue").ToString().Trim.ToUpper = _masterBook.Name.Trim.ToUpper Then
                        Return True


                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors are logged rather than thrown, and the result is then False.
            Console.WriteLine("Error determinando si el campo esta en el libro padre." & ex.Message)
        End Try
        Return res
    End Function
    ''' <summary>
    ''' Case-insensitive membership test against a fixed list; for example, "texto_remite" matches
    ''' TEXTO_REMITE and returns True.
    ''' </summary>
    Private Function isExcludedField(ByVal FieldName As String) As Boolean
        Dim excludedFields As String()
        excludedFields = New String() {"DESTINO", "REMITE", "TEXTO_REMITE", "TEXTO_DESTINO", "TEXTO_PROCEDENCIA", "ANEXO_NOMBRE"}

        Dim i As Integer
        With excludedFields
            ' Counts from 1 to Length and indexes with i - 1, so every element from 0 through
            ' Length - 1 is checked.
            For i = 1 To .Length

                If UCase(FieldName) = UCase(excludedFields(i - 1)) Then
                    Return True

                End If

            Next
        End With

        Return False
    End Function
End Class
End Namespace
