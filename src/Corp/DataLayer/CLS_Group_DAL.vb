Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA.DataAccess

Namespace Corp.DataLayer

    ''' <summary>
    ''' User groups of the corporate database (table T_GROUP).
    ''' </summary>
    Public Class CLS_Group_DAL

        ''' <summary>The group with this code, or Nothing.</summary>
        Public Shared Function GetGroupByCode(Code As String) As CLS_GROUP
            Return SQLFunctions.ToEntities(Of CLS_GROUP)(SqlHelper.ExecuteDatatable("SELECT * FROM T_GROUP WHERE Code = @Code", CLS_Projects_DAL.ConnectionString, New SqlParameter("@Code", Code))).FirstOrDefault()
        End Function

    End Class

End Namespace
