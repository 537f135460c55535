Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer

    ''' <summary>
    ''' Record access for the integrator, on a book's header table.
    ''' </summary>
    Public Class CLS_INTEGRATOR

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>The document number (nu_doc_enc) of the first record that meets Filter (a condition); 0 when none.</summary>
        Public Function GetDocumentId(BookName As String, Filter As String) As Integer
            Dim value = SqlHelper.ExecuteScalar("SELECT TOP 1 nu_doc_enc FROM " & Functions.GetHeaderTableName(BookName) & " WHERE " & Filter & " ORDER BY nu_doc_enc", ConnectionString)
            Return If(value Is Nothing OrElse value Is DBNull.Value, 0, CInt(value))
        End Function

        ''' <summary>
        ''' Writes each row's values into the record with the row's nu_doc_enc: every other column of
        ''' the table is a field of the book's header.
        ''' </summary>
        Public Sub SaveRelationalFieldValue(BookName As String, dt As DataTable)
            Dim tableName As String = Functions.GetHeaderTableName(BookName)
            Dim fields = dt.Columns.Cast(Of DataColumn).Where(Function(c) Not c.ColumnName.Equals("nu_doc_enc", StringComparison.OrdinalIgnoreCase)).Select(Function(c) c.ColumnName).ToList
            Dim sql As String = "UPDATE " & tableName & " SET " & String.Join(", ", fields.Select(Function(f, i) String.Format("[{0}] = @p{1}", f, i))) & " WHERE nu_doc_enc = @nu_doc_enc"
            For Each row As DataRow In dt.Rows
                Dim parameters = fields.Select(Function(f, i) New SqlParameter("@p" & i, row(f))).ToList
                parameters.Add(New SqlParameter("@nu_doc_enc", row("nu_doc_enc")))
                SqlHelper.ExecuteNonQuery(sql, ConnectionString, parameters.ToArray)
            Next
        End Sub

    End Class

End Namespace
