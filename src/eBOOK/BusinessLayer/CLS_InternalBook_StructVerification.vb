' Finds every public class in the executing assembly that implements IInternalBook, creates an
' instance of each, and runs VerifyBookStruct on it so that its template and tables exist and
' match the class's field structure. After each book's structure is checked, a name-keyed Select
' Case runs that book's default-data or helper setup. Progress is written to the first row of
' ProgressTable, and Application.DoEvents lets the Windows Forms message loop repaint between
' books. VerifyBookStruct either updates an existing book's template when the code version is
' newer or creates the template, book record and tables. CompareVersion decides "newer" with a
' numeric version comparison where possible.
Imports System.Windows.Forms
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.Data.GeneralTables

Namespace eBOOK.BusinessLayer
    Public Class CLS_InternalBook_StructVerification


#Region " Propiedades Publicas "

        ''' <summary>
        ''' Tabla de progreso de tareas
        ''' </summary>
        Public Property ProgressTable() As ProgressTableDataTable
            Get
                Return m_ProgressTable
            End Get
            Set(ByVal value As ProgressTableDataTable)
                m_ProgressTable = value
            End Set
        End Property
#End Region

#Region " Campos Privados "

        ''' <summary>
        ''' Protected so derived classes can reach the table directly; the public property simply
        ''' wraps this field.
        ''' </summary>
        Protected m_ProgressTable As ProgressTableDataTable
#End Region

#Region " Constructor "

        Public Sub New()
            ' Guarantees a non-null table after construction; a caller can still assign Nothing
            ' later, which ExecuteBookVerification checks again.
            If ProgressTable Is Nothing Then
                ProgressTable = New ProgressTableDataTable
            End If

        End Sub

#End Region

#Region " Metodos Publicos "

        ''' <summary>
        ''' Funcion que recorre las clases del ensamblado y guarda los cambios de 
        ''' estructura a las tablas de los libros internos.
        ''' </summary>
        Public Function ExecuteBookVerification() As Integer
            Try
                ' GetExportedTypes yields only public types, so a non-public IInternalBook
                ' implementation is never discovered.
                Dim TypeArray() As Type = System.Reflection.Assembly.GetExecutingAssembly.GetExportedTypes
                If TypeArray IsNot Nothing AndAlso TypeArray.Length > 0 Then
                    Dim BookList As List(Of InternalBooks.IInternalBook) = New List(Of InternalBooks.IInternalBook)
                    For Each rType As Type In TypeArray
                        ' IsClass excludes interfaces. Each matching class must be creatable
                        ' through CreateInstance by full name with no arguments, otherwise the
                        ' exception propagates to the Catch below.
                        If rType.IsClass AndAlso GetType(InternalBooks.IInternalBook).IsAssignableFrom(rType) Then
                            BookList.Add(CType(System.Reflection.Assembly.GetExecutingAssembly.CreateInstance(rType.FullName), InternalBooks.IInternalBook))
                        End If
                    Next

                    If ProgressTable Is Nothing Then ProgressTable = New ProgressTableDataTable

                    ' Only row 0 is used as the progress row, so an empty table gets one new row
                    ' and any extra rows are ignored.
                    If ProgressTable IsNot Nothing AndAlso ProgressTable.Rows.Count <= 0 Then
                        ProgressTable.Rows.Add(ProgressTable.NewRow)
                    End If

                    Dim CurrentRow As ProgressTableRow = CType(ProgressTable.Rows(0), ProgressTableRow)


                    ' The per-book step is rounded with CInt, which uses banker's rounding. For
                    ' example, 3 books give 33 each, ending at 99; 6 books give 17, ending at 102;
                    ' and 8 books give 12.5 rounded to 12. With no books, 100 / 0 is Double
                    ' infinity and CInt throws OverflowException.
                    Dim percent As Integer = CInt(100 / BookList.Count)

                    CurrentRow.Value = 0
                    CurrentRow.Maximum = 100

                    ' Yields to the UI message loop so a control bound to the progress row can
                    ' refresh while this runs on the UI thread.
                    Application.DoEvents()

                    ' Output flag from VerifyBookStruct. It is reset inside each call, so it
                    ' reflects only the current book and is read by the digitizer case.
                    Dim BookCreated As Boolean = False
                    For Each rBook As InternalBooks.IInternalBook In BookList
                        CurrentRow.Message = String.Format("Actualizando estructura del libro {0} ...", rBook.BookName)

                        ' Structure is verified before the Select Case so that the default-data
                        ' routines below work against tables that already exist.
                        VerifyBookStruct(rBook.BookName,
                                         rBook.BookDescription,
                                         rBook.GetTemplateFieldStruct,
                                         rBook.Version,
                                         rBook.FixedHeaderTable,
                                         BookCreated)

                        ' Each Case builds a fresh instance of a known class to read its BookName
                        ' and compares trimmed upper-case text. Cases are evaluated in order until
                        ' one matches, and a name with no matching Case gets no extra setup.
                        Select Case rBook.BookName.ToString.Trim.ToUpper
                            Case New eBOOK.BusinessLayer.InternalBooks.CLS_ScheduleActivityTypes().BookName.Trim.ToUpper
                                ' CObj forces a late-bound call on the discovered instance, so the
                                ' method is resolved at run time. If the method is absent, the
                                ' call fails when it executes, not when the code compiles.
                                CObj(rBook).CreateOrUpdateHelperMonths()
                            Case New eBOOK.BusinessLayer.InternalBooks.CLS_ScheduleUserBookConfigurationBAL().BookName.Trim.ToUpper
                                CObj(rBook).CreateOrUpdateHelperMonths()
                            Case New eBOOK.BusinessLayer.InternalBooks.CLS_PasswordsTable().BookName.Trim.ToUpper
                                ' This case and the ones below call their setup on a newly created
                                ' instance rather than on rBook.
                                Dim PassBal As New eBOOK.BusinessLayer.InternalBooks.CLS_PasswordsTable()
                                PassBal.UpdateFromTabPass()
                            Case New eBOOK.BusinessLayer.InternalBooks.CLS_ScheduleConfigBAL().BookName.Trim.ToUpper
                                Dim SchBal As New eBOOK.BusinessLayer.InternalBooks.CLS_ScheduleConfigBAL()
                                SchBal.GetOrInstallDefaultSchedule()
                            Case New eBOOK.BusinessLayer.InternalBooks.CLS_ContactDirectoryConfigBAL().BookName.Trim.ToUpper
                                Dim ContBAl As New eBOOK.BusinessLayer.InternalBooks.CLS_ContactDirectoryConfigBAL()
                                ContBAl.GetOrInstallDefaultDirectory()
                            Case New eBOOK.BusinessLayer.InternalBooks.CLS_ForumTopic().BookName.Trim.ToUpper
                                Dim FsBal As New eBOOK.BusinessLayer.InternalBooks.CLS_ForumTopic()
                                FsBal.InstallDefaultTopics()
                            Case New eBOOK.BusinessLayer.InternalBooks.CLS_TiposDeCuentaBAL().BookName.Trim.ToUpper
                                Dim FTCBAL As New eBOOK.BusinessLayer.InternalBooks.CLS_TiposDeCuentaBAL()
                                FTCBAL.InsertaRegistrosDefault()
                            Case New eBOOK.BusinessLayer.InternalBooks.CLS_MesesBAL().BookName.Trim.ToUpper
                                Dim Meses As New eBOOK.BusinessLayer.InternalBooks.CLS_MesesBAL()
                                Meses.InsertaRegistrosDefault()
                                ' For the months book, default rows are inserted before both
                                ' helper-month routines run.
                                Meses.CreateOrUpdateHelperMonths()
                                Meses.CreateOrUpdateHelperMonths2()
                            Case New eBOOK.BusinessLayer.InternalBooks.CLS_AniosBAL().BookName.Trim.ToUpper
                                Dim Anios As New eBOOK.BusinessLayer.InternalBooks.CLS_AniosBAL()
                                Anios.InsertaRegistrosDefault()
                            ' This case matches a fixed literal name instead of a class's BookName
                            ' and installs defaults through the search-key class.
                            Case "AYUDA DE BUSQUEDA".Trim.ToUpper
                                Dim AyudaBusqueda As New eBOOK.BusinessLayer.InternalBooks.CLS_ClaveBusquedaBAL()
                                AyudaBusqueda.InsertaRegistrosDefault()
                            Case New eBOOK.BusinessLayer.InternalBooks.CLS_TipoMovimientosBAL().BookName.Trim.ToUpper
                                Dim TipoMov As New eBOOK.BusinessLayer.InternalBooks.CLS_TipoMovimientosBAL()
                                TipoMov.InsertaRegistrosDefault()
                            Case New eBOOK.BusinessLayer.InternalBooks.CLS_AyudaTablerosCrystalBAL().BookName.Trim.ToUpper
                                Dim AyudaCrystal As New eBOOK.BusinessLayer.InternalBooks.CLS_AyudaTablerosCrystalBAL()
                                AyudaCrystal.InsertaRegistrosDefault()
                            Case New eBOOK.BusinessLayer.InternalBooks.CLS_iDigitalizador_DoctosBAL().BookName.ToString.Trim.ToUpper
                                Dim DigitalizadorBal As New eBOOK.BusinessLayer.InternalBooks.CLS_iDigitalizador_DoctosBAL()
                                ' The table alteration runs only when VerifyBookStruct has just
                                ' created this book in this pass, not on later runs against an
                                ' existing book.
                                If BookCreated Then DigitalizadorBal.AlterTable_iDigitalizador()
                            Case New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.InternalBooks.CLS_Sender_BAL().BookName.ToString.Trim.ToUpper
                                Dim SenderBal As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.InternalBooks.CLS_Sender_BAL()
                                SenderBal.InsertaRegistrosDefault()
                        End Select
                        ' Advances progress after the book's structure and setup both succeed; any
                        ' exception skips the remaining books.
                        CurrentRow.Value += percent
                        Application.DoEvents()
                    Next rBook
                End If
            Catch ex As Exception
                ' The failure is written to the console with the message text and then rethrown,
                ' so the caller still receives the exception.
                Console.WriteLine(String.Format("Generó un error al actualizar la estructura de los libros internos: {0}", ex.Message))
                Throw ex
            End Try

        End Function

#End Region

#Region " Metodos Compartidos "

        ''' <summary>
        ''' Actualiza o crea el template y la base de datos del libro interno
        ''' </summary>
        ''' <param name="BookName">Nombre del libro interno</param>
        Public Shared Function VerifyBookStruct(ByVal BookName As String,
                                                ByVal BookDescription As String,
                                                ByVal Fields As CLS_Template_Field_Collection,
                                                ByVal BookVersion As String,
                                                ByVal FixedTableName As Boolean,
                                                ByRef BookCreated As Boolean) As Integer
            ' Resets the ByRef flag so the caller never sees a value left over from a previous
            ' book.
            BookCreated = False

            ' A missing or blank name, or a null or empty field collection, skips all work and the
            ' function returns the Integer default of 0.
            If Not BookName Is Nothing AndAlso Not BookName.Trim = String.Empty AndAlso Not Fields Is Nothing AndAlso Fields.Count > 0 Then

                ' Busca el libro en la base de datos
                Dim _book As New CLS_Book
                ' GetId looks the book up by name, and a positive id is treated as "book exists".
                Dim idBook As Integer = _book.GetId(BookName)


                ' The existing-book branch does not return a value, so only the creation branch
                ' returns the result of table creation.
                If idBook > 0 Then
                    BookCreated = False
                    ' El libro existe actualizar el template
                    Dim bookInfo = _book.GetBook(idBook)

                    ' A book record without a positive TemplateId gets no template update at all.
                    If bookInfo.TemplateId > 0 Then
                        Dim template As New CLS_Template(bookInfo.TemplateId)
                        ' The type is forced to Base on every update, whatever was stored before.
                        template.TemplateType = LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_TemplateInfo.eType.Base
                        With template
                            .Fields = Fields
                            ' Si la version del libro interno en el template en blanco o es menor a la estructura del libro interno
                            ' actualizar la version
                            If String.IsNullOrEmpty(BookVersion) OrElse CompareVersion(BookVersion, template.Version) > 0 Then
                                template.Version = BookVersion
                                ' Actualizar el template
                                template.Save()
                            End If


                        End With

                    End If
                Else
                    ' El libro no existe en la base de datos crear el libro

                    ' Primero crear el template
                    BookCreated = True
                    Dim TemplateId As Integer
                    Dim template As New CLS_Template
                    With template
                        .Description = BookName
                        ' LastPassword is filled with the current global user's login.
                        .LastPassword = PROCNASA.GLOBAL.gUsuario.Login
                        .Fields = Fields
                        .Version = BookVersion

                        .TemplateType = LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_TemplateInfo.eType.Base

                        ' Save returns the new template id, which is required before the book
                        ' record can reference it; a value of 0 or less aborts creation with an
                        ' exception.
                        TemplateId = .Save()

                        If TemplateId <= 0 Then Throw New Exception(String.Format("Hubo un error al crear el Template del Libro {0}", .Description.Trim))
                    End With


                    ' Segundo crear el libro
                    Dim ebookinfo As New CLS_BookInfo
                    With ebookinfo
                        ' A new book starts with both its initial and current folio set to 1.
                        .ActualFolio = 1
                        .Description = BookDescription
                        .InitialFolio = 1
                        .IsInternalBook = True
                        .LastUser = PROCNASA.GLOBAL.gUsuario.Login
                        .Name = BookName
                        .TemplateId = TemplateId
                        ' With a fixed name, the header table takes the book's name and the detail
                        ' table adds "_HIS" (for example, book "Meses" gives "Meses" and
                        ' "Meses_HIS"). Otherwise, the table-name properties are not set here.
                        If FixedTableName Then
                            .HeaderTableName = BookName
                            .DetailTableName = BookName & "_HIS"
                        End If
                        .ModuleName = "eBook"
                        ' The book record is saved before table creation, which receives the same
                        ' info object.
                        _book.Save(ebookinfo)
                    End With

                    ' Tercero crear las tablas

                    Return _book.CreateNormalBookTables(ebookinfo)

                End If
            End If
        End Function

        ''' <summary>
        ''' When both strings parse as System.Version, they are compared numerically, so "1.10" is
        ''' greater than "1.9". Otherwise the result comes from a case-insensitive string
        ''' comparison, where "1.10" sorts before "1.9". An empty or Nothing stored version fails to
        ''' parse, and any non-empty code version compares greater than it.
        ''' </summary>
        Private Shared Function CompareVersion(ByVal a As String, ByVal b As String) As Integer
            Dim versionA As System.Version = Nothing, versionB As System.Version = Nothing
            If System.Version.TryParse(a, versionA) AndAlso System.Version.TryParse(b, versionB) Then Return versionA.CompareTo(versionB)
            Return String.Compare(a, b, True)
        End Function


#End Region

    End Class
End Namespace
