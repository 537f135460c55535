Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBOOK.DataLayer.DefaultBooks

    ''' <summary>
    ''' Suppliers: the rows of the header table of the supplier book (eSupplier). FindBy, Insert and
    ''' Update run in the Transaction when there is one.
    ''' </summary>
    Public Class CLS_SupplierDAO

        ''' <summary>
        ''' A book name, not a table name. TableName() resolves it to the book's header table.
        ''' </summary>
        Private Const BookName As String = "eSupplier"

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                ' With no explicit string, the transaction's connection wins over the system one.
                ' This keeps the table-name lookup on the same database as the transaction.
                If mConnectionString Is Nothing AndAlso Transaction IsNot Nothing Then Return Transaction.ConnectionString
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' FindBy, GetEntityObject, GetEntityObjectByRfc, Insert and Update pass this along.
        ''' UpdateObservacion does not, so it runs on ConnectionString outside any transaction.
        ''' </summary>
        Public Property Transaction As CLS_SqlCommandWithTransaction

        Private Function TableName() As String
            ' Resolved anew through CLS_MAESTRA on every call, using this object's
            ' ConnectionString, and wrapped in square brackets because it is spliced into SQL
            ' text.
            Return "[" & New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName) & "]"
        End Function

        ''' <summary>Nothing when there is no such supplier.</summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_SupplierInfo
            Return SQLFunctions.FindFirst(Of CLS_SupplierInfo)(TableName(), "Id", Id, ConnectionString, Transaction:=Transaction)
        End Function

        ''' <summary>The first supplier with this RFC; Nothing when there is none.</summary>
        Public Function GetEntityObjectByRfc(ByVal Rfc As String) As CLS_SupplierInfo
            Return SQLFunctions.FindFirst(Of CLS_SupplierInfo)(TableName(), "RFC", Rfc, ConnectionString, Transaction:=Transaction)
        End Function

        Public Function GetEntityObjects() As List(Of CLS_SupplierInfo)
            ' Passes Nothing as the filter, the same way the other data classes list all their
            ' rows.
            Return FindBy(Nothing)
        End Function

        ''' <summary>Returns the rows changed.</summary>
        Public Function UpdateObservacion(ByVal id As Integer, ByVal observ As String) As Integer
            ' The table name goes into the SQL text through String.Format, while the values go in
            ' as parameters.
            Return SqlHelper.ExecuteNonQuery(String.Format("UPDATE {0} SET Observacion = @Observacion WHERE ID = @Id", TableName()), ConnectionString,
                                             New SqlParameter("@Observacion", observ), New SqlParameter("@Id", id))
        End Function

        ''' <summary>Returns the new Id.</summary>
        Public Function Insert(ByVal SupplierInfo As CLS_SupplierInfo) As Integer
            ' Returns whatever SQLFunctions.Insert returns for the "Id" key column, inside
            ' Transaction when one is set.
            Return SQLFunctions.Insert(TableName(), SupplierInfo, "Id", ConnectionString, Transaction)
        End Function

        ''' <summary>Returns the rows changed.</summary>
        Public Function Update(ByVal SupplierInfo As CLS_SupplierInfo) As Integer
            ' Keyed on the supplier's Id. A supplier whose Id matches no row changes nothing.
            Return SQLFunctions.Update(TableName(), SupplierInfo, "Id", ConnectionString, Transaction)
        End Function

        ''' <summary>Query by example.</summary>
        Public Function FindBy(ByVal SupplierInfo As CLS_SupplierInfo) As List(Of CLS_SupplierInfo)
            Return SQLFunctions.FindBy(TableName(), SupplierInfo, ConnectionString, Transaction:=Transaction)
        End Function

    End Class

End Namespace
