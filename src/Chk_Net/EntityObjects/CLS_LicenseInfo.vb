Namespace CHK_NET.EntityObjects

    ''' <summary>
    ''' A licence as the licence service describes it.
    ''' </summary>
    Public Class CLS_LicenseInfo

        ''' <summary>In the order of the service's status values, which are copied by number.</summary>
        Public Enum eStatus
            ''' <summary>
            ''' Plain data holder for a licence: identifying keys, limits on projects and users,
            ''' dates and flags. Status is copied by number, so Active is 0 and Disabled is 1 by
            ''' their position. A member inserted before them would shift the number each status is
            ''' read from.
            ''' </summary>
            Active
            Disabled
        End Enum

        Public Property Id As Integer
        Public Property SerialKey As String
        Public Property LicenseKey As String
        Public Property ClientId As Integer
        Public Property ClientType As Integer
        Public Property LicenseType As Integer
        Public Property Status As eStatus
        Public Property CreationDate As Date
        Public Property ExpirationDate As Date
        Public Property VerificationDate As Date
        Public Property MaximumProjects As Integer
        Public Property MaximumUsers As Integer
        Public Property Initial As Boolean
        Public Property IsLibrary As Boolean
        Public Property IsMaster As Boolean
        Public Property LibraryName As String
        Public Property Comment As String
        Public Property Email As String
        Public Property SecurityCode As String
        Public Property SecretQuestion As String
        Public Property SecretAnswer As String
    End Class

End Namespace
