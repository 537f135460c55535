' Stand-in for the vendor framework's background-task callback (LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack):
' a task reports its steps through FireEvent and the host listens to StepReported.
Namespace BackgroundTask

    Public Class CLS_BackgroundCallBack

        Public Event StepReported(Info As CLS_BackgroundResponseInfo)

        Public Sub FireEvent(Info As CLS_BackgroundResponseInfo)
            RaiseEvent StepReported(Info)
        End Sub

    End Class

End Namespace
