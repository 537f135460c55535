' Wraps one book document made of a header table and a detail table, each reached through a
' data-layer object of the same class name that is built only when the book names that table. The
' usual order is: construct with the book info, call SetNumDocto to point both tables at a
' document number, edit dtEnc and dtDet, then call Save, Update or Delete. Save writes the header
' first, reads back its key and number, and then stamps them into the detail rows before writing
' those. Import, copy and move build a second instance and copy every non-reserved column by name
' between the two. Binding and GetLeftFields are shared helpers that read a master table row for
' the template fields that follow a key field.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace eBook.BusinessLayer
    Public Class CLS_Book_Document

#Region " Class Variables "
        ''' <summary>
        ''' Book configuration that supplies the header and detail table names, plus the Id and Name
        ''' that Save stamps into rows and writes to the log.
        ''' </summary>
        Private bsBookInfo As CLS_BookInfo
        ''' <summary>
        ''' Header data-layer object; it stays Nothing when the book has no header table name, so
        ''' each method checks it before use.
        ''' </summary>
        Private daDocument As LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_Book_Document
        ''' <summary>
        ''' Detail data-layer object; same class as the header one but built on the detail table
        ''' name.
        ''' </summary>
        Private daDocumentDET As LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_Book_Document
        ''' <summary>
        ''' User resolved in the constructor; ValidateDocumentforModification checks its
        ''' permissions, and it is also the default for UserInfo.
        ''' </summary>
        Private bsUser As PROCNASA.Classes.CLS_USUARIO

        ''' <summary>
        ''' Written into NU_TEMPLATE on every Save; it can only be set through the write-only
        ''' ParentBook property and is 0 if never set.
        ''' </summary>
        Private pParentBook As Integer
        ''' <summary>
        ''' Header key, filled by Save from GetCve_Enc after the header write; detail rows take it
        ''' as cve_doc, and Save requires it to be above 0.
        ''' </summary>
        Private pHDRId As Integer
        ''' <summary>
        ''' Login source for the register and modified audit columns in Save; when it is Nothing,
        ''' Save writes "System" instead.
        ''' </summary>
        Private uUsrInfo As PROCNASA.Classes.CLS_USUARIO
#End Region

        ''' <summary>
        ''' Passes straight through to the header data-layer table, so reading it throws
        ''' NullReferenceException when the book has no header table.
        ''' </summary>
        Public Property dtEnc As DataTable
            Get
                Return daDocument.dtDocument
            End Get
            Set(ByVal value As DataTable)
                daDocument.dtDocument = value
            End Set
        End Property

        ''' <summary>
        ''' Passes straight through to the detail data-layer table, with the same Nothing rule as
        ''' dtEnc.
        ''' </summary>
        Public Property dtDet As DataTable
            Get
                Return daDocumentDET.dtDocument
            End Get
            Set(ByVal value As DataTable)
                daDocumentDET.dtDocument = value
            End Set
        End Property


#Region " Class Properties "
        Public WriteOnly Property ParentBook As Integer
            Set(ByVal value As Integer)
                pParentBook = value
            End Set
        End Property

        ''' <summary>
        ''' Stays 0 until a Save has written the header.
        ''' </summary>
        Public ReadOnly Property HDRId As Integer
            Get
                Return pHDRId
            End Get
        End Property

        ''' <summary>
        ''' Replacing this changes only the login written to audit columns; the permission check
        ''' keeps using bsUser.
        ''' </summary>
        Public Property UserInfo() As PROCNASA.Classes.CLS_USUARIO
            Get
                Return uUsrInfo
            End Get
            Set(ByVal value As PROCNASA.Classes.CLS_USUARIO)
                uUsrInfo = value
            End Set
        End Property
#End Region

#Region " Class Methods "
        ''' <summary>
        ''' Uses the process-wide system connection string.
        ''' </summary>
        Public Sub New(ByVal Book As CLS_BookInfo)
            Me.New_(Book, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        End Sub

        Public Sub New(ByVal Book As CLS_BookInfo, ByVal ConnectionString As String)
            Me.New_(Book, ConnectionString)
        End Sub

        ''' <summary>
        ''' Shared body of both constructors. A blank or Nothing table name leaves that data-layer
        ''' object Nothing. For example, a book with only a header table gets daDocumentDET =
        ''' Nothing, and every detail step is then skipped.
        ''' </summary>
        Private Sub New_(ByVal Book As CLS_BookInfo, ByVal ConnectionString As String)
            bsBookInfo = Book
            With bsBookInfo
                If .HeaderTableName IsNot Nothing AndAlso .HeaderTableName.Trim <> String.Empty Then
                    daDocument = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_Book_Document(.HeaderTableName, ConnectionString)
                End If
                If .DetailTableName IsNot Nothing AndAlso .DetailTableName.Trim <> String.Empty Then
                    daDocumentDET = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_Book_Document(.DetailTableName, ConnectionString)
                End If
            End With
            ' Assigns a global setting before the user lookup below, so it affects shared state
            ' for the whole process.
            PROCNASA.GLOBAL.CONFIG.CLAVE_SISTEMA = "LORVAVEX"
            Dim uLogin As String
            ' Falls back to the login "System" when no global user is set, for example in
            ' unattended runs.
            If Not PROCNASA.GLOBAL.gUsuario Is Nothing Then
                uLogin = PROCNASA.GLOBAL.gUsuario.Login
            Else
                uLogin = "System"
            End If
            bsUser = PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_(uLogin)
            uUsrInfo = bsUser
        End Sub

        ''' <summary>
        ''' Points every data-layer object that exists at one document number. ImportDocument calls
        ''' this on the source instance before reading its dtEnc rows. Any failure is rethrown as a
        ''' new Exception that carries only the original message text, not the inner exception.
        ''' </summary>
        Public Sub SetNumDocto(ByVal Num_Doc As Integer)
            Try
                If Not (daDocument Is Nothing) Then
                    daDocument.Num_Doc = Num_Doc
                End If
                If Not (daDocumentDET Is Nothing) Then
                    daDocumentDET.Num_Doc = Num_Doc
                End If
            Catch ex As Exception
                Dim userMessage As String = String.Format("Ha ocurrido un error al actualizar el documento. {0}", ex.Message)
                Console.WriteLine(userMessage)
                Throw New Exception(userMessage)
            End Try
        End Sub

        ''' <summary>
        ''' Applies the filter to the header only; the detail table gets just the number. The filter
        ''' is assigned before the number, so it is already in place when Num_Doc changes.
        ''' </summary>
        Public Sub SetNumDocto(ByVal Num_Doc As Integer, ByVal PredefinedFilter As String)
            Try
                If Not (daDocument Is Nothing) Then
                    daDocument.PredefinedFilter = PredefinedFilter
                    daDocument.Num_Doc = Num_Doc
                End If
                If Not (daDocumentDET Is Nothing) Then
                    daDocumentDET.Num_Doc = Num_Doc
                End If
            Catch ex As Exception
                Dim userMessage As String = String.Format("Ha ocurrido un error al actualizar el documento. {0}", ex.Message)
                Console.WriteLine(userMessage)
                Throw New Exception(userMessage)
            End Try
        End Sub

        ''' <summary>
        ''' Same as the single-filter overload, but with separate filters for header and detail.
        ''' </summary>
        Public Sub SetNumDocto(ByVal Num_Doc As Integer, ByVal PredefinedFilterENC As String, ByVal PredefinedFilterDET As String)
            Try
                If Not (daDocument Is Nothing) Then
                    daDocument.PredefinedFilter = PredefinedFilterENC
                    daDocument.Num_Doc = Num_Doc
                End If
                If Not (daDocumentDET Is Nothing) Then
                    daDocumentDET.PredefinedFilter = PredefinedFilterDET
                    daDocumentDET.Num_Doc = Num_Doc
                End If
            Catch ex As Exception
                Dim userMessage As String = String.Format("Ha ocurrido un error al actualizar el documento. {0}", ex.Message)
                Console.WriteLine(userMessage)
                Throw New Exception(userMessage)
            End Try
        End Sub


        ''' <summary>
        ''' Writes the header with True and then the detail with False. A negative header result
        ''' returns at once and the detail is not written. The return value is the detail result
        ''' when a detail table exists, otherwise the header result, and 0 when neither exists. For
        ''' example, header 1 and detail 3 gives 3, while header -1 gives -1.
        ''' </summary>
        Public Function Update() As Integer
            Dim result As Integer = 0
            Try
                ' Updating Header
                If Not (daDocument Is Nothing) Then
                    result = daDocument.Update(True)
                    If result < 0 Then : Return result : End If
                End If

                'Updating Details
                If Not (daDocumentDET Is Nothing) Then
                    result = daDocumentDET.Update(False)
                    Return result
                End If

                Return result
            Catch ex As Exception
                Dim userMessage As String = String.Format("Ha ocurrido un error al actualizar el documento. {0}", ex.Message)
                Console.WriteLine(userMessage)
                Throw New Exception(userMessage)
            End Try
        End Function

        ''' <summary>
        ''' Marks rows rather than removing them: each positive numeric nu_doc_enc is negated, so 42
        ''' becomes -42, and fe_libera is stamped. Rows that are null, non-numeric or already ≤ 0
        ''' are left alone, so a second call does not flip a number back to positive. The changes
        ''' are then saved through Update.
        ''' </summary>
        Public Function Delete() As Integer
            Try
                Dim enc_dr As DataRow
                Dim v_idDocument As Integer = 0
                If Not (daDocument Is Nothing) AndAlso Not (daDocument.dtDocument Is Nothing) AndAlso daDocument.dtDocument.Rows.Count > 0 Then
                    'Get Header Document Info
                    For Each enc_dr In daDocument.dtDocument.Rows
                        If Not IsDBNull(enc_dr(eBookSystemInfo.eBOOKFields.nu_doc_enc)) AndAlso IsNumeric(enc_dr(eBookSystemInfo.eBOOKFields.nu_doc_enc)) AndAlso CInt(enc_dr(eBookSystemInfo.eBOOKFields.nu_doc_enc)) > 0 Then
                            v_idDocument = enc_dr(eBookSystemInfo.eBOOKFields.nu_doc_enc) 'nu_doc_enc
                            enc_dr(eBookSystemInfo.eBOOKFields.nu_doc_enc) *= -1
                            enc_dr(eBookSystemInfo.eBOOKFields.fe_libera) = Now()
                            If Not PROCNASA.GLOBAL.gUsuario Is Nothing Then
                                ' Records who released the document, but only on the header rows
                                ' and only when a global user is set.
                                enc_dr(eBookSystemInfo.eBOOKFields.ID_USUARIO_LIBERA) = PROCNASA.GLOBAL.gUsuario.Login
                            End If
                        End If
                    Next
                End If
                If Not (daDocumentDET Is Nothing) AndAlso Not (daDocumentDET.dtDocument Is Nothing) AndAlso daDocumentDET.dtDocument.Rows.Count > 0 Then
                    ' CurrentRows leaves out rows already marked Deleted in the DataTable, whose
                    ' column values would throw if read.
                    Dim det_Rows As DataRow() = daDocumentDET.dtDocument.Select(String.Empty, String.Empty, DataViewRowState.CurrentRows)
                    If det_Rows.Length > 0 Then
                        Dim det_dr As DataRow
                        For Each det_dr In det_Rows
                            If Not IsDBNull(det_dr(eBookSystemInfo.eBOOKFields.nu_doc_enc)) AndAlso IsNumeric(det_dr(eBookSystemInfo.eBOOKFields.nu_doc_enc)) AndAlso CInt(det_dr(eBookSystemInfo.eBOOKFields.nu_doc_enc)) > 0 Then
                                det_dr(eBookSystemInfo.eBOOKFields.nu_doc_enc) *= -1
                                det_dr(eBookSystemInfo.eBOOKFields.fe_libera) = Now()
                            End If
                        Next
                    End If
                End If
                ' The log entry is written only if Update does not throw, and it is written
                ' whatever number Update returns.
                Dim result As Integer = Update() ' Updating ENC and DET DB Changes
                Dim bit As New Estuder.BusinessLayer.CLS_Bitacora
                bit.PushBitacora(PROCNASA.GLOBAL.gUsuario, Estuder.EntityObjects.CLS_BitacoraInfo.eType.Agregar, String.Format("Eliminación Documento eBook [{0}]", v_idDocument), Estuder.EntityObjects.CLS_OptionTypeInfo.eMinetraElement.eBook_Document)
                Return result
            Catch ex As Exception
                Dim userMessage As String = "Error al eliminar el documento: " + ex.Message
                Console.WriteLine(userMessage)
                Throw New Exception(userMessage)
            End Try
        End Function


        ''' <summary>
        ''' Returns 1 when the edit is allowed and 0 when it is not. It is allowed when no header
        ''' row is loaded, when the first header row's FC_USER_REGISTER matches the current global
        ''' login after trimming and ignoring case ("jdoe " matches "JDOE"), or when bsUser holds
        ''' the Modificar permission. This reads PROCNASA.GLOBAL.gUsuario.Login, so a global user
        ''' must be set whenever a header row exists.
        ''' </summary>
        Public Function ValidateDocumentforModification() As Integer
            Try
                ' Get Header Document Info
                If Not daDocument Is Nothing AndAlso Not daDocument.dtDocument Is Nothing AndAlso daDocument.dtDocument.Rows.Count > 0 Then
                    If daDocument.dtDocument.Rows(0)(eBookSystemInfo.eBOOKFields.FC_USER_REGISTER).ToString.Trim.ToUpper <> PROCNASA.GLOBAL.gUsuario.Login.Trim.ToUpper Then
                        ' DirectCast needs the runtime user object to be a CLS_ELEMENTO; otherwise
                        ' an InvalidCastException is rethrown by the Catch below.
                        If Not DirectCast(Me.bsUser, PROCNASA.Classes.CLS_ELEMENTO).Permisos(eFuncion.Modificar) Then
                            Return 0
                        End If
                    End If
                End If
                Return 1
            Catch ex As Exception
                Dim userMessage As String = "Error de validación de la modificación del Documento de eBOOK: " + ex.Message
                Console.WriteLine(userMessage)
                Throw New Exception(userMessage)
            End Try
        End Function

        ''' <summary>
        ''' Acts only on the first header row, and only when the header table has rows. When there
        ''' is no header row, or no detail table, the function reaches its end without a Return and
        ''' yields 0. When a detail table exists, it returns the document number, a negative write
        ''' result, or throws.
        ''' </summary>
        Public Function Save() As Integer
            ' Declared as String, so the Integer results of Update are converted to text and back
            ' for the < 0 test and the Return.
            Dim uSaved As String = ""
            Dim docNumber As Integer
            Dim enc_dt As DataTable

            Try
                'HEADER
                If Not daDocument Is Nothing AndAlso Not daDocument.dtDocument Is Nothing AndAlso daDocument.dtDocument.Rows.Count > 0 Then
                    'Header and Detail Controls
                    Dim v_usrfld As String = "System"
                    If Not UserInfo Is Nothing Then
                        v_usrfld = UserInfo.Login
                    End If
                    'Header Record operations
                    enc_dt = daDocument.dtDocument
                    ' A null nu_doc_enc means a new document, which gets the book id, registration
                    ' date and user. An existing one gets modified stamps instead. Both paths set
                    ' estado to 0, set the template, and set STAT_REC to 1 only if that column
                    ' exists.
                    If IsDBNull(enc_dt.Rows(0)(eBOOKFields.nu_doc_enc)) Then
                        enc_dt.Rows(0)(eBOOKFields.cve_libro) = bsBookInfo.Id
                        enc_dt.Rows(0)(eBOOKFields.FE_REGISTER) = Now()
                        enc_dt.Rows(0)(eBOOKFields.FC_USER_REGISTER) = v_usrfld

                        ' nu_doc_enc is left null here; the detail step below runs only if the
                        ' header write leaves a number in it.
                        enc_dt.Rows(0)(eBOOKFields.estado) = 0
                        enc_dt.Rows(0)(eBOOKFields.NU_TEMPLATE) = pParentBook
                        If enc_dt.Columns.Contains(eBOOKFields.STAT_REC) Then
                            enc_dt.Rows(0)(eBOOKFields.STAT_REC) = 1
                        End If
                        'New Document
                    Else
                        'Update Document
                        enc_dt.Rows(0)(eBOOKFields.FE_LAST_MODIFIED) = Date.Now
                        enc_dt.Rows(0)(eBOOKFields.FE_LAST_MODIFIED) = Date.Now
                        enc_dt.Rows(0)(eBOOKFields.FC_USER_LAST_MODIFIED) = v_usrfld
                        ' Clears the release user that Delete fills, so a saved document counts as
                        ' not released.
                        enc_dt.Rows(0)(eBOOKFields.ID_USUARIO_LIBERA) = 0
                        enc_dt.Rows(0)(eBOOKFields.estado) = 0
                        enc_dt.Rows(0)(eBOOKFields.NU_TEMPLATE) = pParentBook
                        If enc_dt.Columns.Contains(eBOOKFields.STAT_REC) Then
                            enc_dt.Rows(0)(eBOOKFields.STAT_REC) = 1
                        End If
                    End If
                    ' The header is written first because the detail rows need its key and number.
                    ' A negative result returns before any detail change.
                    uSaved = daDocument.Update(True)
                    If uSaved < 0 Then
                        Return uSaved
                    Else
                        ' GetCve_Enc is read only after a successful header write.
                        pHDRId = daDocument.GetCve_Enc
                    End If

                    'DETAILS
                    If Not daDocumentDET Is Nothing AndAlso Not daDocumentDET.dtDocument Is Nothing AndAlso Not IsDBNull(daDocument.dtDocument.Rows(0)(eBOOKFields.nu_doc_enc)) Then
                        docNumber = daDocument.dtDocument.Rows(0)(eBOOKFields.nu_doc_enc)
                        ' Both keys must be positive. If, say, docNumber is 0, the exception below
                        ' is thrown even though the header has already been written.
                        If docNumber > 0 AndAlso pHDRId > 0 Then
                            Dim det_Rows As DataRow()
                            ' CurrentRows leaves out rows deleted in the DataTable, since their
                            ' fields cannot be read or written.
                            det_Rows = daDocumentDET.dtDocument.Select(String.Empty, String.Empty, DataViewRowState.CurrentRows)
                            If det_Rows.Length > 0 Then
                                Dim det_dr As DataRow
                                For Each det_dr In det_Rows
                                    ' Each key and audit column is filled only when it is null, so
                                    ' rows loaded from the stored document keep their own values.
                                    ' New rows pick up this document's keys, for example cve_doc =
                                    ' pHDRId (57) and nu_doc_enc = docNumber (1203).
                                    If IsDBNull(det_dr(eBOOKFields.cve_libro)) Then
                                        det_dr(eBOOKFields.cve_libro) = bsBookInfo.Id
                                    End If
                                    If IsDBNull(det_dr(eBOOKFields.cve_doc)) Then
                                        det_dr(eBOOKFields.cve_doc) = pHDRId
                                    End If
                                    If IsDBNull(det_dr(eBOOKFields.nu_doc_enc)) Then
                                        det_dr(eBOOKFields.nu_doc_enc) = docNumber
                                    End If
                                    If IsDBNull(det_dr(eBOOKFields.FE_REGISTER)) Then
                                        det_dr(eBOOKFields.FE_REGISTER) = Date.Now
                                    End If
                                    If IsDBNull(det_dr(eBOOKFields.FC_USER_REGISTER)) Then
                                        det_dr(eBOOKFields.FC_USER_REGISTER) = v_usrfld
                                    End If

                                    ' status defaults to 1, but only in tables that have that
                                    ' column.
                                    If daDocumentDET.dtDocument.Columns.Contains(eBOOKFields.status) AndAlso IsDBNull(det_dr(eBOOKFields.status)) Then
                                        det_dr(eBOOKFields.status) = 1
                                    End If
                                    ' Only rows already edited since the last AcceptChanges are
                                    ' stamped here; Added rows are not. An Unchanged row that had
                                    ' a null key filled just above is now Modified too, so it is
                                    ' stamped as well.
                                    If det_dr.RowState = DataRowState.Modified Then
                                        det_dr(eBOOKFields.ID_USUARIO_LIBERA) = 0
                                        det_dr(eBOOKFields.FE_LAST_MODIFIED) = Date.Now
                                    End If
                                Next
                            End If
                            ' The detail write uses False, as in Update.
                            uSaved = daDocumentDET.Update(False)
                            If uSaved < 0 Then
                                Return uSaved
                            End If
                            'Estudios: Document Key-Fields Backup
                            Try
                                CLS_IDRELACIONAL.Save(bsBookInfo.Id, docNumber)
                                CLS_IDRELACIONAL.Update(bsBookInfo.Id, docNumber, pHDRId)
                            Catch ex As Exception
                            End Try
                            Dim bit As New Estuder.BusinessLayer.CLS_Bitacora
                            bit.PushBitacora(PROCNASA.GLOBAL.gUsuario, Estuder.EntityObjects.CLS_BitacoraInfo.eType.Agregar, String.Format("Guardar Documento eBook [{0}] No. [{1}]", bsBookInfo.Name, docNumber), Estuder.EntityObjects.CLS_OptionTypeInfo.eMinetraElement.eBook_Document)
                            ' Returns the document number, not a write count, unlike Update.
                            Return docNumber
                        Else
                            Throw New Exception("La configuración del  eBook, NO permite realizar registros.")
                        End If
                    Else
                        enc_dt = Nothing
                    End If
                End If
            Catch ex As Exception
                Dim userMessage As String = String.Format("Error al actualizar el documento: {0}", ex.Message)
                Console.WriteLine(userMessage)
                Throw New Exception(userMessage)
            End Try
        End Function

        ''' <summary>
        ''' Replaces this document's contents with a copy of a document from another book, loaded
        ''' through a second instance. Both local tables are cleared and the changes accepted; Clear
        ''' removes the rows outright, so no database deletes are queued for them. Only the first
        ''' source header row is copied, into one new header row. Each non-reserved local column is
        ''' read by name from the source, and a column missing there throws ArgumentException.
        ''' Nothing is written until Save is called.
        ''' </summary>
        Public Sub ImportDocument(ByVal ImportBookId As Integer, ByVal ImportDocument As Integer)
            Dim oBookdocument As CLS_Book_Document
            Try
                oBookdocument = New CLS_Book_Document(New CLS_Book().GetBook(ImportBookId))
                oBookdocument.SetNumDocto(ImportDocument)

                If Not oBookdocument Is Nothing Then
                    If Not oBookdocument.dtEnc Is Nothing AndAlso oBookdocument.dtEnc.Rows.Count > 0 Then
                        If Not dtEnc Is Nothing Then
                            dtEnc.Clear()
                            dtEnc.AcceptChanges()
                        Else
                            ' A book without a header table makes dtEnc throw before this check is
                            ' reached, so the check can only act when the data-layer table itself
                            ' is Nothing.
                            Throw New Exception("El eBook Actual NO tiene configurado Encabezado de Documentos")
                        End If
                        If Not dtDet Is Nothing Then
                            dtDet.Clear()
                            dtDet.AcceptChanges()
                        Else
                            Throw New Exception("El eBook Actual NO tiene configurado Detalles de Documentos")
                        End If
                        dtEnc.Rows.Add(dtEnc.NewRow)

                        For Each _DataColumn As DataColumn In dtEnc.Columns
                            If Not LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.isReservedName(_DataColumn.ColumnName) Then
                                dtEnc.Rows(0)(_DataColumn.ColumnName) = oBookdocument.dtEnc.Rows(0)(_DataColumn.ColumnName)
                            End If
                        Next

                        If Not oBookdocument.dtDet Is Nothing AndAlso oBookdocument.dtEnc.Rows.Count > 0 Then
                            For Each oldDR As DataRow In oBookdocument.dtDet.Rows
                                Dim newDR As DataRow = dtDet.NewRow
                                For Each _DataColumn As DataColumn In dtDet.Columns
                                    If Not LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.isReservedName(_DataColumn.ColumnName) Then
                                        newDR(_DataColumn.ColumnName) = oldDR(_DataColumn.ColumnName)
                                    End If
                                Next

                                dtDet.Rows.Add(newDR)
                            Next

                        End If

                    Else
                        Throw New Exception("Documento a IMPORTAR, no tiene definido el Encabezado de Documentos")
                    End If
                Else
                    Throw New Exception("Documento a IMPORTAR, NO ha sido localizado ")
                End If

            Catch ex As Exception
                Dim userMessage As String = "Error al actualizar el documento:  " + ex.Message
                Console.WriteLine(userMessage)
                Throw New Exception(userMessage)
            End Try

        End Sub
        ''' <summary>
        ''' Copies this document into a new document of another book and saves it there, returning
        ''' the destination Save result. Only columns that the destination has, that this table also
        ''' has, and that are not reserved are copied. Every detail row becomes a new destination
        ''' row. The destination resolves its own user in its constructor, so UserInfo set on this
        ''' instance does not carry over.
        ''' </summary>
        Public Function CopyDocumentTo(ByVal DestinationBook As Integer) As Integer
            Dim oDestinationBookDocument As CLS_Book_Document
            Try
                If DestinationBook > 0 Then
                    oDestinationBookDocument = New CLS_Book_Document(New CLS_Book().GetBook(DestinationBook))
                    If Not dtEnc Is Nothing AndAlso dtEnc.Rows.Count > 0 Then
                        ' The destination header table must exist; otherwise dtEnc throws, and the
                        ' Catch below rethrows it with this method's message.
                        oDestinationBookDocument.dtEnc.Rows.Add(oDestinationBookDocument.dtEnc.NewRow)

                        For Each _DataColumn As DataColumn In oDestinationBookDocument.dtEnc.Columns
                            If Not LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.isReservedName(_DataColumn.ColumnName) AndAlso dtEnc.Columns.Contains(_DataColumn.ColumnName) Then
                                oDestinationBookDocument.dtEnc.Rows(0)(_DataColumn.ColumnName) = dtEnc.Rows(0)(_DataColumn.ColumnName)
                            End If
                        Next

                        If Not dtDet Is Nothing AndAlso dtDet.Rows.Count > 0 Then
                            Dim newDR As DataRow
                            For Each oldDR As DataRow In dtDet.Rows
                                newDR = oDestinationBookDocument.dtDet.NewRow
                                For Each _DataColumn As DataColumn In oDestinationBookDocument.dtDet.Columns
                                    If Not LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.isReservedName(_DataColumn.ColumnName) AndAlso dtDet.Columns.Contains(_DataColumn.ColumnName) Then
                                        newDR(_DataColumn.ColumnName) = oldDR(_DataColumn.ColumnName)
                                    End If
                                Next

                                oDestinationBookDocument.dtDet.Rows.Add(newDR)
                            Next
                        End If

                        Return oDestinationBookDocument.Save

                    Else
                        Throw New Exception("Documento a IMPORTAR, no tiene definido el Encabezado de Documentos")
                    End If
                Else
                    Throw New Exception("El Documento a Copiar NO tiene definido el Libro de Destino ")
                End If

            Catch ex As Exception
                Dim userMessage As String = "Error al actualizar el documento: " + ex.Message
                Console.WriteLine(userMessage)
                Throw New Exception(userMessage)
            End Try

        End Function

        ''' <summary>
        ''' Copies first and deletes this document afterwards. If the copy throws, Delete never runs
        ''' and the source stays as it was. The return value is the destination's Save result.
        ''' </summary>
        Public Function MoveDocumentTo(ByVal DestinationBook As Integer) As Integer
            Dim idDestinationDocument As Integer
            idDestinationDocument = CopyDocumentTo(DestinationBook)
            Delete()
            Return idDestinationDocument
        End Function

        ''' <summary>
        ''' Returns False when the book has no header table, when no header row is loaded, or when
        ''' the header number is not a positive number. Otherwise it asks the data layer about the
        ''' header table name and that number.
        ''' </summary>
        Public Function DocumentisUsedbyAnother() As Boolean
            Dim Result As Boolean
            Try
                If bsBookInfo.HeaderTableName IsNot Nothing AndAlso bsBookInfo.HeaderTableName.Trim <> String.Empty Then
                    If Not dtEnc Is Nothing AndAlso dtEnc.Rows.Count > 0 AndAlso Not IsDBNull(dtEnc.Rows(0)(eBOOKFields.nu_doc_enc)) AndAlso IsNumeric(dtEnc.Rows(0)(eBOOKFields.nu_doc_enc)) AndAlso CInt(dtEnc.Rows(0)(eBOOKFields.nu_doc_enc)) > 0 Then
                        Result = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_IDRELACIONAL.DocumentisUsedinHelp(bsBookInfo.HeaderTableName, CInt(dtEnc.Rows(0)(eBOOKFields.nu_doc_enc)))
                    End If
                End If
            Catch ex As Exception
                Dim userMessage As String = "Error al validar si el documento se encuentra usado: " + ex.Message
                Console.WriteLine(userMessage)
                Throw New Exception(userMessage)
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Builds a two-column table of template field name and value, read from the first row of
        ''' the key field's master table. It returns Nothing when the field list is empty or the key
        ''' field has no binding table, binding field or key flag. It returns an empty table when
        ''' the master table has no name or the query returns no rows.
        ''' </summary>
        Public Shared Function Binding(ByVal Fields As CLS_Template_Field_Collection, ByVal KeyField As CLS_Template_Fields, ByVal KeyValue As String, ByVal NumDocValue As Object) As DataTable
            Dim FlexFilters(0) As LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_GENERAL_FILTER
            Dim dt As DataTable = Nothing
            Dim dtAux As DataTable
            If (Not Fields Is Nothing AndAlso Fields.Count > 0 _
                AndAlso Not KeyField Is Nothing AndAlso KeyField.BindingTable > 0 AndAlso KeyField.isKeyField _
                AndAlso Not KeyField.BindingField Is Nothing AndAlso KeyField.BindingField.Trim <> String.Empty) Then
                Dim FieldsLeft As CLS_Template_Field_Collection = GetLeftFields(Fields, KeyField)
                If (Not FieldsLeft Is Nothing AndAlso Fields.Count > 0) Then
                    ' FLD_ALIASES_FIELDNAME, used when rows are added below, must name one of
                    ' these columns or the assignment throws.
                    dt = New DataTable("RTAB")
                    dt.Columns.Add("NameofCol", GetType(System.String))
                    dt.Columns.Add("RealField", GetType(System.String))
                    Dim MasterTable As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_TabEstInfo = New CLS_HELP().GetHelp(KeyField.BindingTable)
                    If Not String.IsNullOrEmpty(MasterTable.TableName) Then
                        ' Filters on NumDocValue only when the key field is of type "V4" with a
                        ' help id and the master table's Field1 is NU_DOC_ENC, ignoring case.
                        ' Otherwise it filters on KeyValue.
                        If (String.Compare(KeyField.FieldType, "V4", True) = 0 AndAlso KeyField.HelpId > 0) And String.Compare(MasterTable.Field1, eBookSystemInfo.eBOOKFields.NU_DOC_ENC, True) = 0 Then
                            FlexFilters(0) = New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_GENERAL_FILTER(CoreFoundation.Common.DataLayer.CLS_GENERAL_FILTER.JoinFilterOperator.AND_, KeyField.BindingField, CoreFoundation.Common.DataLayer.CLS_GENERAL_FILTER.Comparators.Equal, NumDocValue)
                        Else
                            FlexFilters(0) = New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_GENERAL_FILTER(CoreFoundation.Common.DataLayer.CLS_GENERAL_FILTER.JoinFilterOperator.AND_, KeyField.BindingField, CoreFoundation.Common.DataLayer.CLS_GENERAL_FILTER.Comparators.Equal, KeyValue)
                        End If
                        ' A second filter always narrows NU_DOC_ENC: to NumDocValue when that is a
                        ' positive number, else to any value above 0. For example, KeyValue "A12"
                        ' with NumDocValue 7 gives BindingField = 'A12' AND NU_DOC_ENC = 7.
                        If (Not NumDocValue Is Nothing AndAlso IsNumeric(NumDocValue) AndAlso NumDocValue > 0) Then
                            ReDim Preserve FlexFilters(1)
                            FlexFilters(1) = New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_GENERAL_FILTER(CoreFoundation.Common.DataLayer.CLS_GENERAL_FILTER.JoinFilterOperator.AND_, eBOOKFields.NU_DOC_ENC, CoreFoundation.Common.DataLayer.CLS_GENERAL_FILTER.Comparators.Equal, NumDocValue)
                        Else
                            ReDim Preserve FlexFilters(1)
                            FlexFilters(1) = New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_GENERAL_FILTER(CoreFoundation.Common.DataLayer.CLS_GENERAL_FILTER.JoinFilterOperator.AND_, eBOOKFields.NU_DOC_ENC, CoreFoundation.Common.DataLayer.CLS_GENERAL_FILTER.Comparators.Greater_Than, 0)
                        End If

                        dtAux = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetSimpleQueryTable(Nothing, MasterTable.TableName, FlexFilters)
                        If (Not dtAux Is Nothing AndAlso dtAux.Rows.Count > 0) Then
                            Dim dr As DataRow
                            For Each fl As CLS_Template_Fields In FieldsLeft
                                ' Fields whose binding column is missing from the query result are
                                ' skipped. Values are trimmed text, and a DBNull becomes an empty
                                ' string through ToString.
                                If Not fl Is Nothing AndAlso dtAux.Columns.Contains(fl.BindingField) Then
                                    dr = dt.NewRow
                                    dr(LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.Functions.FLD_ALIASES_FIELDNAME) = fl.FieldName
                                    dr("RealField") = dtAux.Rows(0)(fl.BindingField).ToString.Trim
                                    dt.Rows.Add(dr)
                                End If
                            Next
                        End If
                    End If
                End If
            End If
            Return dt
        End Function

        ''' <summary>
        ''' Collects the fields after KeyField (higher TabIndex) that are bound to a table with the
        ''' same name, ignoring case, skipping key fields and stopping at the first later key field
        ''' on that table. Fields are visited in collection order, not sorted. For example, with the
        ''' key at 2 on T and later fields 3 on T, 4 on U, 5 on T as a key, and 6 on T, the result
        ''' is [3]. It returns Nothing for empty input or an unnamed key table.
        ''' </summary>
        Private Shared Function GetLeftFields(ByVal Fields As CLS_Template_Field_Collection, ByVal KeyField As CLS_Template_Fields) As CLS_Template_Field_Collection
            Dim result As CLS_Template_Field_Collection = Nothing
            Dim FieldsRight As CLS_Template_Field_Collection = Nothing
            Dim NextBindingTableInfo As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_TabEstInfo

            If Not Fields Is Nothing AndAlso Fields.Count > 0 AndAlso Not KeyField Is Nothing Then
                Dim TABESTDAL As CLS_TAB_EST = New CLS_TAB_EST
                NextBindingTableInfo = TABESTDAL.GetTab_Est(KeyField.BindingTable)
                FieldsRight = New CLS_Template_Field_Collection
                If Not String.IsNullOrEmpty(NextBindingTableInfo.TableName) Then
                    Dim ThisTable As String = NextBindingTableInfo.TableName
                    For Each uField As CLS_Template_Fields In Fields
                        If Not uField Is Nothing AndAlso uField.TabIndex > KeyField.TabIndex AndAlso uField.BindingTable > 0 Then
                            ' Each candidate field costs one table-info lookup, and the name
                            ' comparison below is the only link between fields.
                            NextBindingTableInfo = TABESTDAL.GetTab_Est(uField.BindingTable)
                            If Not String.IsNullOrEmpty(NextBindingTableInfo.TableName) Then
                                Dim OtherTable As String = NextBindingTableInfo.TableName
                                If String.Compare(ThisTable, OtherTable, True) = 0 Then
                                    If Not uField.isKeyField Then
                                        FieldsRight.Add(uField)
                                    Else
                                        result = FieldsRight
                                        Exit For
                                    End If
                                End If
                            End If
                        End If

                    Next
                    ' Both exits hand back the same FieldsRight collection, so it is empty rather
                    ' than Nothing when no field matched.
                    result = FieldsRight
                End If
            End If
            Return result

        End Function

#End Region

    End Class
End Namespace
