Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace CRM.BusinessLayer

    ''' <summary>The CRM business lines (table CRM_GIROS) and the help that offers them.</summary>
    Public Class CLS_CoreBusiness_BAL

        Public Const HelpDescription As String = "AyudaGirosCRM"

        ''' <summary>Id of the business-line help, created on first use.</summary>
        Public Shared Function GetOrCreateHelp() As Integer
            Dim helps As New eBook.BusinessLayer.CLS_HELP
            Dim helpId As Integer = helps.GetHelpId(HelpDescription)
            If helpId > 0 Then Return helpId
            Return helps.Save(New CLS_TabEstInfo With {.Description = HelpDescription, .TableName = "CRM_GIROS", .Field1 = "Clave", .Field2 = "Descripcion",
                                                         .Header1 = "Clave", .Header2 = "Giro", .Status = CLS_TabEstInfo.eStatus.Activo})
        End Function

    End Class

End Namespace
