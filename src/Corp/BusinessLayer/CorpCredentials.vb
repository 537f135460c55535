Imports System.Configuration

Namespace Corp.BusinessLayer

    ''' <summary>
    ''' User and password of the corp service, from the host's settings CorpUserName and CorpPassword.
    ''' </summary>
    Public Class CorpCredentials

        Public Function GetUserName() As String
            Return ConfigurationManager.AppSettings("CorpUserName")
        End Function

        Public Function GetPassword() As String
            Return ConfigurationManager.AppSettings("CorpPassword")
        End Function

    End Class

End Namespace
