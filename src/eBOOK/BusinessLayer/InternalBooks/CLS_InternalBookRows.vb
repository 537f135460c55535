Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace eBook.BusinessLayer.InternalBooks

    ''' <summary>
    ''' What the internal books written for the verification share: a header layout from a list of
    ''' fields, their default rows and the helps over their header tables.
    ''' </summary>
    Friend Class CLS_InternalBookRows

        ''' <summary>
        ''' Header fields stacked at X 5, 20 apart, TabIndex stepping by 5; each definition is
        ''' {FieldName, Description, FieldType, Length}. The first field is mandatory.
        ''' </summary>
        Friend Shared Function Fields(ParamArray Definitions As String()()) As CLS_Template_Field_Collection
            Dim collection As New CLS_Template_Field_Collection
            For Each d As String() In Definitions
                collection.Add(New CLS_Template_Fields With {.FieldName = d(0), .Description = d(1), .FieldType = d(2), .Length = CInt(d(3)), .Coord_X = 5,
                                                             .Coord_Y = 5 + collection.Count * 20, .TabIndex = collection.Count * 5, .Width = 112, .isMandatory = collection.Count = 0,
                                                             .Letter = String.Empty, .SectionType = CLS_Template_Fields.eSectionType.eHeader})
            Next
            Return collection
        End Function

        ''' <summary>
        ''' Adds to the book's header table each row (values in the order of Columns) whose first
        ''' KeyCount values no row holds yet; returns how many were added. Nothing is added when
        ''' there is no such book.
        ''' </summary>
        Friend Shared Function AddMissing(ByVal BookName As String, ByVal Columns As String(), ByVal KeyCount As Integer, ByVal Rows As IEnumerable(Of Object())) As Integer
            Dim book As New CLS_BookDataset(BookName)
            If book.HeaderTable Is Nothing Then Return 0
            Dim added As Integer
            For Each values As Object() In Rows
                Dim key As Object() = values
                Dim held = Function(r As DataRow) Enumerable.Range(0, KeyCount).All(Function(i) String.Compare(Text(r, Columns(i)), CStr(key(i)).Trim, True) = 0)
                If book.HeaderTable.Rows.Cast(Of DataRow).Any(held) Then Continue For
                Dim row As DataRow = book.HeaderTable.NewRow
                For i As Integer = 0 To Columns.Length - 1
                    row(Columns(i)) = values(i)
                Next
                book.HeaderTable.Rows.Add(row)
                added += 1
            Next
            If added > 0 Then book.Update()
            Return added
        End Function

        Private Shared Function Text(ByVal Row As DataRow, ByVal Column As String) As String
            Return If(IsDBNull(Row(Column)), String.Empty, CStr(Row(Column)).Trim)
        End Function

        ''' <summary>Id of the first row whose column holds the value; 0 when none.</summary>
        Friend Shared Function GetId(ByVal BookName As String, ByVal Column As String, ByVal Value As String) As Integer
            Dim book As New CLS_BookDataset(BookName)
            If book.HeaderTable Is Nothing Then Return 0
            Dim row As DataRow = book.HeaderTable.Rows.Cast(Of DataRow).FirstOrDefault(Function(r) String.Compare(Text(r, Column), Value, True) = 0)
            Return If(row Is Nothing, 0, CInt(row(DataLayer.eBOOKFields.ID)))
        End Function

        ''' <summary>
        ''' Finds the help with this description and points it at the book's header table and its
        ''' first fields, creating it when missing; returns its Id (0 when there is no such book).
        ''' </summary>
        Friend Shared Function CreateOrUpdateHelp(ByVal BookName As String, ByVal Description As String, ByVal Fields As String(), ByVal Headers As String()) As Integer
            Dim book As CLS_BookInfo = New CLS_Book().GetBook(BookName)
            If book Is Nothing Then Return 0
            Dim helps As New CLS_HELP
            Dim help As CLS_TabEstInfo = If(helps.FindBy(New CLS_TabEstInfo With {.Description = Description}).FirstOrDefault,
                                            New CLS_TabEstInfo With {.Description = Description, .Code = String.Format("HELP_{0}_{1}", Description, book.Id)})
            help.TableName = book.HeaderTableName
            help.Field1 = Fields(0) : help.Header1 = Headers(0)
            help.Field2 = Fields(1) : help.Header2 = Headers(1)
            Return helps.Save(help)
        End Function

    End Class

End Namespace
