Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer

    ''' <summary>The catalog of CRM lists (table CRM_LISTCATALOG): each list book with its master book.</summary>
    Public Class CLS_CRM_LISTCATALOG

        Public Shared Function isCRMList(ByVal ListId As Integer) As Boolean
            Return CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM CRM_LISTCATALOG WHERE ListId = @ListId", PROCNASA.GLOBAL.CONFIG.SystemConnectionString, New SqlParameter("@ListId", ListId))) > 0
        End Function

        ''' <summary>0 when the book is not a CRM list.</summary>
        Public Shared Function GetCRMMasterBookId(ByVal ListId As Integer) As Integer
            Return CInt(SqlHelper.ExecuteScalar("SELECT ISNULL(MIN(MasterBookId), 0) FROM CRM_LISTCATALOG WHERE ListId = @ListId", PROCNASA.GLOBAL.CONFIG.SystemConnectionString, New SqlParameter("@ListId", ListId)))
        End Function

    End Class

End Namespace
