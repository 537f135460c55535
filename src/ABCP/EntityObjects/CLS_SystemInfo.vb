Namespace ABCP.EntityObjects

    ''' <summary>A system of the user administration (table Systems): the owner of a set of permissions.</summary>
    Public Class CLS_SystemInfo
        Public Property Id As Integer
        Public Property Code As String
        Public Property Description As String
    End Class

End Namespace
