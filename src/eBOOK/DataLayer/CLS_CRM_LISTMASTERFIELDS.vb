Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer

    ''' <summary>
    ''' The fields of each CRM list (table CRM_LISTMASTERFIELDS): the field name (key) and the name
    ''' of the book it comes from (langvalue).
    ''' </summary>
    Public Class CLS_CRM_LISTMASTERFIELDS

        Public Shared Function GetFieldsInfo(ByVal ListId As Integer) As DataTable
            Return SqlHelper.ExecuteDatatable("SELECT [key], langvalue FROM CRM_LISTMASTERFIELDS WHERE ListId = @ListId", PROCNASA.GLOBAL.CONFIG.SystemConnectionString, New SqlParameter("@ListId", ListId))
        End Function

    End Class

End Namespace
