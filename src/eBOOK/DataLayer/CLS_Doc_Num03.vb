Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL

Namespace eBook.DataLayer

    ''' <summary>
    ''' A numeric field of a template (table DOC_NUM03).
    ''' </summary>
    Public Class CLS_Doc_Num03

        ''' <summary>
        ''' Table name used by every query and write of this class.
        ''' </summary>
        Private Const TableName As String = "DOC_NUM03"

        ''' <summary>
        ''' Key column passed to Insert and Update.
        ''' </summary>
        Public Property Id_Num As Integer
        Public Property Cve_Doc As Integer
        Public Property Tipo_Sec As String
        Public Property Nombre As String
        Public Property Dato_Num As String
        Public Property Idx_Tab As Integer

        Public Shared Function FindBy(Filter As CLS_Doc_Num03) As CLS_Doc_Num03()
            ' Shortcut that reads from the system connection string.
            Return FindBy(Filter, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        End Function

        Public Shared Function FindBy(Filter As CLS_Doc_Num03, ConnectionString As String) As CLS_Doc_Num03()
            ' The list from SQLFunctions is returned as an array.
            Return SQLFunctions.FindBy(TableName, Filter, ConnectionString).ToArray
        End Function

        Public Shared Function SimpleHelp_FindBy(Filter As CLS_Doc_Num03) As CLS_Doc_Num03()
            ' Help-list shortcut on the system connection string.
            Return SimpleHelp_FindBy(Filter, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        End Function

        Public Shared Function SimpleHelp_FindBy(Filter As CLS_Doc_Num03, ConnectionString As String) As CLS_Doc_Num03()
            ' The six columns listed here are all the properties of this class, so help results
            ' are as complete as FindBy's.
            Return SQLFunctions.FindBy(TableName, Filter, ConnectionString, "Id_Num, Cve_Doc, Tipo_Sec, Nombre, Dato_Num, Idx_Tab").ToArray
        End Function

        Public Function Insert(ConnectionString As String) As Integer
            ' The instance writes itself with a connection string given per call; this class keeps
            ' none.
            Return SQLFunctions.Insert(TableName, Me, "Id_Num", ConnectionString)
        End Function

        Public Function Update(ConnectionString As String) As Integer
            ' The row to change is found by Id_Num.
            Return SQLFunctions.Update(TableName, Me, "Id_Num", ConnectionString)
        End Function

    End Class

End Namespace
