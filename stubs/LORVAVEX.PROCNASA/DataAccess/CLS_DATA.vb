' Stand-in for the vendor framework's data adapter holder (LORVAVEX.PROCNASA.DataAccess.CLS_DATA): a data
' adapter for one statement on the SQLite file, through SqlHelper's translation.
Imports Mono.Data.Sqlite

Namespace DataAccess

    Public Class CLS_DATA

        Private ReadOnly mConnectionString As String

        Public ReadOnly Property DataAdapter As Common.DbDataAdapter

        Public Sub New(ConnectionString As String)
            mConnectionString = ConnectionString
        End Sub

        ''' <summary>The adapter opens and closes the connection itself on Fill.</summary>
        Public Sub SetDataAdapter_(Sql As String)
            _DataAdapter = New SqliteDataAdapter(SqlHelper.CreateCommand(SqlHelper.NewConnection(mConnectionString), Sql, Nothing))
        End Sub

    End Class

End Namespace
