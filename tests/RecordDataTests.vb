Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Sinf
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports DL = LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer

''' <summary>
''' Each test gets its own temporary folder for input and output files, and most tests also open a
''' TestDatabase for the duration of the test.
''' </summary>
Public Class RecordDataTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance for every test, so each test writes into a fresh folder named
    ''' by a GUID, and Dispose deletes that folder together with its contents.
    ''' </summary>
    Private ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))).FullName

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>
    ''' Writes the text to a file in the test folder and returns its full path, which the upload and
    ''' reader methods then take as input.
    ''' </summary>
    Private Function NewFile(name As String, content As String) As String
        Dim file = Path.Combine(Folder, name)
        IO.File.WriteAllText(file, content)
        Return file
    End Function

    ''' <summary>Runs the action, closing each message box it shows; returns the texts of those boxes.</summary>
    Private Shared Function ClosingMessageBoxes(action As Action) As List(Of String)
        ' The texts list and the handled set are touched only by the watcher thread until Join
        ' returns, so no lock is needed.
        Dim texts As New List(Of String), handled As New HashSet(Of Form), done As Boolean = False
        Dim watcher As New Thread(Sub()
                                      Do Until Volatile.Read(done)
                                          For Each form In Application.OpenForms.Cast(Of Form).ToList
                                              ' IsHandleCreated must be true before BeginInvoke
                                              ' can post to the form. The handled set makes sure
                                              ' each box is read and closed only once, even though
                                              ' later passes still see it among the open forms.
                                              If form.GetType.Name = "MessageBoxForm" AndAlso form.IsHandleCreated AndAlso handled.Add(form) Then
                                                  ' The box text is read from a private field of the
                                                  ' box form through reflection.
                                                  texts.Add(CStr(form.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)))
                                                  ' The close is posted to the thread that owns the
                                                  ' box, which is blocked inside the modal call,
                                                  ' rather than done from the watcher thread.
                                                  form.BeginInvoke(Sub() form.Close())
                                              End If
                                          Next
                                          ' Polls every 50 ms until the action has returned.
                                          Thread.Sleep(50)
                                      Loop
                                  End Sub)
        watcher.Start()
        Try
            action()
        Finally
            ' The flag is raised only after the action ends, even when it throws. Join then waits
            ' for the watcher's last pass, so texts is complete and no form is touched after this
            ' method returns.
            Volatile.Write(done, True)
            watcher.Join()
        End Try
        Return texts
    End Function

    ' ---- Record attachments ----

    <Fact>
    Public Sub AttachmentIsUploadedReadListedUpdatedAndDeleted()
        Using db As New TestDatabase
            Dim attach As New CLS_FileAttach
            ' Both uploads attach a file to the same program key and record 7. The later upload is
            ' the one read back by key when the latest record is requested.
            Dim first = attach.UploadFileData(New CLS_FileAttachInfo With {.ProgramSec = "cod_libro", .IdSec = 7}, NewFile("uno.pdf", "primero"))
            Dim last = attach.UploadFileData(New CLS_FileAttachInfo With {.ProgramSec = "cod_libro", .IdSec = 7}, NewFile("dos.txt", "segundo"))
            Dim info = attach.GetFileAttach(first, True)
            ' ContentType holds the extension, and FileSize is the byte count of the content:
            ' "primero" is 7 UTF-8 bytes, so it gives 7.
            Assert.Equal({"uno.pdf", ".pdf", "primero"}, {info.FileName, info.ContentType, Encoding.UTF8.GetString(info.FileData)})
            Assert.Equal(7L, info.FileSize)
            ' With False the record comes back without its data. The key-based lookup returns the
            ' first upload unless the extra True argument asks for the last one.
            Assert.Null(attach.GetFileAttach("cod_libro", 7, False).FileData)
            Assert.Equal(first, attach.GetFileAttach("cod_libro", 7, False).Id)
            Assert.Equal(last, attach.GetFileAttach("cod_libro", 7, True, True).Id)
            Assert.Equal("segundo", Encoding.UTF8.GetString(attach.GetFileData("cod_libro", 7)))
            Assert.Equal("primero", Encoding.UTF8.GetString(attach.GetFileData(first)))

            info.FileName = "renombrado.pdf"
            ' Saving a record that already has an Id updates it in place and returns that same Id.
            Assert.Equal(first, attach.Save(info))
            Assert.Equal("renombrado.pdf", attach.FindBy(New CLS_FileAttachInfo With {.ContentType = ".pdf"}, True).Single.FileName)
            Assert.Equal(2, attach.SimpleHelpFindBy(New CLS_FileAttachInfo With {.IdSec = 7}).Count)
            Assert.Equal(2, attach.GetSimpleHelpTable.Rows.Count)
            ' The record found by SimpleHelpFindBy is saved back after a rename. The next
            ' assertion shows that the stored data ("segundo") and size (7) survive that save.
            Dim bare = attach.SimpleHelpFindBy(New CLS_FileAttachInfo With {.Id = last}).Single
            bare.FileName = "dos bis.txt"
            attach.Save(bare)
            Assert.Equal({"segundo", "7"}, {Encoding.UTF8.GetString(attach.GetFileData(last)), CStr(attach.GetFileAttach(last, False).FileSize)})
            attach.Delete(last)
            Assert.Null(attach.GetFileAttach(last, False))

            ' Once the second attachment is deleted, record 7 has only the renamed PDF left, and
            ' that is what the related-file object reads.
            Dim related As New CLS_RELATED_FILE(7)
            Assert.Equal({"renombrado.pdf", ".pdf", "primero"}, {related.fileName, related.extension, Encoding.UTF8.GetString(related.fileData)})
            ' A record with no attachment gives an empty byte array, not Nothing.
            Assert.Equal(0, New CLS_RELATED_FILE(8).fileData.Length)

            SqlHelper.ExecuteNonQuery("INSERT INTO Ef_TempCrystal (FileData) VALUES (NULL)", db.ConnectionString)
            ' UpdateTempCrystal returns the number of rows it changed: 1 for the row inserted just
            ' above. The stored value is then 3 bytes long.
            Assert.Equal(1, attach.UpdateTempCrystal(1, {1, 2, 3}))
            Assert.Equal(3L, CLng(SqlHelper.ExecuteScalar("SELECT length(FileData) FROM Ef_TempCrystal WHERE Id = 1", db.ConnectionString)))
        End Using
    End Sub

    <Fact>
    Public Sub DownloadCreatesTheFolderAndRewritesOnlyAFileOfAnotherSize()
        Using db As New TestDatabase
            Dim attach As New CLS_FileAttach
            Dim id = attach.UploadFileData(New CLS_FileAttachInfo With {.ProgramSec = "cod_libro", .IdSec = 3}, NewFile("datos.csv", "a;b"))
            Dim info = attach.GetFileAttach(id, False)
            Dim target = Path.Combine(Folder, "descargas", "sub")
            ' DownloadFileData creates the missing nested folders and returns the full path of the
            ' written file.
            Dim saved = attach.DownloadFileData(info, target)
            Assert.Equal(Path.Combine(target, "datos.csv"), saved)
            Assert.Equal("a;b", IO.File.ReadAllText(saved))

            ' "x;y" is the same size as the stored "a;b" (3 bytes), so the next download leaves
            ' the edited file untouched.
            IO.File.WriteAllText(saved, "x;y")
            attach.DownloadFileData(info, target)
            Assert.Equal("x;y", IO.File.ReadAllText(saved))
            ' "larga" is 5 bytes, so its size differs from the stored 3 bytes and the download
            ' rewrites it. A trailing directory separator on the target folder is accepted.
            IO.File.WriteAllText(saved, "larga")
            attach.DownloadFileData(info, target & Path.DirectorySeparatorChar)
            Assert.Equal("a;b", IO.File.ReadAllText(saved))
        End Using
    End Sub

    <Fact>
    Public Sub UploadAndDownloadRefuseMissingOrOversizedFilesAndBlankNames()
        Using db As New TestDatabase
            Dim attach As New CLS_FileAttach
            Dim info As New CLS_FileAttachInfo With {.ProgramSec = "cod_libro", .IdSec = 1}
            ' A missing source file is refused with an exception whose message is empty.
            Assert.Equal(String.Empty, Assert.Throws(Of Exception)(Sub() attach.UploadFileData(info, Path.Combine(Folder, "no.txt"))).Message)
            Dim big = Path.Combine(Folder, "grande.bin")
            ' New Byte(n) {} holds n + 1 bytes, so this file is 10485761 bytes and is refused. The
            ' next file holds 10485760 bytes and is accepted, which puts the limit at 10485760
            ' bytes inclusive.
            IO.File.WriteAllBytes(big, New Byte(10485760) {})
            Assert.Equal(String.Empty, Assert.Throws(Of Exception)(Sub() attach.UploadFileData(info, big)).Message)
            IO.File.WriteAllBytes(big, New Byte(10485759) {})
            Assert.True(attach.UploadFileData(info, big) > 0)
            ' A blank target folder is refused, as is a record with no id or name.
            Assert.Throws(Of Exception)(Sub() attach.DownloadFileData(info, " "))
            Assert.Throws(Of Exception)(Sub() attach.DownloadFileData(New CLS_FileAttachInfo, Folder))
        End Using
    End Sub

    ' ---- Field attachments ----

    <Fact>
    Public Sub FieldAttachmentIsUploadedReplacedSavedAndDeleted()
        Using db As New TestDatabase
            Dim bal As New CLS_FileFieldAttachmentBAL
            Assert.True(bal.UploadFile(4, "E", 10, "Contrato", "AN", NewFile("contrato.pdf", "v1")))
            Assert.Equal("contrato.pdf", bal.GetFileName(4, "E", 10, "Contrato"))
            ' A second upload for the same book, section, row and field replaces the first file
            ' rather than adding one.
            Assert.True(bal.UploadFile(4, "E", 10, "Contrato", "AN", NewFile("contrato2.doc", "v2")))
            Assert.Equal("contrato2.doc", bal.GetFileName(4, "E", 10, "Contrato"))
            Assert.Equal("v2", Encoding.UTF8.GetString(bal.GetFileData(4, "E", 10, "Contrato")))
            ' A missing source file, or a file name with no extension, makes UploadFile return
            ' False instead of throwing.
            Assert.False(bal.UploadFile(4, "E", 10, "Contrato", "AN", Path.Combine(Folder, "falta.pdf")))
            Assert.False(bal.UploadFile(4, "E", 10, "Contrato", "AN", NewFile("sinextension", "x")))
            ' An empty path succeeds and removes the field's attachment, so GetFileName then
            ' returns Nothing.
            Assert.True(bal.UploadFile(4, "E", 10, "Contrato", "AN", ""))
            Assert.Null(bal.GetFileName(4, "E", 10, "Contrato"))

            Dim info As New CLS_FileFieldAttachInfo With {.BookId = 4, .SectionType = "D", .RowId = 2, .FieldName = "Foto", .FileName = "a.png", .ContentType = ".png",
                .FileData = {1, 2}, .FileSize = 2, .UserInitials = "AN", .UploadDate = Today}
            ' Save returns the new Id on insert, and the same Id once info.Id is set and the
            ' record is saved again.
            Dim id = bal.Save(info)
            Assert.True(id > 0)
            info.Id = id
            info.FileName = "b.png"
            Assert.Equal(id, bal.Save(info))
            Assert.Equal("b.png", bal.GetFileName(4, "D", 2, "Foto"))
            Assert.Equal(1, bal.DeleteFile(id))
            ' The record is saved again so that the key-based DeleteFile has a row to remove. It
            ' returns 1 and then 0 once nothing is left.
            bal.Save(info)
            Assert.Equal(1, bal.DeleteFile(4, "D", 2, "Foto"))
            Assert.Equal(0, bal.DeleteFile(4, "D", 2, "Foto"))
        End Using
    End Sub

    <Fact>
    Public Sub FieldAttachmentValidationNamesTheFirstMissingValue()
        Dim bal As New CLS_FileFieldAttachmentBAL
        Dim info As New CLS_FileFieldAttachInfo
        ' The steps fill the values one at a time, in the order the validator checks them. Before
        ' each fill, the exception must name exactly the value that is still missing.
        Dim steps As New List(Of (Message As String, Fill As Action)) From {
            ("The BookId cannot be 0", Sub() info.BookId = 1),
            ("ContentType cannot be empty", Sub() info.ContentType = ".txt"),
            ("FieldName cannot be empty", Sub() info.FieldName = "Campo"),
            ("FileData cannot be empty", Sub() info.FileData = {1}),
            ("FileName cannot be empty", Sub() info.FileName = "a.txt"),
            ("The file size cannot be 0", Sub() info.FileSize = 1),
            ("The RowId cannot be 0", Sub() info.RowId = 1),
            ("SectionType cannot be empty", Sub() info.SectionType = "E"),
            ("UserInitials cannot be empty", Sub() info.UserInitials = "AN")}
        Assert.Equal("No data was loaded, please verify.", Assert.Throws(Of Exception)(Sub() bal.FileConfigurationIsValid(Nothing)).Message)
        For Each s In steps
            Assert.Equal(s.Message, Assert.Throws(Of Exception)(Sub() bal.FileConfigurationIsValid(info)).Message)
            s.Fill()
        Next
        Assert.True(bal.FileConfigurationIsValid(info))
        ' Save reports the same validation message, prefixed with the class and method names.
        Assert.Equal("[CLS_FileFieldAttachmentBAL].[Save]: No data was loaded, please verify.", Assert.Throws(Of Exception)(Sub() bal.Save(Nothing)).Message)

        ' Field validation checks in its own order: BookId, SectionType, RowId, then FieldName.
        Assert.Equal("The BookId cannot be 0", Assert.Throws(Of Exception)(Sub() bal.FieldConfigurationIsValid(0, "", 0, "")).Message)
        Assert.Equal("SectionType cannot be empty", Assert.Throws(Of Exception)(Sub() bal.FieldConfigurationIsValid(1, "", 0, "")).Message)
        Assert.Equal("The RowId cannot be 0", Assert.Throws(Of Exception)(Sub() bal.FieldConfigurationIsValid(1, "E", 0, "")).Message)
        Assert.Equal("FieldName cannot be empty", Assert.Throws(Of Exception)(Sub() bal.FieldConfigurationIsValid(1, "E", 1, "")).Message)
        Assert.True(bal.FieldConfigurationIsValid(1, "E", 1, "Campo"))
        ' UploadFile validates the field key before it looks at the path, and adds its own prefix
        ' to the message.
        Assert.Equal("[CLS_FileFieldAttachmentBAL].[UploadFile]: The RowId cannot be 0", Assert.Throws(Of Exception)(Sub() bal.UploadFile(1, "E", 0, "Campo", "AN", "")).Message)
    End Sub

    ' ---- Notes ----

    <Fact>
    Public Sub FieldNotesAreSavedLoadedUpdatedAndFound()
        Using db As New TestDatabase
            Dim note As New CLS_FIELDNOTES With {.BookId = 3, .NumDoc = 15, .FieldName = "Importe", .SectionType = "D", .DetailRow = 2, .Note = "revisar"}
            ' Save on a new note returns its Id. On a loaded note it returns 1, the count of
            ' updated rows.
            Dim id = note.Save()
            Assert.True(id > 0)
            Call New CLS_FIELDNOTES With {.BookId = 3, .NumDoc = 16, .FieldName = "Importe", .SectionType = "E", .Note = "otra"}.Save()
            Dim loaded As New CLS_FIELDNOTES(id)
            Assert.Equal({"Importe", "D", "revisar"}, {loaded.FieldName, loaded.SectionType, loaded.Note})
            Assert.Equal(2, loaded.DetailRow)
            loaded.Note = "revisado"
            Assert.Equal(1, loaded.Save())

            ' FindBy matches only the filled criteria: book 3 with section D gives one note, and
            ' the field name alone gives both notes.
            Dim found = CLS_FIELDNOTES.FindBy(New CLS_FIELDNOTES With {.BookId = 3, .SectionType = "D"})
            Assert.Equal("revisado", found.Single.Note)
            Assert.Equal(2, CLS_FIELDNOTES.FindBy(New CLS_FIELDNOTES With {.FieldName = "Importe"}).Length)
            ' No match gives an empty array, while a Nothing filter gives Nothing. Loading an
            ' unknown Id leaves Id at 0.
            Assert.Empty(CLS_FIELDNOTES.FindBy(New CLS_FIELDNOTES With {.NumDoc = 99}))
            Assert.Null(CLS_FIELDNOTES.FindBy(Nothing))
            Assert.Equal(0, New CLS_FIELDNOTES(999).Id)
        End Using
    End Sub

    <Fact>
    Public Sub RecordNoteIsInsertedThenUpdated()
        Using db As New TestDatabase
            Dim note As New CLS_Notes("FACTURAS", 8)
            ' With no stored note for the table and document, Note starts as an empty string.
            Assert.Equal(String.Empty, note.Note)
            note.TableName = "FACTURAS"
            note.Num_Doc = 8
            note.Note = "pendiente"
            ' The first Save inserts and returns the new Id; later saves update and return 1.
            Dim id = note.Save()
            Assert.True(id > 0)
            note.Note = "pagada"
            Assert.Equal(1, note.Save())
            Dim loaded As New CLS_Notes("FACTURAS", 8)
            Assert.Equal("pagada", loaded.Note)
            loaded.Note = "archivada"
            Assert.Equal(1, loaded.Save())
            ' Two instances saved three times, yet only one NOTAS row exists, because both address
            ' the same table and document.
            Assert.Equal(1, CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM NOTAS", db.ConnectionString)))
            ' Without a table name, or without both document number and note text, Save writes
            ' nothing and returns 0.
            Assert.Equal(0, New CLS_Notes With {.Num_Doc = 8, .Note = "x"}.Save())
            Assert.Equal(0, New CLS_Notes With {.TableName = "FACTURAS", .Note = Nothing}.Save())
        End Using
    End Sub

    ' ---- Session variables and workspaces ----

    <Fact>
    Public Sub SessionVariablesArePutReadAndClearedOnClose()
        Using db As New TestDatabase
            ' The current user's initials are stored as Create_User on the session header created
            ' by getSessionId.
            [GLOBAL].gUsuario = New LORVAVEX.PROCNASA.Classes.CLS_USUARIO With {.Iniciales = "AN"}
            Dim session As New CLS_SESS_VARS
            Dim id = session.getSessionId
            Assert.True(CInt(id) > 0)
            Assert.Equal("AN", SqlHelper.ExecuteScalar("SELECT Create_User FROM SESSVARS_HDR WHERE Id = " & id, db.ConnectionString))
            session.putVar("ANIO", "2024")
            ' Putting a variable a second time overwrites its value; it does not add a second one.
            session.putVar("ANIO", "2025")
            Dim found As Boolean
            ' A second instance opened with the same session Id reads the stored value. The found
            ' flag comes back through the ByRef argument.
            Assert.Equal("2025", New CLS_SESS_VARS(id).getVar("ANIO", found))
            Assert.True(found)
            Assert.Equal(String.Empty, session.getVar("MES", found))
            Assert.False(found)
            ' Closing the session deletes its header, after which reads return an empty string
            ' with found False.
            session.closeSession()
            Assert.Equal(String.Empty, session.getVar("ANIO", found))
            Assert.False(found)
            Assert.Equal(0, CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM SESSVARS_HDR", db.ConnectionString)))
            ' An Id that is not numeric gives a session Id of "0".
            Assert.Equal("0", New CLS_SESS_VARS("abc").getSessionId)
        End Using
    End Sub

    <Fact>
    Public Sub WorkspaceStateIsSavedLoadedUpdatedAndFound()
        Using db As New TestDatabase
            Dim id = New CLS_SessionWorkSpace With {.ReportId = 5, .UserInitials = "AN", .SqlStatement = "SELECT 1", .ActualPrompts = "anio=2024"}.Save()
            Assert.True(id > 0)
            Call New CLS_SessionWorkSpace With {.ReportId = 6, .UserInitials = "LU"}.Save()
            Dim loaded As New CLS_SessionWorkSpace(id)
            Assert.Equal({"AN", "SELECT 1", "anio=2024"}, {loaded.UserInitials, loaded.SqlStatement, loaded.ActualPrompts})
            loaded.FilterSelection = "mes=3"
            Assert.Equal(1, loaded.Save())
            ' The initials filter " an " matches "AN", which shows that FindBy trims the filter
            ' and ignores case.
            Dim found = CLS_SessionWorkSpace.FindBy(New CLS_SessionWorkSpace With {.UserInitials = " an "})
            Assert.Equal("mes=3", found.Single.FilterSelection)
            Assert.Equal(2, CLS_SessionWorkSpace.FindBy(New CLS_SessionWorkSpace).Count)
            ' Unlike the notes lookup, no match returns Nothing here. A Nothing filter throws, and
            ' its message is compared exactly as it stands.
            Assert.Null(CLS_SessionWorkSpace.FindBy(New CLS_SessionWorkSpace With {.ReportId = 9}))
            Assert.Equal("aox1960394222aox1960394159", Assert.Throws(Of Exception)(Sub() CLS_SessionWorkSpace.FindBy(Nothing)).Message)
        End Using
    End Sub

    ' ---- Filter details ----

    <Fact>
    Public Sub FilterDetailIsCopiedFromAndToTheDataLayer()
        Dim row As New DL.CLS_TemplateFilters_Detail With {.Id = 4, .VariableName = "@anio", .Concatena = "AND", .FieldName = "anio", .FieldDescription = "Año",
            .FieldBookType = "NUMERO", .SectionType = "E", .Operator = "=", .DefValue = "2024", .Ask = True, .Obligatorio = True, .SoloLectura = True,
            .EnvironmentVariable = LORVAVEX.MINETRA.CoreFoundation.Common.EntityObjects.CLS_EnvironmentVariables.eVariable.MAXDUPSTITULO, .FieldHelpId = 12}
        Dim detail As New CLS_TemplateFilters_Detail(row)
        ' ToDataLayer skips Nothing entries, so the two-element input yields a single row.
        Dim back = CLS_TemplateFilters_Detail.ToDataLayer({Nothing, detail})
        Assert.Single(back)
        ' Every data-layer property is compared twice: after the round trip back, and against the
        ' business object's property of the same name, to prove that both copies carry every
        ' field.
        For Each p In GetType(DL.CLS_TemplateFilters_Detail).GetProperties
            Assert.Equal(p.GetValue(row), p.GetValue(back(0)))
            Assert.Equal(p.GetValue(row), GetType(CLS_TemplateFilters_Detail).GetProperty(p.Name).GetValue(detail))
        Next
        Assert.Null(CLS_TemplateFilters_Detail.ToDataLayer(Nothing))
        ' A detail built from Nothing still exposes an empty field name rather than Nothing.
        Assert.Equal(String.Empty, New CLS_TemplateFilters_Detail(Nothing).FieldName)
    End Sub

    ' ---- DBF and Excel helpers ----

    Private Shared Sub WriteDbf(file As String, fields As (Name As String, Type As Char, Length As Byte, Decimals As Byte)(), records As String())
        ' Each record starts with a one-byte deletion flag (' ' live, '*' deleted), so its length
        ' is 1 plus the width of every field.
        Dim recordLength = 1 + fields.Sum(Function(f) CInt(f.Length))
        Using w As New BinaryWriter(IO.File.Create(file))
            w.Write(CByte(3)) : w.Write(New Byte() {124, 1, 31})
            ' The header size is the 32-byte file header, plus 32 bytes per field descriptor, plus
            ' 1 byte for the 0x0D terminator written after the fields.
            w.Write(records.Length) : w.Write(CShort(33 + 32 * fields.Length)) : w.Write(CShort(recordLength)) : w.Write(New Byte(19) {})
            For Each f In fields
                Dim name = New Byte(10) {}
                Encoding.ASCII.GetBytes(f.Name).CopyTo(name, 0)
                ' Each descriptor is 32 bytes: an 11-byte zero-padded name, the type letter, 4
                ' reserved bytes, length, decimal count and 14 reserved bytes.
                w.Write(name) : w.Write(CByte(AscW(f.Type))) : w.Write(New Byte(3) {}) : w.Write(f.Length) : w.Write(f.Decimals) : w.Write(New Byte(13) {})
            Next
            w.Write(CByte(&HD))
            For Each r In records
                ' Code page 1252 encodes "ñ" as one byte, which keeps each text exactly as wide as
                ' its field.
                w.Write(Encoding.GetEncoding(1252).GetBytes(r))
            Next
            ' 0x1A marks the end of the data.
            w.Write(CByte(&H1A))
        End Using
    End Sub

    <Fact>
    Public Sub DbfTableIsReadWithItsTypesAndWithoutDeletedRecords()
        WriteDbf(Path.Combine(Folder, "clientes.dbf"), {("NOMBRE", "C"c, 10, 0), ("MONTO", "N"c, 8, 2), ("ALTA", "D"c, 8, 0), ("ACTIVO", "L"c, 1, 0)},
                 {" " & "Peña".PadRight(10) & "12.50".PadLeft(8) & "20240131T", "*" & "Borrado".PadRight(10) & "1.00".PadLeft(8) & Space(8) & "F", " " & "Luis".PadRight(26) & "?"})
        Dim table = CLS_DBF_INTERFACE.getDBFTable("clientes", Folder)
        Assert.Equal({"NOMBRE", "MONTO", "ALTA", "ACTIVO"}, table.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Assert.Equal(2, table.Rows.Count)
        ' "12.50" with 2 decimals becomes the Decimal 12.5, "20240131" becomes a Date, and "T"
        ' becomes True. The record flagged '*' is dropped.
        Assert.Equal(New Object() {"Peña", 12.5D, New Date(2024, 1, 31), True}, table.Rows(0).ItemArray)
        Assert.Equal(New Object() {"Luis", DBNull.Value, DBNull.Value, DBNull.Value}, table.Rows(1).ItemArray)
        ' The table name works with or without the .dbf extension. A blank name or folder returns
        ' Nothing, while a missing file throws.
        Assert.Equal(2, CLS_DBF_INTERFACE.getDBFTable("clientes.dbf", Folder).Rows.Count)
        Assert.Null(CLS_DBF_INTERFACE.getDBFTable(" ", Folder))
        Assert.Null(CLS_DBF_INTERFACE.getDBFTable("clientes", ""))
        Assert.Throws(Of FileNotFoundException)(Function() CLS_DBF_INTERFACE.getDBFTable("proveedores", Folder))
    End Sub

    <Fact>
    Public Sub ExcelHelpersCheckTheFileAndNameColumnsFromTheHiddenAlphabet()
        Dim length As Long
        ' ValidaArchivoExista returns the file length through its ByRef argument: "12345" is 5
        ' bytes.
        Assert.True(CLS_EXCEL_SUPPORT_LOGIC.ValidaArchivoExista(NewFile("libro.xlsx", "12345"), length))
        Assert.Equal(5L, length)
        Assert.False(CLS_EXCEL_SUPPORT_LOGIC.ValidaArchivoExista(Path.Combine(Folder, "no.xlsx"), length))
        Dim alphabet = ea.aox(1960376214)
        ' Column names use letters from the string returned by ea.aox. Column 0 has no name, and
        ' column 2 is the second letter.
        Assert.Equal(String.Empty, CLS_EXCEL_SUPPORT_LOGIC.getExcelColumnName(0))
        Assert.Equal(alphabet.Substring(1, 1), CLS_EXCEL_SUPPORT_LOGIC.getExcelColumnName(2))
        ' With N letters, column N + 3 is 1 × N + 3, so it is named by the 1st and 3rd letters
        ' (indexes 0 and 2), like spreadsheet columns.
        Assert.Equal(alphabet.Substring(0, 1) & alphabet.Substring(2, 1), CLS_EXCEL_SUPPORT_LOGIC.getExcelColumnName(alphabet.Length + 3))
    End Sub

    <Fact>
    Public Sub ExcelImportSettingsStopAtTheirHiddenStatements()
        Using db As New TestDatabase
            Dim config As CLS_EXCEL_IMPORT_CNF = Nothing
            ' Each call here shows one message box instead of throwing. The test reads the box
            ' text and compares only its prefix, taken as given.
            Dim texts = ClosingMessageBoxes(Sub() config = New CLS_EXCEL_IMPORT_CNF(1, 2, "Libro"))
            Assert.StartsWith("aox1960377329", texts.Single)
            ' When construction fails this way, bookCode stays at -1.
            Assert.Equal(-1, config.bookCode)
            Assert.StartsWith("aox1960377031", ClosingMessageBoxes(Sub() config = New CLS_EXCEL_IMPORT_CNF(2)).Single)
            Assert.StartsWith("aox1960375589", ClosingMessageBoxes(Sub() config.saveConf()).Single)
            Dim dt As DataTable = New DataTable
            Assert.StartsWith("aox1960375487", ClosingMessageBoxes(Sub() dt = CLS_EXCEL_IMPORT_CNF.getConfigInfo(2)).Single)
            Assert.Null(dt)
            ' A Nothing table returns -1 without showing a box, so this call is not wrapped.
            Assert.Equal(-1, CLS_EXCEL_IMPORT_CNF.replaceConfigInfo(2, Nothing))
            Dim result As Integer
            Assert.StartsWith("aox1960375390", ClosingMessageBoxes(Sub() result = CLS_EXCEL_IMPORT_CNF.replaceConfigInfo(2, New DataTable)).Single)
            Assert.Equal(-1, result)
        End Using
    End Sub

    ' ---- Virtual import settings ----

    <Fact>
    Public Sub VirtualFileAndTransferSettingsAreLoadedForTheBook()
        Using db As New TestDatabase
            For Each c In {("S", "S", "CLAVE", "NUMERO", 0, "Clave"), ("N", "N", "NOMBRE", "TEXTO", 1, "Nombre")}
                ' Two column rows for book 7 share the same file settings, and the loader returns
                ' their column values as arrays in row order.
                SqlHelper.ExecuteNonQuery("INSERT INTO FILE_VIRTUAL_CNF (bookCode, templateCode, BookName, WorkSheetName, lastImportDate, lastFileImported, IncludeColumn, KeyColumn, ColumnName, ColumnType, ColumnCode, OriginalName) " &
                    "VALUES (7, 3, 'Clientes', 'Hoja1', @d, 'clientes.xlsx', @i, @k, @n, @t, @c, @o)", db.ConnectionString, New SqlParameter("@d", New Date(2024, 5, 1)),
                    New SqlParameter("@i", c.Item1), New SqlParameter("@k", c.Item2), New SqlParameter("@n", c.Item3), New SqlParameter("@t", c.Item4), New SqlParameter("@c", c.Item5), New SqlParameter("@o", c.Item6))
            Next
            Dim file As New CLS_FILE_VIRTUAL_CNF_LOGIC(7)
            Assert.Equal({"Clientes", "Hoja1", "clientes.xlsx"}, {file.BookName, file.WorkSheetName, file.lastFileImported})
            Assert.Equal({7, 3}, {file.bookCode, file.templateCode})
            Assert.Equal(New Date(2024, 5, 1), file.lastImportDate)
            Assert.Equal({"CLAVE", "NOMBRE"}, file.ColumnName)
            Assert.Equal({"S", "N"}, file.KeyColumn)
            Assert.Equal({0, 1}, file.ColumnCode)
            ' A book with no rows gives empty arrays rather than Nothing.
            Assert.Empty(New CLS_FILE_VIRTUAL_CNF_LOGIC(8).ColumnName)

            SqlHelper.ExecuteNonQuery("INSERT INTO CONF_TRANSFVIRTUAL (UseFile, UCve_bloq, UServidor, UDatabase, UTable, UKeyCol, Puerto, ProveedorBD) " &
                "VALUES (0, 7, '127.0.0.1', 'Ventas', 'Clientes', 'Clave, Sucursal', 1433, 1)", db.ConnectionString)
            Dim transfer As New CLS_CONF_TRANSFVIRTUAL_LOGIC(7)
            Assert.Equal({"127.0.0.1", "Ventas", "Clientes"}, {transfer.UServidor, transfer.UDatabase, transfer.UTable})
            Assert.Equal({7, 1433, 1}, {transfer.UCve_bloq, transfer.Puerto, transfer.ProveedorBD})
            ' The comma-separated key column text "Clave, Sucursal" is split and trimmed into two
            ' names.
            Assert.Equal({"Clave", "Sucursal"}, transfer.KeyColNames)
            ' An unknown book leaves UId at 0.
            Assert.Equal(0, New CLS_CONF_TRANSFVIRTUAL_LOGIC(8).UId)
        End Using
    End Sub

    ' ---- Integrator helper ----

    <Fact>
    Public Sub IntegratorSaveReportsItsStepsThroughTheCallback()
        Dim steps As New List(Of String)
        Dim callback As New BackgroundTask.CLS_BackgroundCallBack
        AddHandler callback.StepReported, Sub(info) steps.Add(info.StepCustom & If(info.MssgError Is Nothing, "", " | " & info.MssgError))
        ' A successful Save reports three steps in order, ending with the task-finished step.
        Call New CLS_INTEGRATOR().Save(callback)
        Assert.Equal({"Guardar...", "Guardado Finalizado...", "Termino la Tarea"}, steps)
        ' A listener throwing on the first step makes Save report the error instead of the finish; the last step still comes.
        steps.Clear()
        ' This handler is added alongside the first, so the first still records each step before
        ' this one throws.
        AddHandler callback.StepReported, Sub(info) If info.StepCustom = "Guardar..." Then Throw New InvalidOperationException("sin espacio")
        Call New CLS_INTEGRATOR().Save(callback)
        Assert.Equal({"Guardar...", "Error al Guardar | Error al Guardar sin espacio", "Termino la Tarea"}, steps)
    End Sub

    <Fact>
    Public Sub IntegratorFindsADocumentAndWritesItsRelationalFields()
        Using db As New TestDatabase
            Dim template As New CLS_Template
            For Each name In {"Cliente", "Pais"}
                template.Fields.Add(New CLS_Template_Fields With {.FieldName = name, .FieldType = CLS_FIELD_TYPES.TEXTO, .SectionType = "E"c})
            Next
            Dim books As New CLS_Book, changed As Boolean
            ' VerifyBookStruct builds the book's tables from the template, and GetBook returns the
            ' book with its header table name.
            Dim book = books.GetBook(books.VerifyBookStruct(New CLS_BookInfo With {.Name = "Clientes"}, template, changed))
            SqlHelper.ExecuteNonQuery("INSERT INTO " & book.HeaderTableName & " (nu_doc_enc, Cliente) VALUES (1, 'ACME'), (2, 'Beta')", db.ConnectionString)
            Dim integrator As New CLS_INTEGRATOR
            ' GetDocumentId returns the nu_doc_enc of the row that matches the condition, or 0
            ' when no row matches.
            Assert.Equal(2, integrator.GetDocumentId("Clientes", "Cliente = 'Beta'"))
            Assert.Equal(0, integrator.GetDocumentId("Clientes", "Cliente = 'Gamma'"))
            Dim values As New DataTable
            values.Columns.Add("nu_doc_enc", GetType(Integer))
            values.Columns.Add("Pais", GetType(String))
            values.Rows.Add(2, "AR")
            ' Only the row whose nu_doc_enc is 2 is updated. Row 1 keeps a NULL Pais, which
            ' ToString turns into "".
            integrator.SaveRelationalFieldValue("Clientes", values)
            Assert.Equal({"", "AR"}, SqlHelper.ExecuteDatatable("SELECT Pais FROM " & book.HeaderTableName & " ORDER BY nu_doc_enc", db.ConnectionString).Rows.Cast(Of DataRow).Select(Function(r) r("Pais").ToString))
        End Using
    End Sub

    ' ---- General configuration ----

    <Fact>
    Public Sub GeneralConfigurationIsReadAndTheAccountIsEmptyOnError()
        Using db As New TestDatabase
            Dim config As New CLS_GeneralConfigBAL
            ' With no configuration row, GetEntityObject returns Nothing.
            Assert.Null(config.GetEntityObject)
            SqlHelper.ExecuteNonQuery("INSERT INTO eConfigGral (CtaBajaAldevia) VALUES ('6010-001')", db.ConnectionString)
            Assert.Equal("6010-001", config.GetEntityObject.CtaBajaAldevia)
            Assert.Equal("6010-001", config.GetCtaBajaAldevia)
            ' This points the object at a database file that does not exist. GetCtaBajaAldevia
            ' then returns an empty string, while GetEntityObject lets the error through.
            config.ConnectionString = "Data Source=" & Path.Combine(Folder, "vacia.db")
            Assert.Equal(String.Empty, config.GetCtaBajaAldevia)
            Assert.ThrowsAny(Of Exception)(Sub() config.GetEntityObject())
        End Using
    End Sub

End Class
