' Validates a DBF table name and path, then returns the data layer's query result as a DataTable.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer

Namespace eBook.BusinessLayer
Public Class CLS_DBF_INTERFACE
    Public Shared Function getDBFTable(ByVal TableName As String, ByVal Path As String) As DataTable
        Try
            ' Whitespace-only arguments count as missing and skip the query.
            If Not TableName Is Nothing AndAlso Not TableName.Trim = String.Empty AndAlso Not Path Is Nothing AndAlso Not Path.Trim = String.Empty Then
                Return CLS_DBFQUERY.QueryDBF(TableName, Path)
            Else
                Return Nothing
            End If

        Catch ex As Exception
            ' Logs the failing method's name and message to the console.
            Console.WriteLine(ea.aox(1960362432) & ex.TargetSite.Name & ea.aox(1960339782) & ex.Message)
            ' Failures are passed on to the caller; only missing input returns Nothing.
            Throw
        End Try
    End Function
End Class
End Namespace
