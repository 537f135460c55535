Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer.InternalBooks

    ''' <summary>Traffic-light configurations: the rows of the header table of the book iSemaphoreConfig.</summary>
    Public Class CLS_SemaphoreConfigDAL

        ''' <summary>
        ''' The book whose header table is looked up on each call.
        ''' </summary>
        Private Const BookName As String = "iSemaphoreConfig"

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

        Private Function TableName() As String
            ' Looked up on this object's connection and bracketed so the name stays one
            ' identifier.
            Return String.Format("[{0}]", New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName))
        End Function

        Public Function Insert(ByVal SemaphoreConfigInfo As CLS_SemaphoreConfigInfo) As Integer
            ' The column mapping is left to SQLFunctions.Insert; "Id" is the key name passed to it
            ' with the row.
            Return SQLFunctions.Insert(TableName, SemaphoreConfigInfo, "Id", ConnectionString)
        End Function

        Public Function Update(ByVal SemaphoreConfigInfo As CLS_SemaphoreConfigInfo) As Integer
            ' Uses the same helper, with the row chosen through the "Id" key name.
            Return SQLFunctions.Update(TableName, SemaphoreConfigInfo, "Id", ConnectionString)
        End Function

        Public Function Delete(ByVal Id As Integer) As Integer
            ' Returns the rows removed, 0 when there is no such Id.
            Return SqlHelper.ExecuteNonQuery(String.Format("DELETE FROM {0} WHERE ID = @Id", TableName), ConnectionString, New SqlParameter("@Id", Id))
        End Function

        ''' <summary>Nothing when there is no such configuration.</summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_SemaphoreConfigInfo
            ' A lookup on the Id column with no column list, so the entity is filled from the
            ' table's own column names.
            Return SQLFunctions.FindFirst(Of CLS_SemaphoreConfigInfo)(TableName, "Id", Id, ConnectionString)
        End Function

        ''' <summary>Nothing when there is no configuration with that code.</summary>
        Public Function GetEntityObject(ByVal Code As String) As CLS_SemaphoreConfigInfo
            Return SQLFunctions.FindFirst(Of CLS_SemaphoreConfigInfo)(TableName, "Code", Code, ConnectionString)
        End Function

        ''' <summary>0 when there is no configuration with that code.</summary>
        Public Function GetId(ByVal Code As String) As Integer
            Dim found As CLS_SemaphoreConfigInfo = GetEntityObject(Code)
            ' An unknown code gives 0, so a caller must not treat 0 as an existing row.
            Return If(found Is Nothing, 0, found.Id)
        End Function

        Public Function FindBy(ByVal SemaphoreConfigInfo As CLS_SemaphoreConfigInfo) As List(Of CLS_SemaphoreConfigInfo)
            ' The filtering rules are those of SQLFunctions.FindBy.
            Return SQLFunctions.FindBy(TableName, SemaphoreConfigInfo, ConnectionString)
        End Function

        Public Function GetSimpleReport() As DataTable
            ' Four columns for a pick list, sorted by code.
            Return SqlHelper.ExecuteDatatable(String.Format("SELECT ID, Code, Name, Description FROM {0} ORDER BY Code", TableName), ConnectionString)
        End Function

    End Class

End Namespace
