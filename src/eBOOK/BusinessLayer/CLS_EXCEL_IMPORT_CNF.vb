Imports System.Windows.Forms
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DATAACCESS
Namespace eBook.BusinessLayer
  ''' <summary>
  ''' Import settings for one workbook and template. IncludeColumn, ColumnName and ColumnType are
  ''' parallel arrays indexed by column position. ColumnCode lists the positions whose include flag
  ''' matched the marker value. The constructors load this state from a query, and saveConf writes
  ''' it back.
  ''' </summary>
  Public Class CLS_EXCEL_IMPORT_CNF
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Resets every field first, so a failed or empty query leaves bookCode and templateCode at -1,
    ''' which callers can test. Each result row describes one column. The sheet name, book name,
    ''' last import date and last file come from the first row only.
    ''' </summary>
    Public Sub New(bookCode As Integer, templatecode As Integer, bookname As String)
      Dim db As New CLS_DATA(CONFIG.SystemConnectionString)
      Dim Templateinfo As New DataSet(ea.aox(1960376571))
      Dim n, i, g As Integer
      g = 0
      _WorkSheetName = String.Empty
      _BookName = String.Empty
      ReDim _IncludeColumn(0)
      ReDim _ColumnName(0)
      ReDim _ColumnType(0)
      _bookCode = -1
      _templateCode = -1
      _lastRow = 1

      Try
        ' bookname goes through sqlEscape; the two codes are integers and are concatenated
        ' directly.
        Dim sq As String = ea.aox(1960376320) & bookCode & ea.aox(1960376378) & templatecode & ea.aox(1960376407) & sqlEscape(bookname) & ea.aox(1960376417)
        db.SetDataAdapter_(sq)
        db.DataAdapter.Fill(Templateinfo, ea.aox(1960376443))
        n = Templateinfo.Tables(ea.aox(1960376443)).Rows.Count
        If n > 0 Then
          _WorkSheetName = Templateinfo.Tables(ea.aox(1960376443)).Rows(0).Item(ea.aox(1960377216)).ToString.Trim
          _BookName = Templateinfo.Tables(ea.aox(1960376443)).Rows(0).Item(ea.aox(1960377245)).ToString.Trim
          _bookCode = bookCode
          _templateCode = templatecode
          ' CDate and CStr fail on a database null, and that failure lands in the Catch, which
          ' resets the whole configuration.
          _lastImportDate = CDate(Templateinfo.Tables(ea.aox(1960376443)).Rows(0).Item(ea.aox(1960377262)))
          _lastFileImported = CStr(Templateinfo.Tables(ea.aox(1960376443)).Rows(0).Item(ea.aox(1960377277)))
          ' Arrays are sized to n, so entry k always corresponds to row k.
          ReDim _IncludeColumn(n - 1)
          ReDim _ColumnName(n - 1)
          ReDim _ColumnType(n - 1)
          For i = 1 To n
            _IncludeColumn(i - 1) = CStr(Templateinfo.Tables(ea.aox(1960376443)).Rows(i - 1).Item(ea.aox(1960377291)))
            _ColumnName(i - 1) = CStr(Templateinfo.Tables(ea.aox(1960376443)).Rows(i - 1).Item(ea.aox(1960377309)))
            _ColumnType(i - 1) = CStr(Templateinfo.Tables(ea.aox(1960376443)).Rows(i - 1).Item(ea.aox(1960377327)))
          Next
          g = 0
          ' Grows ColumnCode by one for each row whose include flag equals the marker. For
          ' example, if rows 0 and 2 of four match, ColumnCode becomes {0, 2}. If no row matches,
          ' ColumnCode keeps its previous value, which is Nothing on a new instance.
          For i = 1 To n
            If _IncludeColumn(i - 1) = ea.aox(1960361872) Then
              ReDim Preserve _ColumnCode(g)
              _ColumnCode(g) = i - 1
              g += 1
            End If
          Next
        End If
      Catch ex As Exception
        ' Errors are shown to the user and not rethrown, so the caller only sees the reset state.
        MessageBox.Show(ea.aox(1960377329) & ex.Message)
        resetConf()
      End Try
    End Sub

    ''' <summary>
    ''' Lookup in two steps: the first query yields the book code from its first row, and the second
    ''' loads the column rows for that template and book.
    ''' </summary>
    Public Sub New(templatecode As Integer)
      Dim db As New CLS_DATA(CONFIG.SystemConnectionString)
      Dim Templateinfo As New DataSet(ea.aox(1960376571))
      Dim n, i, g As Integer
      g = 0
      _WorkSheetName = String.Empty
      _BookName = String.Empty
      ReDim _IncludeColumn(0)
      ReDim _ColumnName(0)
      ReDim _ColumnType(0)
      _bookCode = -1
      _templateCode = -1
      _lastRow = 1
      Try
        Dim aux As Integer
        Dim sq As String = ea.aox(1960377150) & templatecode & ea.aox(1960377193)
        db.SetDataAdapter_(sq)
        db.DataAdapter.Fill(Templateinfo, ea.aox(1960376972))
        If Templateinfo.Tables(ea.aox(1960376972)).Rows.Count > 0 Then
          aux = CInt(Templateinfo.Tables(ea.aox(1960376972)).Rows(0).Item(ea.aox(1960349427)).ToString.Trim)
        Else
          n = 0
          ' Returning here keeps the reset defaults, including bookCode -1, when the template has
          ' no entry.
          Return
        End If
        sq = ea.aox(1960377150) & templatecode & ea.aox(1960376976) & aux & ea.aox(1960377003)
        db.SetDataAdapter_(sq)
        ' Fills a separately named table in the same DataSet, so the first lookup's table is not
        ' mixed into the column rows.
        db.DataAdapter.Fill(Templateinfo, ea.aox(1960376443))
        n = Templateinfo.Tables(ea.aox(1960376443)).Rows.Count
        If n > 0 Then
          _WorkSheetName = Templateinfo.Tables(ea.aox(1960376443)).Rows(0).Item(ea.aox(1960377216)).ToString.Trim
          _BookName = Templateinfo.Tables(ea.aox(1960376443)).Rows(0).Item(ea.aox(1960377245)).ToString.Trim
          ' The book code comes from the first lookup, not from a parameter.
          _bookCode = aux
          _templateCode = templatecode
          _lastImportDate = CDate(Templateinfo.Tables(ea.aox(1960376443)).Rows(0).Item(ea.aox(1960377262)))
          _lastFileImported = CStr(Templateinfo.Tables(ea.aox(1960376443)).Rows(0).Item(ea.aox(1960377277)))
          ReDim _IncludeColumn(n - 1)
          ReDim _ColumnName(n - 1)
          ReDim _ColumnType(n - 1)
          For i = 1 To n
            _IncludeColumn(i - 1) = CStr(Templateinfo.Tables(ea.aox(1960376443)).Rows(i - 1).Item(ea.aox(1960377291)))
            _ColumnName(i - 1) = CStr(Templateinfo.Tables(ea.aox(1960376443)).Rows(i - 1).Item(ea.aox(1960377309)))
            _ColumnType(i - 1) = CStr(Templateinfo.Tables(ea.aox(1960376443)).Rows(i - 1).Item(ea.aox(1960377327)))
          Next
          g = 0
          For i = 1 To n
            If _IncludeColumn(i - 1) = ea.aox(1960361872) Then
              ReDim Preserve _ColumnCode(g)
              _ColumnCode(g) = i - 1
              g += 1
            End If
          Next
        End If
      Catch ex As Exception
        MessageBox.Show(ea.aox(1960377031) & ex.Message)
        resetConf()
      End Try
    End Sub
    Private _lastImportDate As Date
    Public Property lastImportDate() As Date
      Get
        Return _lastImportDate
      End Get
      Set(value As Date)
        _lastImportDate = value
      End Set
    End Property
    Private _lastFileImported As String
    Public Property lastFileImported() As String
      Get
        Return _lastFileImported
      End Get
      Set(value As String)
        _lastFileImported = value
      End Set
    End Property
    Private _lastRow As Integer = 1
    ''' <summary>
    ''' -1 means no configuration is loaded.
    ''' </summary>
    Private _bookCode As Integer = -1
    Public Property bookCode() As Integer
      Get
        Return _bookCode
      End Get
      Set(value As Integer)
        _bookCode = value
      End Set
    End Property
    Private _templateCode As Integer = -1
    Public Property templateCode() As Integer
      Get
        Return _templateCode
      End Get
      Set(value As Integer)
        _templateCode = value
      End Set
    End Property
    Private _WorkSheetName As String = String.Empty
    Public Property WorkSheetName() As String
      Get
        Return _WorkSheetName
      End Get
      Set(value As String)
        _WorkSheetName = value
      End Set
    End Property
    Private _BookName As String = String.Empty
    Public Property BookName() As String
      Get
        Return _BookName
      End Get
      Set(value As String)
        _BookName = value
      End Set
    End Property
    ''' <summary>
    ''' The three arrays must stay the same length. saveConf loops over IncludeColumn.Length and
    ''' indexes the other two, so a shorter array assigned through a setter would throw inside
    ''' saveConf.
    ''' </summary>
    Private _IncludeColumn(0) As String
    Public Property IncludeColumn() As String()
      Get
        Return _IncludeColumn
      End Get
      Set(value As String())
        _IncludeColumn = value
      End Set
    End Property
    Private _ColumnName(0) As String
    Public Property ColumnName() As String()
      Get
        Return _ColumnName
      End Get
      Set(value As String())
        _ColumnName = value
      End Set
    End Property
    Private _ColumnType(0) As String
    Public Property ColumnType() As String()
      Get
        Return _ColumnType
      End Get
      Set(value As String())
        _ColumnType = value
      End Set
    End Property
    ''' <summary>
    ''' Only the constructors fill this field. Assigning new IncludeColumn values does not recompute
    ''' it.
    ''' </summary>
    Private _ColumnCode As Integer()
    Public Property ColumnCode() As Integer()
      Get
        Return _ColumnCode
      End Get
      Set(value As Integer())
        _ColumnCode = value
      End Set
    End Property
    ''' <summary>
    ''' Builds one batch statement and runs it in a single call. It starts with a part holding the
    ''' book code, template code and book name, followed by one value group per column.
    ''' lastImportDate is not written. Errors go to a message box and are swallowed, so the caller
    ''' cannot tell success from failure.
    ''' </summary>
    Public Sub saveConf()
      Try
        Dim sq As String = ea.aox(1960376832) & _bookCode & ea.aox(1960376892) & _templateCode & ea.aox(1960376905) & sqlEscape(_BookName) & ea.aox(1960376931)
        Dim sqVal As String = ea.aox(1960376938)
        Dim i As Integer
        For i = 1 To _IncludeColumn.Length
          ' sqVal is placed before every group. Each group repeats the codes, sheet name, book
          ' name and last file, then adds that column's include flag, name and type, with every
          ' string passed through sqlEscape.
          sq = sq & sqVal & _bookCode & ea.aox(1960377500) & _templateCode & ea.aox(1960375798) & sqlEscape(_WorkSheetName) & ea.aox(1960375805) & sqlEscape(_BookName) & ea.aox(1960375555) & sqlEscape(_lastFileImported) & ea.aox(1960375805) & sqlEscape(_IncludeColumn(i - 1)) & ea.aox(1960375805) & sqlEscape(_ColumnName(i - 1)) & ea.aox(1960375805) & sqlEscape(_ColumnType(i - 1)) & ea.aox(1960375583)
        Next
        SqlHelper.ExecuteNonQuery(sq, CONFIG.SystemConnectionString)
      Catch ex As Exception
        MessageBox.Show(ea.aox(1960375589) & ex.Message)
      End Try
    End Sub
    ''' <summary>
    ''' Restores the same empty state the constructors start from. ColumnCode, the last file name
    ''' and the date are cleared to Nothing, so the date becomes the Date default.
    ''' </summary>
    Private Sub resetConf()
      _WorkSheetName = String.Empty
      _BookName = String.Empty
      ReDim _IncludeColumn(0)
      ReDim _ColumnName(0)
      ReDim _ColumnType(0)
      _ColumnCode = Nothing
      _bookCode = -1
      _templateCode = -1
      _lastImportDate = Nothing
      _lastFileImported = Nothing
    End Sub
    ''' <summary>
    ''' Returns the template's configuration rows, or Nothing after showing a message if the query
    ''' fails.
    ''' </summary>
    Public Shared Function getConfigInfo(templateId As Integer) As DataTable
      Dim dt As DataTable
      Try
        dt = SqlHelper.ExecuteDatatable(ea.aox(1960375654) & templateId & ea.aox(1960375459), CONFIG.SystemConnectionString)
      Catch ex As Exception
        MessageBox.Show(ea.aox(1960375487) & ex.Message, ea.aox(1960375531))
        dt = Nothing
      End Try
      Return dt
    End Function
    ''' <summary>
    ''' Returns 0 on success and -1 when dt is Nothing or the statement fails. dt must contain the
    ''' column names the constructors read for sheet name, last file, include flag, column name and
    ''' type. An empty dt still runs the statement's leading part alone.
    ''' </summary>
    Public Shared Function replaceConfigInfo(templateId As Integer, dt As DataTable) As Integer
      Dim ir As Integer = -1
      Try
        If IsNothing(dt) Then
          ir = -1
        Else
          Dim i As Integer = 0 'Integer
          Dim sq As String = ea.aox(1960375551) & templateId & ea.aox(1960326841)
          Dim sg As String = ea.aox(1960376938)
          ' Each row adds one value group, with the templateId and trimmed, escaped cell values,
          ' inside the same single statement.
          For i = 1 To dt.Rows.Count
            sq = sq & sg & ea.aox(1960375358) & templateId & ea.aox(1960375798) & sqlEscape(dt.Rows(i - 1).Item(ea.aox(1960377216)).ToString.Trim) & ea.aox(1960375365) & sqlEscape(dt.Rows(i - 1).Item(ea.aox(1960377277)).ToString.Trim) & ea.aox(1960375805) & sqlEscape(dt.Rows(i - 1).Item(ea.aox(1960377291)).ToString.Trim) & ea.aox(1960375805) & sqlEscape(dt.Rows(i - 1).Item(ea.aox(1960377309)).ToString.Trim) & ea.aox(1960375805) & sqlEscape(dt.Rows(i - 1).Item(ea.aox(1960377327)).ToString.Trim) & ea.aox(1960375583)
          Next
          SqlHelper.ExecuteNonQuery(sq, CONFIG.SystemConnectionString)
          ir = 0
        End If
      Catch ex As Exception
        MessageBox.Show(ea.aox(1960375390) & ex.Message)
        ir = -1
      End Try
      Return ir
    End Function
  End Class
End Namespace
