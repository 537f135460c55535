Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer.InternalBooks

    ''' <summary>
    ''' Senders: the rows of the header table of the book Sender. Each call runs on this object's
    ''' connection, on the one given, or on the connection of the given transaction (Nothing: this
    ''' object's connection).
    ''' </summary>
    Public Class CLS_Sender_DAL

        Private Const BookName As String = "Sender"

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                ' Nothing means the global system connection.
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        Private Function Connection(ByVal Transact As SqlTransaction) As String
            ' With a transaction, only its connection's string is taken; the transaction itself is
            ' passed to none of the calls below. It must still be active, because after commit or
            ' rollback its Connection is Nothing.
            Return If(Transact Is Nothing, ConnectionString, Transact.Connection.ConnectionString)
        End Function

        Private Shared Function TableName(ByVal ConnectionString As String) As String
            ' Shared and given the connection string, so the name is looked up on the same
            ' database the query then runs on.
            Return String.Format("[{0}]", New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName))
        End Function

        Public Function GetEntityObject(ByVal Id As Integer) As CLS_Sender_Info
            ' The overloads without a connection pass this object's connection string on.
            Return GetEntityObject(Id, ConnectionString)
        End Function

        ''' <summary>Nothing when there is no such sender.</summary>
        Public Function GetEntityObject(ByVal Id As Integer, ByVal ConnectionString As String) As CLS_Sender_Info
            ' Inside this overload ConnectionString is the parameter, which hides the property.
            ' Both the table name and the row therefore come from the given connection.
            Return SQLFunctions.FindFirst(Of CLS_Sender_Info)(TableName(ConnectionString), "Id", Id, ConnectionString)
        End Function

        Public Function GetSenders() As DataTable
            Return GetSenders(ConnectionString)
        End Function

        Public Function GetSenders(ByVal ConnectionString As String) As DataTable
            ' Only four columns, ordered by Sender_Code, which is also the column GetId matches.
            Return SqlHelper.ExecuteDatatable(String.Format("SELECT ID, Sender_Code, Sender_Name, Address FROM {0} ORDER BY Sender_Code", TableName(ConnectionString)), ConnectionString)
        End Function

        Public Function GetId(ByVal Code As String) As Integer
            Return GetId(Code, ConnectionString)
        End Function

        ''' <summary>0 when there is no sender with that code.</summary>
        Public Function GetId(ByVal Code As String, ByVal ConnectionString As String) As Integer
            ' Matches Sender_Code exactly; 0 stands for not found.
            Dim found As CLS_Sender_Info = SQLFunctions.FindFirst(Of CLS_Sender_Info)(TableName(ConnectionString), "Sender_Code", Code, ConnectionString)
            Return If(found Is Nothing, 0, found.Id)
        End Function

        Public Function GetId(ByVal Code As String, ByVal Transact As SqlTransaction) As Integer
            ' A Nothing transaction falls back to this object's connection through Connection.
            Return GetId(Code, Connection(Transact))
        End Function

        Public Function Insert(ByVal Info As CLS_Sender_Info) As Integer
            Return Insert(Info, ConnectionString)
        End Function

        ''' <summary>Adds the sender; returns its new Id.</summary>
        Public Function Insert(ByVal Info As CLS_Sender_Info, ByVal ConnectionString As String) As Integer
            ' The parameter hides the property here too. The key name "Id" is handed to
            ' SQLFunctions.Insert with the row.
            Return SQLFunctions.Insert(TableName(ConnectionString), Info, "Id", ConnectionString)
        End Function

        Public Function Insert(ByVal Info As CLS_Sender_Info, ByVal Transact As SqlTransaction) As Integer
            Return Insert(Info, Connection(Transact))
        End Function

        Public Function Update(ByVal Info As CLS_Sender_Info) As Integer
            Return Update(Info, ConnectionString)
        End Function

        ''' <summary>Rewrites the sender; returns the rows changed.</summary>
        Public Function Update(ByVal Info As CLS_Sender_Info, ByVal ConnectionString As String) As Integer
            ' The given connection is used both for the table name and for the update.
            Return SQLFunctions.Update(TableName(ConnectionString), Info, "Id", ConnectionString)
        End Function

        Public Function Update(ByVal Info As CLS_Sender_Info, ByVal Transact As SqlTransaction) As Integer
            Return Update(Info, Connection(Transact))
        End Function

    End Class

End Namespace
