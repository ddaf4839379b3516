''' <summary>
''' Runs test code on one long-lived UI thread with a Windows Forms message loop, as the running program
''' does, so forms, timers and Async handlers behave as they do for a user. Use Run for plain code and
''' RunTask for code that awaits; both block the test until the code ends and rethrow its exception.
''' </summary>
Public NotInheritable Class UiThread
    Private Shared ReadOnly _lock As New Object()
    Private Shared _marshal As Control

    Private Shared Function Marshal() As Control
        SyncLock _lock
            If _marshal Is Nothing Then
                Dim ready As New ManualResetEventSlim()
                Dim t As New Thread(Sub()
                                        _marshal = New Control()
                                        _marshal.CreateControl()
                                        ready.Set()
                                        Application.Run()
                                    End Sub)
                t.IsBackground = True
                t.SetApartmentState(ApartmentState.STA)
                t.Start()
                ready.Wait()
            End If
            Return _marshal
        End SyncLock
    End Function

    Public Shared Sub Run(action As Action)
        RunTask(Function()
                    action()
                    Return Task.CompletedTask
                End Function)
    End Sub

    Public Shared Sub RunTask(body As Func(Of Task), Optional timeoutSeconds As Integer = 180)
        Dim done As New TaskCompletionSource(Of Boolean)()
        Marshal().BeginInvoke(New Action(Async Sub()
                                              Try
                                                  Await body()
                                                  done.TrySetResult(True)
                                              Catch ex As Exception
                                                  done.TrySetException(ex)
                                              End Try
                                          End Sub))
        If Not done.Task.Wait(TimeSpan.FromSeconds(timeoutSeconds)) Then
            Throw New TimeoutException($"UI code did not end within {timeoutSeconds} s.")
        End If
    End Sub
End Class
