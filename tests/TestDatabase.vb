''' <summary>
''' A fresh SQLite file made from src/Database/Schema.sql, with GLOBAL.CONFIG pointed at it.
''' </summary>
Public Class TestDatabase
    Implements IDisposable

    ''' <summary>
    ''' Each instance gets its own GUID-named file in the temp folder, so separate tests don't share
    ''' data.
    ''' </summary>
    Public ReadOnly Property File As String = Path.Combine(Path.GetTempPath(), "lmc-" & Guid.NewGuid.ToString("N") & ".db")
    Public ReadOnly Property ConnectionString As String = "Data Source=" & File

    Public Sub New()
        ' Running the schema script against the new path creates the database file.
        SqlHelper.ExecuteNonQuery(IO.File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Database", "Schema.sql")), ConnectionString)
        ' These global settings let objects built without a connection string reach the same file.
        [GLOBAL].CONFIG.SystemConnectionString = ConnectionString
        [GLOBAL].CONFIG.EstuderConnectionString = ConnectionString
        [GLOBAL].CONFIG.CONN_STRING_BOOK = ConnectionString
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only the file is removed; the global settings still name it.
        IO.File.Delete(File)
    End Sub

End Class
