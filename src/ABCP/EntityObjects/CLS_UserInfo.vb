Namespace ABCP.EntityObjects

    ''' <summary>
    ''' A user of the library (table Users) with its group memberships.
    ''' </summary>
    Public Class CLS_UserInfo
        ''' <summary>
        ''' Mapped by name to the Users columns by SQLFunctions. MemberOf, being a list, is neither
        ''' read nor written by that mapping, so it stays Nothing unless something fills it
        ''' separately.
        ''' </summary>
        Public Property Id As Integer
        Public Property Initials As String
        Public Property Login As String
        Public Property Name As String
        Public Property Email As String
        Public Property Password As String
        Public Property Code As String
        Public Property Days As String
        Public Property ChiefId As Integer
        Public Property Level As Integer
        Public Property PositionId As Integer
        Public Property InitialDay As Integer
        Public Property FinalDay As Integer
        Public Property InitialHour As DateTime
        Public Property FinalHour As DateTime
        Public Property UseMail As Boolean
        Public Property MemberOf As List(Of CLS_RelGroupUserInfo)
    End Class

End Namespace
