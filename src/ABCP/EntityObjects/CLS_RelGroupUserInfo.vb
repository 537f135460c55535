Namespace ABCP.EntityObjects

    ''' <summary>
    ''' A user's membership in a group (table RelGroupUser).
    ''' </summary>
    Public Class CLS_RelGroupUserInfo

        Public Enum eStatus
            Inactive
            Active
        End Enum

        Public Property Id As Integer
        Public Property UserId As Integer
        Public Property GroupId As Integer
        Public Property CreateUser As Integer
        Public Property CreateDate As DateTime
        Public Property Status As eStatus
    End Class

End Namespace
