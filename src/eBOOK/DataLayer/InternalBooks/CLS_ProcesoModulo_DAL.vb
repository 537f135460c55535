Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer.InternalBooks

    ''' <summary>
    ''' Processes: the rows of the process administration book's table. The transaction forms run
    ''' on the transaction's connection (on this object's connection when it is Nothing).
    ''' </summary>
    Public Class CLS_ProcesoModulo_DAL

        ''' <summary>
        ''' Built at compile time from the book name in BusinessLayer; the brackets let that name
        ''' hold characters such as spaces.
        ''' </summary>
        Private Const TableName As String = "[" & BusinessLayer.ADMINISTRACIÓN_DE_PROCESOS & "]"

        ''' <summary>
        ''' Stays Nothing until set, which means the system connection is used.
        ''' </summary>
        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                ' Only a Nothing value falls back to the system connection string.
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        Private Function ConnectionOf(ByVal Transact As SqlTransaction) As String
            ' Only the connection string of the transaction's connection is handed on, so the
            ' transaction object itself never reaches SqlHelper or SQLFunctions. A Nothing
            ' transaction gives this object's ConnectionString.
            Return If(Transact Is Nothing, ConnectionString, Transact.Connection.ConnectionString)
        End Function

        Public Function GetEntityObject(ByVal Id As Integer) As CLS_ProcesoModulo_Info
            ' Forwards the property's connection to the overload that takes a connection string.
            Return GetEntityObject(Id, ConnectionString)
        End Function

        ''' <summary>Nothing when there is no such process.</summary>
        Public Function GetEntityObject(ByVal Id As Integer, ByVal ConnectionString As String) As CLS_ProcesoModulo_Info
            ' The parameter named ConnectionString hides the property here, so the query runs on
            ' the argument's connection.
            Return SQLFunctions.ToEntities(Of CLS_ProcesoModulo_Info)(SqlHelper.ExecuteDatatable("SELECT * FROM " & TableName & " WHERE ID = @Id", ConnectionString, New SqlParameter("@Id", Id))).FirstOrDefault
        End Function

        Public Function GetProcesosModulo(ByVal ConnectionString As String) As DataTable
            ' Has no overload without a connection, so callers must pass one; the rows come back
            ' ordered by Codigo.
            Return SqlHelper.ExecuteDatatable("SELECT ID, Nombre, Codigo, ProcesoPadre, Responsable FROM " & TableName & " ORDER BY Codigo", ConnectionString)
        End Function

        Public Function GetId(ByVal Code As String) As Integer
            ' Forwards the property's connection; the overload that takes a transaction ends up at
            ' the same lookup.
            Return GetId(Code, ConnectionString)
        End Function

        ''' <summary>0 when no process has that code.</summary>
        Public Function GetId(ByVal Code As String, ByVal ConnectionString As String) As Integer
            ' Finds the first row whose Codigo equals Code; a missing code gives 0, never Nothing.
            Dim process As CLS_ProcesoModulo_Info = SQLFunctions.FindFirst(Of CLS_ProcesoModulo_Info)(TableName, "Codigo", Code, ConnectionString)
            Return If(process Is Nothing, 0, process.Id)
        End Function

        Public Function GetId(ByVal Code As String, ByVal Transact As SqlTransaction) As Integer
            ' With Transact set to Nothing, this gives the same result as GetId(Code).
            Return GetId(Code, ConnectionOf(Transact))
        End Function

        Public Function Insert(ByVal Info As CLS_ProcesoModulo_Info) As Integer
            Return Insert(Info, ConnectionString)
        End Function

        ''' <summary>Returns the new Id.</summary>
        Public Function Insert(ByVal Info As CLS_ProcesoModulo_Info, ByVal ConnectionString As String) As Integer
            ' The parameter hides the property, so the row is inserted through the argument's
            ' connection, keyed on Id.
            Return SQLFunctions.Insert(TableName, Info, "Id", ConnectionString)
        End Function

        Public Function Insert(ByVal Info As CLS_ProcesoModulo_Info, ByVal Transact As SqlTransaction) As Integer
            ' Only the transaction's connection string is used, as ConnectionOf shows.
            Return Insert(Info, ConnectionOf(Transact))
        End Function

        Public Function Update(ByVal Info As CLS_ProcesoModulo_Info) As Integer
            Return Update(Info, ConnectionString)
        End Function

        ''' <summary>Returns the rows updated.</summary>
        Public Function Update(ByVal Info As CLS_ProcesoModulo_Info, ByVal ConnectionString As String) As Integer
            ' The parameter hides the property; rows are matched on the Id column.
            Return SQLFunctions.Update(TableName, Info, "Id", ConnectionString)
        End Function

        Public Function Update(ByVal Info As CLS_ProcesoModulo_Info, ByVal Transact As SqlTransaction) As Integer
            ' Only the transaction's connection string is used, as ConnectionOf shows.
            Return Update(Info, ConnectionOf(Transact))
        End Function

    End Class

End Namespace
