' Stand-in for the vendor framework's background-task step (LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo).
Namespace BackgroundTask

    Public Class CLS_BackgroundResponseInfo
        Public Property StepCustom As String
        Public Property MssgError As String
    End Class

End Namespace
