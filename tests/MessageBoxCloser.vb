Imports System.Windows.Forms

''' <summary>
''' While in use, closes each message box the code shows (under Mono a form named MessageBoxForm) and
''' counts them.
''' </summary>
Public Class MessageBoxCloser
    Implements IDisposable

    Private ReadOnly mSeen As New HashSet(Of Form)
    Private ReadOnly mTimer As Threading.Timer

    Public ReadOnly Property Count As Integer
        Get
            SyncLock mSeen
                Return mSeen.Count
            End SyncLock
        End Get
    End Property

    Public Sub New()
        mTimer = New Threading.Timer(AddressOf CloseBoxes, Nothing, 50, 50)
    End Sub

    Private Sub CloseBoxes(state As Object)
        Try
            For Each box In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType.Name = "MessageBoxForm").ToList
                SyncLock mSeen
                    If mSeen.Add(box) Then box.BeginInvoke(New MethodInvoker(AddressOf box.Close))
                End SyncLock
            Next
        Catch ex As InvalidOperationException
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mTimer.Dispose()
    End Sub

End Class
