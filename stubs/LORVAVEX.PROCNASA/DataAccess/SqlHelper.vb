' Stand-in for the vendor framework's SQL Server helper (LORVAVEX.PROCNASA.DataAccess.SqlHelper).
' No SQL Server runs here: the statements run on SQLite through Mono.Data.Sqlite. Only the T-SQL
' forms the project's statements use are rewritten, each by one small rule in Translate; whatever
' SQLite cannot run fails with SQLite's own error.
Imports System.Configuration
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace DataAccess

    Public Class SqlHelper

        ''' <summary>
        ''' Folder of the SQLite files that stand for the catalogs named in SQL Server-style
        ''' connection strings (setting "CatalogFolder"; the temporary folder when unset).
        ''' </summary>
        Public Shared Property CatalogFolder As String = If(ConfigurationManager.AppSettings("CatalogFolder"), Path.GetTempPath())

        ''' <summary>
        ''' "Data Source=file" names the SQLite file itself; a string with "Initial Catalog" or
        ''' "Database" names the file of that catalog in CatalogFolder.
        ''' </summary>
        Public Shared Function GetDatabaseFile(ConnectionString As String) As String
            Dim builder As New Common.DbConnectionStringBuilder With {.ConnectionString = ConnectionString}
            For Each key As String In {"Initial Catalog", "Database"}
                If builder.ContainsKey(key) AndAlso builder(key).ToString <> String.Empty Then
                    Return Path.Combine(CatalogFolder, builder(key).ToString & ".db")
                End If
            Next
            Return builder("Data Source").ToString
        End Function

        ''' <summary>Drops a catalog: removes the SQLite file that stands for it.</summary>
        Public Shared Sub DropDatabase(Server As String, UserName As String, Password As String, Database As String)
            File.Delete(GetDatabaseFile("Initial Catalog=" & Database))
        End Sub

        Friend Shared Function NewConnection(ConnectionString As String) As SqliteConnection
            Return New SqliteConnection("Data Source=" & GetDatabaseFile(ConnectionString) & ";Version=3;Default Timeout=5;Enlist=N")
        End Function

        Friend Shared Function OpenConnection(ConnectionString As String) As SqliteConnection
            Dim cn = NewConnection(ConnectionString)
            cn.Open()
            Return cn
        End Function

        Private Shared ReadOnly Rules As (Pattern As Regex, Replacement As String)() = {
            (New Regex("(\bADD\s+(\[\w+\])\s[^;]*?)\s*;?\s*ALTER\s+TABLE\s+\S+\s+ADD\s+CONSTRAINT\s+\[?\w+\]?\s+DEFAULT\s*\(\s*('(?:[^']|'')*'|-?[\d.]+)\s*\)\s+FOR\s+\2", RegexOptions.IgnoreCase), "$1 DEFAULT $3"),
            (New Regex("(?<!;\s*)\n(?=\s*ALTER\s+TABLE\b)", RegexOptions.IgnoreCase), ";" & vbLf),
            (New Regex("\[(n?varchar|n?char|n?text|int|bit|datetime)\]", RegexOptions.IgnoreCase), "$1"),
            (New Regex("(\bADD\s+\[?\w+\]?\s+)(?:big)?int\s+IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)(\s+NOT\s+NULL)?(\s+PRIMARY\s+KEY)?", RegexOptions.IgnoreCase), "$1INTEGER"),
            (New Regex("\b(?:big)?int\s+IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)(\s+NOT\s+NULL)?(\s+PRIMARY\s+KEY)?", RegexOptions.IgnoreCase), "INTEGER PRIMARY KEY AUTOINCREMENT"),
            (New Regex("\b(\w+)\s*\(\s*max\s*\)", RegexOptions.IgnoreCase), "$1"),
            (New Regex("\b(n?varchar|n?char|n?text)\b(\s*\(\s*\d+\s*\))?(?!\s*\(|\s+COLLATE)", RegexOptions.IgnoreCase), "$1$2 COLLATE NOCASE"),
            (New Regex("\s*(?:WITH\s*)?\(\s*nolock\s*\)", RegexOptions.IgnoreCase), ""),
            (New Regex("\[?\bdbo\]?\.", RegexOptions.IgnoreCase), ""),
            (New Regex("\bINFORMATION_SCHEMA\.TABLES\b", RegexOptions.IgnoreCase), "(SELECT name COLLATE NOCASE AS TABLE_NAME FROM sqlite_master WHERE type IN ('table', 'view'))"),
            (New Regex("\bSCOPE_IDENTITY\s*\(\s*\)|@@IDENTITY\b", RegexOptions.IgnoreCase), "last_insert_rowid()"),
            (New Regex("\bGETDATE\s*\(\s*\)", RegexOptions.IgnoreCase), "datetime('now','localtime')"),
            (New Regex("\bISNULL\s*\(", RegexOptions.IgnoreCase), "IFNULL("),
            (New Regex("\bLEN\s*\(", RegexOptions.IgnoreCase), "length("),
            (New Regex("\bN'", RegexOptions.None), "'"),
            (New Regex("\bCONVERT\s*\(\s*varbinary\s*\(\s*max\s*\)\s*,\s*([^()]*?)\s*\)", RegexOptions.IgnoreCase), "CAST($1 AS BLOB)"),
            (New Regex("\bCONVERT\s*\(\s*(\w+(?:\s*\(\s*\d+\s*\))?)\s*,\s*((?:[^()]|\([^()]*\))*?)\s*\)", RegexOptions.IgnoreCase), "CAST($2 AS $1)"),
            (New Regex("^\s*SELECT\s+([^;]*?)\s+INTO\s+(\[?\w+\]?)\s+FROM\s", RegexOptions.IgnoreCase), "CREATE TABLE $2 AS SELECT $1 FROM "),
            (New Regex("('(?:[^']|'')*')\s*\+(?!\+)", RegexOptions.None), "$1 ||"),
            (New Regex("(?<!\+)\+\s*('(?:[^']|'')*')", RegexOptions.None), "|| $1")
        }

        ''' <summary>
        ''' The rule is anchored to the start of the statement, so only a leading SELECT or SELECT
        ''' DISTINCT with TOP n becomes LIMIT n; SQL Server accepts TOP in a subquery or a later
        ''' statement too, but here those are left as they are and SQLite rejects them.
        ''' </summary>
        Private Shared ReadOnly TopRule As New Regex("^(\s*SELECT\s+(?:DISTINCT\s+)?)TOP\s*\(?\s*(\d+)\s*\)?\s+(.*?);?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

        ''' <summary>Rewrites the T-SQL forms SQLite lacks; column types are only touched in DDL.</summary>
        Public Shared Function Translate(Sql As String) As String
            Dim isDdl As Boolean = Regex.IsMatch(Sql, "\b(CREATE|ALTER)\s+TABLE\b", RegexOptions.IgnoreCase)
            For i As Integer = 0 To Rules.Length - 1
                If i < 7 AndAlso Not isDdl Then Continue For
                Sql = Rules(i).Pattern.Replace(Sql, Rules(i).Replacement)
            Next
            Return TopRule.Replace(Sql, "$1$3 LIMIT $2")
        End Function

        Private Shared ReadOnly CreateProcedureRule As New Regex("^\s*CREATE\s+PROC(?:EDURE)?\s+(?:\[?dbo\]?\.)?\[?(\w+)\]?.*?\bAS\s+(.*?)[;\s]*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Private Shared ReadOnly ExecRule As New Regex("^\s*EXEC(?:UTE)?\s+(?:\[?dbo\]?\.)?\[?(\w+)\]?(?:\s+@\w+\s*=\s*@\w+(?:\s*,\s*@\w+\s*=\s*@\w+)*)?[;\s]*$", RegexOptions.IgnoreCase)
        Private Const ProcedureTable As String = "CREATE TABLE IF NOT EXISTS StandInProcedures (Name TEXT PRIMARY KEY COLLATE NOCASE, Body TEXT); "

        ''' <summary>
        ''' Stored procedures are server objects: "CREATE PROCEDURE name … AS statement" keeps the
        ''' statement in the file's table StandInProcedures; "EXEC name" (with "@p = @p" arguments
        ''' or none) gives that statement back, to run with the caller's parameters.
        ''' </summary>
        Private Shared Function Procedure(cn As SqliteConnection, Sql As String, ByRef Parameters As IEnumerable(Of SqlParameter)) As String
            Dim m As Match = CreateProcedureRule.Match(Sql)
            If m.Success Then
                Parameters = {New SqlParameter("@Name", m.Groups(1).Value), New SqlParameter("@Body", m.Groups(2).Value)}
                Return ProcedureTable & "INSERT OR REPLACE INTO StandInProcedures (Name, Body) VALUES (@Name, @Body)"
            End If
            m = ExecRule.Match(Sql)
            If Not m.Success Then Return Translate(Sql)
            Using find As New SqliteCommand(ProcedureTable & "SELECT Body FROM StandInProcedures WHERE Name = @Name", cn)
                find.Parameters.Add(New SqliteParameter("@Name", m.Groups(1).Value))
                Dim body As Object = find.ExecuteScalar()
                If body Is Nothing OrElse body Is DBNull.Value Then Throw New InvalidOperationException(String.Format("Could not find stored procedure '{0}'.", m.Groups(1).Value))
                Return Translate(CStr(body))
            End Using
        End Function

        Friend Shared Function CreateCommand(cn As SqliteConnection, Sql As String, Parameters As IEnumerable(Of SqlParameter)) As SqliteCommand
            Dim cmd As New SqliteCommand(Procedure(cn, Sql, Parameters), cn)
            If Parameters IsNot Nothing Then
                For Each p As SqlParameter In Parameters
                    If p Is Nothing Then Continue For
                    Dim name As String = If(p.ParameterName.StartsWith("@"), p.ParameterName, "@" & p.ParameterName)
                    cmd.Parameters.Add(New SqliteParameter(name, If(p.Value Is Nothing, DBNull.Value, p.Value)))
                Next
            End If
            Return cmd
        End Function

        Friend Shared Function Fill(cmd As SqliteCommand) As DataTable
            Dim table As New DataTable
            Using adapter As New SqliteDataAdapter(cmd)
                adapter.Fill(table)
            End Using
            Return table
        End Function

        Public Shared Function ExecuteNonQuery(Sql As String, ConnectionString As String, ParamArray Parameters() As SqlParameter) As Integer
            Using cn = OpenConnection(ConnectionString), cmd = CreateCommand(cn, Sql, Parameters)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Shared Function ExecuteDatatable(Sql As String, ConnectionString As String, ParamArray Parameters() As SqlParameter) As DataTable
            Using cn = OpenConnection(ConnectionString), cmd = CreateCommand(cn, Sql, Parameters)
                Return Fill(cmd)
            End Using
        End Function

        Public Shared Function ExecuteScalar(Sql As String, ConnectionString As String, ParamArray Parameters() As SqlParameter) As Object
            Using cn = OpenConnection(ConnectionString), cmd = CreateCommand(cn, Sql, Parameters)
                Return cmd.ExecuteScalar()
            End Using
        End Function

        ''' <summary>The columns a statement returns (ColumnName, ColumnSize, DataType…), without reading rows.</summary>
        Public Shared Function GetSchemaTable(Sql As String, ConnectionString As String) As DataTable
            Using cn = OpenConnection(ConnectionString), cmd = CreateCommand(cn, Sql, Nothing), reader = cmd.ExecuteReader(CommandBehavior.SchemaOnly)
                Return reader.GetSchemaTable()
            End Using
        End Function

        Public Shared Sub DropTable(TableName As String, ConnectionString As String)
            ExecuteNonQuery(String.Format("DROP TABLE IF EXISTS [{0}]", TableName), ConnectionString)
        End Sub

    End Class

End Namespace
