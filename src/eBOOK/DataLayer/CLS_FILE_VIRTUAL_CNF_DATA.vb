Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer

    ''' <summary>
    ''' Import settings of a book's virtual file (table FILE_VIRTUAL_CNF): one row per column of the
    ''' file, in Id order, each repeating the book's sheet, last import and file.
    ''' </summary>
    Public Class CLS_FILE_VIRTUAL_CNF_DATA

        ''' <summary>
        ''' -1 in bookCode and templateCode shows that no settings were loaded for the book.
        ''' </summary>
        Public Property bookCode As Integer = -1
        Public Property templateCode As Integer = -1
        Public Property BookName As String = String.Empty
        Public Property WorkSheetName As String = String.Empty
        Public Property lastImportDate As Date
        Public Property lastFileImported As String = String.Empty
        ''' <summary>
        ''' The six arrays run in parallel: index i of each describes the same file column, taken
        ''' from the i-th stored row.
        ''' </summary>
        Public Property IncludeColumn As String() = {}
        Public Property KeyColumn As String() = {}
        Public Property ColumnName As String() = {}
        Public Property ColumnType As String() = {}
        Public Property ColumnCode As Integer() = {}
        Public Property OriginalName As String() = {}

        Public Sub New()
        End Sub

        ''' <summary>Loads the settings stored for the book; when there are none the defaults stay.</summary>
        Public Sub New(BookId As Integer)
            ' Ordering by Id keeps the six arrays aligned and in a fixed order. Rows with Ids 4, 5
            ' and 9 give arrays of length 3, and index 2 comes from Id 9.
            Dim rows = SqlHelper.ExecuteDatatable("SELECT * FROM FILE_VIRTUAL_CNF WHERE bookCode = @bookCode ORDER BY Id", PROCNASA.GLOBAL.CONFIG.SystemConnectionString,
                New SqlParameter("@bookCode", BookId)).Rows.Cast(Of DataRow).ToList
            ' With no rows every default stays, including bookCode -1 and empty arrays.
            If rows.Count = 0 Then Return
            ' The book-level values are read from the first row only; the code assumes every row
            ' repeats them.
            Dim first As DataRow = rows(0)
            bookCode = CInt(first("bookCode"))
            templateCode = CInt(first("templateCode"))
            ' ToString turns a NULL into an empty string for these text values.
            BookName = first("BookName").ToString
            WorkSheetName = first("WorkSheetName").ToString
            ' A NULL date leaves lastImportDate at Date's default value.
            If first("lastImportDate") IsNot DBNull.Value Then lastImportDate = CDate(first("lastImportDate"))
            lastFileImported = first("lastFileImported").ToString
            IncludeColumn = rows.Select(Function(r) r("IncludeColumn").ToString).ToArray
            KeyColumn = rows.Select(Function(r) r("KeyColumn").ToString).ToArray
            ColumnName = rows.Select(Function(r) r("ColumnName").ToString).ToArray
            ColumnType = rows.Select(Function(r) r("ColumnType").ToString).ToArray
            ' CInt has no NULL handling, so ColumnCode needs a value in every row, unlike the text
            ' columns.
            ColumnCode = rows.Select(Function(r) CInt(r("ColumnCode"))).ToArray
            OriginalName = rows.Select(Function(r) r("OriginalName").ToString).ToArray
        End Sub

    End Class

End Namespace
