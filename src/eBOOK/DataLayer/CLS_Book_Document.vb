Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer

    ''' <summary>
    ''' The rows of one document in one table of a book (its header or its detail table): read by
    ''' document number, written back by the state of each row.
    ''' </summary>
    Public Class CLS_Book_Document

        Private ReadOnly mTableName As String
        Private ReadOnly mConnectionString As String
        Private mNum_Doc As Integer

        Public Property dtDocument As DataTable

        ''' <summary>A condition the rows must also meet; applied when Num_Doc is next set.</summary>
        Public Property PredefinedFilter As String

        ''' <summary>When set, Update writes through this transaction.</summary>
        Public Property Transaction As CLS_SqlCommandWithTransaction

        ''' <summary>Starts on document 0, i.e. on the table's columns with no rows.</summary>
        Public Sub New(ByVal TableName As String, ByVal ConnectionString As String)
            mTableName = TableName
            mConnectionString = ConnectionString
            Num_Doc = 0
        End Sub

        ''' <summary>Setting it loads the rows with that document number.</summary>
        Public Property Num_Doc As Integer
            Get
                Return mNum_Doc
            End Get
            Set(value As Integer)
                mNum_Doc = value
                Dim sql As String = String.Format("SELECT * FROM [{0}] WHERE [{1}] = @Num_Doc", mTableName, eBOOKFields.nu_doc_enc)
                If Not String.IsNullOrWhiteSpace(PredefinedFilter) Then sql &= " AND (" & PredefinedFilter & ")"
                dtDocument = SqlHelper.ExecuteDatatable(sql & String.Format(" ORDER BY [{0}]", eBOOKFields.ID), mConnectionString, New SqlParameter("@Num_Doc", value))
            End Set
        End Property

        ''' <summary>Key of the first row, the header row once it is saved.</summary>
        Public Function GetCve_Enc() As Integer
            Return CInt(dtDocument.Rows(0)(eBOOKFields.ID))
        End Function

        ''' <summary>
        ''' Writes the rows added, changed or deleted since they were loaded and returns how many.
        ''' A new header row without a number gets the next one of its table; numbers of deleted
        ''' (negated) documents are not given again.
        ''' </summary>
        Public Function Update(ByVal IsHeader As Boolean) As Integer
            Dim count As Integer
            For Each row As DataRow In dtDocument.Rows
                Select Case row.RowState
                    Case DataRowState.Added
                        If IsHeader AndAlso IsDBNull(row(eBOOKFields.nu_doc_enc)) Then
                            row(eBOOKFields.nu_doc_enc) = Scalar(String.Format("SELECT ISNULL(MAX(ABS([{0}])), 0) + 1 FROM [{1}]", eBOOKFields.nu_doc_enc, mTableName))
                        End If
                        row(eBOOKFields.ID) = Write(row)
                    Case DataRowState.Modified
                        Write(row)
                    Case DataRowState.Deleted
                        NonQuery(String.Format("DELETE FROM [{0}] WHERE [{1}] = @ID", mTableName, eBOOKFields.ID), New SqlParameter("@ID", row(eBOOKFields.ID, DataRowVersion.Original)))
                    Case Else
                        Continue For
                End Select
                count += 1
            Next
            dtDocument.AcceptChanges()
            Return count
        End Function

        ''' <summary>Inserts an added row, returning its new key, or updates a changed one.</summary>
        Private Function Write(ByVal Row As DataRow) As Object
            Dim names As New List(Of String), parameters As New List(Of SqlParameter)
            For Each column As DataColumn In dtDocument.Columns
                If String.Compare(column.ColumnName, eBOOKFields.ID, True) = 0 Then Continue For
                names.Add(column.ColumnName)
                parameters.Add(New SqlParameter("@p" & parameters.Count, Row(column)))
            Next
            If Row.RowState = DataRowState.Added Then
                Return Scalar(String.Format("INSERT INTO [{0}] ([{1}]) VALUES ({2}); SELECT SCOPE_IDENTITY()", mTableName, String.Join("], [", names),
                                            String.Join(", ", parameters.Select(Function(p) p.ParameterName))), parameters.ToArray)
            End If
            parameters.Add(New SqlParameter("@ID", Row(eBOOKFields.ID)))
            Return NonQuery(String.Format("UPDATE [{0}] SET {1} WHERE [{2}] = @ID", mTableName,
                                          String.Join(", ", names.Select(Function(n, i) String.Format("[{0}] = @p{1}", n, i))), eBOOKFields.ID), parameters.ToArray)
        End Function

        Private Function Scalar(ByVal Sql As String, ByVal ParamArray Parameters() As SqlParameter) As Object
            If Transaction IsNot Nothing Then Return Transaction.ExecuteScalar(Sql, Parameters)
            Return SqlHelper.ExecuteScalar(Sql, mConnectionString, Parameters)
        End Function

        Private Function NonQuery(ByVal Sql As String, ByVal ParamArray Parameters() As SqlParameter) As Integer
            If Transaction IsNot Nothing Then Return Transaction.ExecuteNonQuery(Sql, Parameters)
            Return SqlHelper.ExecuteNonQuery(Sql, mConnectionString, Parameters)
        End Function

    End Class

End Namespace
