Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer.Datasets

    ''' <summary>
    ''' The rows of a book's header table that meet a filter, in an order, and, when asked, the
    ''' detail rows of those documents. HeaderTable stays Nothing when there is no such book.
    ''' </summary>
    Public Class CLS_BookDataset

        ''' <summary>
        ''' Set by the constructors that take a connection or a transaction before they call Load,
        ''' so the book lookup and the rows come from that database.
        ''' </summary>
        Private mConnectionString As String
        ''' <summary>
        ''' Set only by the transaction constructor. When present, Refill reads through it and the
        ''' parameterless Update writes through it.
        ''' </summary>
        Private ReadOnly mTransaction As CLS_SqlCommandWithTransaction
        ''' <summary>
        ''' Nothing when Load finds no book, which makes FillTable and Update return without doing
        ''' anything.
        ''' </summary>
        Private mBook As CLS_BookInfo
        ''' <summary>
        ''' Kept so that later FillTable calls with a new filter reuse the same ORDER BY.
        ''' </summary>
        Private mOrderString As String
        ''' <summary>
        ''' Only the LoadDetails constructor can set this. Elsewhere it is False, so DetailsTable
        ''' stays Nothing and Write skips it.
        ''' </summary>
        Private mLoadDetails As Boolean

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        Public Property HeaderTable As DataTable
        Public Property DetailsTable As DataTable

        Public Sub New(ByVal BookId As Integer)
            Load(BookId, Nothing, Nothing)
        End Sub

        Public Sub New(ByVal BookId As Integer, ByVal DesiredFilter As String)
            Load(BookId, DesiredFilter, Nothing)
        End Sub

        Public Sub New(ByVal BookId As Integer, ByVal DesiredFilter As String, ByVal OrderString As String)
            Load(BookId, DesiredFilter, OrderString)
        End Sub

        ''' <summary>
        ''' Must be set before Load, because Load calls FillTable, which reads this flag.
        ''' </summary>
        Public Sub New(ByVal BookId As Integer, ByVal DesiredFilter As String, ByVal OrderString As String, ByVal LoadDetails As Boolean)
            mLoadDetails = LoadDetails
            Load(BookId, DesiredFilter, OrderString)
        End Sub

        Public Sub New(ByVal BookId As Integer, ByVal DesiredFilter As String, ByVal OrderString As String, ByVal pConnectionString As String)
            mConnectionString = pConnectionString
            Load(BookId, DesiredFilter, OrderString)
        End Sub

        Public Sub New(ByVal pConnectionString As String, ByVal BookId As Integer, ByVal DesiredFilter As String)
            mConnectionString = pConnectionString
            Load(BookId, DesiredFilter, Nothing)
        End Sub

        Public Sub New(ByVal BookName As String)
            Load(BookName, Nothing, Nothing)
        End Sub

        Public Sub New(ByVal BookName As String, ByVal DesiredFilter As String)
            Load(BookName, DesiredFilter, Nothing)
        End Sub

        Public Sub New(ByVal BookName As String, ByVal DesiredFilter As String, ByVal OrderString As String)
            Load(BookName, DesiredFilter, OrderString)
        End Sub

        Public Sub New(ByVal BookName As String, ByVal DesiredFilter As String, ByVal OrderString As String, ByVal pConnectionString As String)
            mConnectionString = pConnectionString
            Load(BookName, DesiredFilter, OrderString)
        End Sub

        ''' <summary>Reads and later writes through the transaction, which the caller commits.</summary>
        Public Sub New(ByVal BookName As String, ByVal DesiredFilter As String, ByVal Transaction As CLS_SqlCommandWithTransaction)
            ' Taking the connection from the transaction keeps the book lookup and the later
            ' CLS_Book_Document writes on the transaction's database.
            mTransaction = Transaction
            mConnectionString = Transaction.ConnectionString
            Load(BookName, DesiredFilter, Nothing)
        End Sub

        Private Sub Load(ByVal Book As Object, ByVal DesiredFilter As String, ByVal OrderString As String)
            Dim books As New CLS_Conf_Bloq With {.ConnectionString = ConnectionString}
            ' A String is looked up as a book Name and anything else goes through CInt as an Id.
            ' For example, the string "Clients" searches by name, while 7 fetches book 7.
            mBook = If(TypeOf Book Is String, books.Find("Name", Book), books.GetBook(CInt(Book)))
            mOrderString = OrderString
            FillTable(DesiredFilter)
        End Sub

        ''' <summary>Reloads the rows with a new filter into the same tables.</summary>
        Public Sub FillTable(ByVal PredefinedFilter As String)
            If mBook Is Nothing Then Return
            ' The filter is raw SQL appended after WHERE, and blank means every row. For example,
            ' filter "Status = 1" with order "Id DESC" gives SELECT * FROM [header] WHERE Status =
            ' 1 ORDER BY Id DESC.
            Dim where As String = If(String.IsNullOrWhiteSpace(PredefinedFilter), String.Empty, " WHERE " & PredefinedFilter)
            Dim order As String = If(String.IsNullOrWhiteSpace(mOrderString), String.Empty, " ORDER BY " & mOrderString)
            HeaderTable = Refill(HeaderTable, String.Format("SELECT * FROM [{0}]{1}{2}", mBook.HeaderTableName, where, order))
            If mLoadDetails Then
                ' Reuses the same WHERE inside a subquery on nu_doc_enc, so the detail rows belong
                ' to the selected header documents. No ORDER BY is applied to the details.
                DetailsTable = Refill(DetailsTable, String.Format("SELECT * FROM [{0}] WHERE [{1}] IN (SELECT [{1}] FROM [{2}]{3})",
                                                                  mBook.DetailTableName, eBOOKFields.nu_doc_enc, mBook.HeaderTableName, where))
            End If
        End Sub

        Private Function Refill(ByVal Table As DataTable, ByVal Sql As String) As DataTable
            Dim rows As DataTable = If(mTransaction IsNot Nothing, mTransaction.ExecuteDatatable(Sql), SqlHelper.ExecuteDatatable(Sql, ConnectionString))
            ' The first load returns the new table. Later loads clear and merge into the same
            ' DataTable object, so references callers already hold keep showing the current rows.
            If Table Is Nothing Then Return rows
            Table.Clear()
            Table.Merge(rows)
            Return Table
        End Function

        ''' <summary>Writes the rows added, changed or deleted in both tables.</summary>
        Public Sub Update()
            ' Passes the stored transaction, which is Nothing unless the transaction constructor
            ' was used.
            Update(mTransaction)
        End Sub

        Public Sub Update(ByVal Transaction As CLS_SqlCommandWithTransaction)
            If mBook Is Nothing Then Return
            ' The header is written before the details, with IsHeader telling CLS_Book_Document
            ' which kind of table it gets.
            Write(mBook.HeaderTableName, HeaderTable, True, Transaction)
            Write(mBook.DetailTableName, DetailsTable, False, Transaction)
        End Sub

        Private Sub Write(ByVal TableName As String, ByVal Table As DataTable, ByVal IsHeader As Boolean, ByVal Transaction As CLS_SqlCommandWithTransaction)
            ' Skips a table that was never loaded and a book with no name for that table.
            If Table Is Nothing OrElse String.IsNullOrWhiteSpace(TableName) Then Return
            Dim rows As New CLS_Book_Document(TableName, ConnectionString) With {.dtDocument = Table, .Transaction = Transaction}
            rows.Update(IsHeader)
        End Sub

    End Class

End Namespace
