Namespace ABCP.EntityObjects

    ''' <summary>
    ''' A permission of a system (table Permissions), numbered by its index within the system;
    ''' DefaultValue tells whether users hold it until told otherwise.
    ''' </summary>
    Public Class CLS_PermissionInfo
        Public Property Id As Integer
        Public Property SystemId As Integer
        Public Property PermissionIndex As Integer
        Public Property Description As String
        Public Property DefaultValue As Boolean
    End Class

End Namespace
