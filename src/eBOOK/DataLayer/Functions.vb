Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer

    ''' <summary>
    ''' Queries on book tables that the business classes share.
    ''' </summary>
    Public Class Functions

        ''' <summary>True for the system columns every book table carries (eBOOKFields).</summary>
        Public Shared Function isReservedName(ByVal FieldName As String) As Boolean
            For i As Integer = 0 To eBOOKFields.Columns.GetLength(0) - 1
                If String.Compare(eBOOKFields.Columns(i, 0), FieldName, True) = 0 Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' Rows of TableName that meet every filter, each value passed as a parameter. Without a
        ''' transaction it reads through the system connection.
        ''' </summary>
        Public Shared Function GetSimpleQueryTable(ByVal Transaction As CLS_SqlCommandWithTransaction, ByVal TableName As String, ByVal Filters As CLS_GENERAL_FILTER()) As DataTable
            Dim sql As String = String.Format("SELECT * FROM [{0}]", TableName)
            Dim parameters As New List(Of SqlParameter)
            For Each filter As CLS_GENERAL_FILTER In Filters
                sql &= String.Format(" {0} [{1}] {2} @p{3}", If(parameters.Count = 0, "WHERE", filter.JoinOperator.ToString.TrimEnd("_"c)), filter.FieldName,
                                     If(filter.Comparator = CLS_GENERAL_FILTER.Comparators.Greater_Than, ">", "="), parameters.Count)
                parameters.Add(New SqlParameter("@p" & parameters.Count, filter.Value))
            Next
            If Transaction IsNot Nothing Then Return Transaction.ExecuteDatatable(sql, parameters.ToArray)
            Return SqlHelper.ExecuteDatatable(sql, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, parameters.ToArray)
        End Function

        ''' <summary>The table's columns with their types, without rows.</summary>
        Public Shared Function getTableSchema(ByVal TableName As String, Optional ByVal ConnectionString As String = Nothing) As DataTable
            Return SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}] WHERE 1 = 0", TableName), If(ConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString))
        End Function

        Public Shared Function GetHeaderTableName(ByVal BookName As String) As String
            Return New CLS_MAESTRA().GetHeaderTableName(BookName)
        End Function

    End Class

End Namespace
