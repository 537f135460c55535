#Region " Imports "

Imports LORVAVEX.MINETRA.CoreFoundation.Corp.DataLayer
Imports LORVAVEX.PROCNASA.Classes

#End Region

Namespace Corp.BusinessLayer
''' <summary>
''' Clase BAL para la tabla T_GROUP
''' </summary>
Public Class CLS_Group_BAL

#Region "Public Methods"

    ''' <summary>
    ''' Pass-through to the DAL. Unlike the project lookups, it skips HasConnectionDbMinetra.
    ''' </summary>
    Public Shared Function GetGroupByCode(ByVal Code As String) As CLS_GROUP
        Return CLS_Group_DAL.GetGroupByCode(Code)
    End Function

#End Region

End Class
End Namespace
