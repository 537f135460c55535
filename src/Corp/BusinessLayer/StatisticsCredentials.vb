Imports System.Configuration

Namespace Corp.BusinessLayer

    ''' <summary>
    ''' User and password of the statistics service, from the host's settings StatisticsUserName and StatisticsPassword.
    ''' </summary>
    Public Class StatisticsCredentials

        Public Function GetUserName() As String
            Return ConfigurationManager.AppSettings("StatisticsUserName")
        End Function

        Public Function GetPassword() As String
            Return ConfigurationManager.AppSettings("StatisticsPassword")
        End Function

    End Class

End Namespace
