Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace eBook.BusinessLayer

    ''' <summary>
    ''' The books of a library: their records, their templates and the header and detail tables
    ''' that hold their documents.
    ''' </summary>
    Public Class CLS_Book

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        Private Function Books() As CLS_Conf_Bloq
            Return New CLS_Conf_Bloq With {.ConnectionString = ConnectionString}
        End Function

        ''' <summary>Nothing when there is no such book.</summary>
        Public Function GetBook(ByVal BookId As Integer) As CLS_BookInfo
            Return Books.GetBook(BookId)
        End Function

        ''' <summary>Nothing when there is no book with that name.</summary>
        Public Function GetBook(ByVal BookName As String) As CLS_BookInfo
            Return Books.Find("Name", BookName)
        End Function

        ''' <summary>0 when there is no book with that name.</summary>
        Public Function GetId(ByVal BookName As String) As Integer
            Return Books.GetBookId(BookName)
        End Function

        ''' <summary>The book whose header or detail table is TableName; 0 when none.</summary>
        Public Function GetBookId(ByVal TableName As String) As Integer
            Return New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetBookIdbyTableName(TableName)
        End Function

        ''' <summary>Nothing when there is no such book.</summary>
        Public Function GetBookName(ByVal BookId As Integer) As String
            Dim book As CLS_BookInfo = GetBook(BookId)
            Return If(book Is Nothing, Nothing, book.Name)
        End Function

        ''' <summary>
        ''' Adds the book (Id 0) or rewrites its record, and returns its Id. A book without a
        ''' header table name gets HEADER and DETAIL followed by its Id.
        ''' </summary>
        Public Function Save(ByVal Book As CLS_BookInfo) As Integer
            Try
                Dim dal As CLS_Conf_Bloq = Books()
                If Book.Id > 0 Then dal.Update(Book) Else dal.Insert(Book)
                If String.IsNullOrWhiteSpace(Book.HeaderTableName) Then
                    Book.HeaderTableName = "HEADER" & Book.Id
                    If String.IsNullOrWhiteSpace(Book.DetailTableName) Then Book.DetailTableName = "DETAIL" & Book.Id
                    dal.Update(Book)
                End If
                Return Book.Id
            Catch ex As Exception
                Dim msg As String = String.Format("Error al guardar el libro: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>Marks the book deleted: no lookup finds it any more; its tables keep their rows.</summary>
        Public Function DeleteLogic(ByVal BookId As Integer) As Integer
            Try
                Return Books.DeleteLogic(BookId)
            Catch ex As Exception
                Dim msg As String = String.Format("Error al eliminar el libro: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Creates the book (found by Id, else by name) or brings an existing one up to Template:
        ''' the template and its fields are saved (an existing book's own template when Template
        ''' has no Id), then the book record, then its tables get the columns they lack, keeping
        ''' their rows. StructChanged tells whether a table or column was added. Returns the book's Id.
        ''' </summary>
        Public Function VerifyBookStruct(ByVal Book As CLS_BookInfo, ByVal Template As CLS_Template, ByRef StructChanged As Boolean) As Integer
            Try
                Dim stored As CLS_BookInfo = If(Book.Id > 0, GetBook(Book.Id), GetBook(Book.Name))
                Book.Id = 0
                If stored IsNot Nothing Then
                    Book.Id = stored.Id
                    If Template.Id <= 0 Then Template.Id = stored.TemplateId
                    If String.IsNullOrWhiteSpace(Book.HeaderTableName) Then Book.HeaderTableName = stored.HeaderTableName
                    If String.IsNullOrWhiteSpace(Book.DetailTableName) Then Book.DetailTableName = stored.DetailTableName
                ElseIf Not String.IsNullOrWhiteSpace(Book.HeaderTableName) AndAlso GetBookId(Book.HeaderTableName) > 0 Then
                    Book.HeaderTableName = Nothing : Book.DetailTableName = Nothing
                End If
                Template.ConnectionString = ConnectionString
                Book.TemplateId = Template.Save()
                Save(Book)
                StructChanged = CreateNormalBookTables(Book) > 0
                Return Book.Id
            Catch ex As Exception
                Dim msg As String = String.Format("Error al verificar la estructura del libro {0}: {1}", Book.Name, ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>Verifies the book of a book structure on its template (see above).</summary>
        Public Function VerifyBookStruct(ByVal BookStructure As CLS_BookStructure, ByRef StructChanged As Boolean) As Integer
            Return VerifyBookStruct(BookStructure.Book, BookStructure.Template, StructChanged)
        End Function

        ''' <summary>
        ''' Creates the header table from the template's header fields and the detail table from
        ''' its detail fields, each with the system columns (eBOOKFields); a table that exists gets
        ''' the columns it lacks. No table is made for a blank name. Returns how many tables and
        ''' columns were added.
        ''' </summary>
        Public Function CreateNormalBookTables(ByVal Book As CLS_BookInfo) As Integer
            Try
                Return BuildTable(Book.HeaderTableName, Book.TemplateId, CLS_SECTION_TYPES.HEADER) + BuildTable(Book.DetailTableName, Book.TemplateId, CLS_SECTION_TYPES.DETAIL)
            Catch ex As Exception
                Dim msg As String = String.Format("Error al crear las tablas del libro {0}: {1}", Book.Name, ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        Private Function BuildTable(ByVal TableName As String, ByVal TemplateId As Integer, ByVal Section As String) As Integer
            If String.IsNullOrWhiteSpace(TableName) Then Return 0
            Dim columns As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For i As Integer = 0 To eBOOKFields.Columns.GetLength(0) - 1
                columns.Add(eBOOKFields.Columns(i, 0), eBOOKFields.Columns(i, 1))
            Next
            For Each field As CLS_Template_Fields In CLS_Template_Field_Collection.getTemplateFields(TemplateId, Section, ConnectionString)
                If Not columns.ContainsKey(field.FieldName.Trim) Then columns.Add(field.FieldName.Trim, ColumnType(field))
            Next
            If Not SQLDisconectedSchema.TableExists(TableName, ConnectionString) Then
                SQLDisconectedSchema.ExecuteNonQuery(String.Format("CREATE TABLE [{0}] ({1})", TableName, String.Join(", ", columns.Select(Function(c) String.Format("[{0}] {1}", c.Key, c.Value)))), ConnectionString)
                Return 1
            End If
            Dim existing As DataTable = DataLayer.Functions.getTableSchema(TableName, ConnectionString)
            Dim added As Integer
            For Each column In columns.Where(Function(c) Not existing.Columns.Contains(c.Key))
                SQLDisconectedSchema.ExecuteNonQuery(String.Format("ALTER TABLE [{0}] ADD [{1}] {2}", TableName, column.Key, column.Value), ConnectionString)
                added += 1
            Next
            Return added
        End Function

        Private Shared Function ColumnType(ByVal Field As CLS_Template_Fields) As String
            Select Case Field.FieldType
                Case CLS_FIELD_TYPES.FECHA : Return "datetime NULL"
                Case CLS_FIELD_TYPES.SINO : Return "bit NULL"
                Case CLS_FIELD_TYPES.NUMERO, CLS_Template_Fields.NumericType : Return "decimal(18, 4) NULL"
            End Select
            Return If(Field.Length > 0 AndAlso Field.Length <= 4000, String.Format("nvarchar({0}) NULL", Field.Length), "nvarchar(max) NULL")
        End Function

    End Class

End Namespace
