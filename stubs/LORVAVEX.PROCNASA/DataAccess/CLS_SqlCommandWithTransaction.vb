' Stand-in for the vendor framework's transactional command (LORVAVEX.PROCNASA.DataAccess.CLS_SqlCommandWithTransaction):
' one open SQLite connection and transaction, through SqlHelper's translation.
Imports System.Data.SqlClient
Imports Mono.Data.Sqlite

Namespace DataAccess

    Public Class CLS_SqlCommandWithTransaction

        Private ReadOnly mConnection As SqliteConnection
        Private ReadOnly mTransaction As SqliteTransaction

        Public ReadOnly Property ConnectionString As String

        Public Sub New(ConnectionString As String)
            Me.ConnectionString = ConnectionString
            mConnection = SqlHelper.OpenConnection(ConnectionString)
            mTransaction = mConnection.BeginTransaction()
        End Sub

        Private Function CreateCommand(Sql As String, Parameters() As SqlParameter) As SqliteCommand
            Dim cmd = SqlHelper.CreateCommand(mConnection, Sql, Parameters)
            cmd.Transaction = mTransaction
            Return cmd
        End Function

        Public Function ExecuteNonQuery(Sql As String, ParamArray Parameters() As SqlParameter) As Integer
            Using cmd = CreateCommand(Sql, Parameters)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteDatatable(Sql As String, ParamArray Parameters() As SqlParameter) As DataTable
            Using cmd = CreateCommand(Sql, Parameters)
                Return SqlHelper.Fill(cmd)
            End Using
        End Function

        Public Function ExecuteScalar(Sql As String, ParamArray Parameters() As SqlParameter) As Object
            Using cmd = CreateCommand(Sql, Parameters)
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Public Sub CommitTransaction()
            mTransaction.Commit()
            mConnection.Close()
        End Sub

        Public Sub RollbackTransaction()
            mTransaction.Rollback()
            mConnection.Close()
        End Sub

    End Class

End Namespace
