''' <summary>
''' The one STA thread on which every test that makes Windows Forms runs. Mono's Windows Forms binds
''' each window to the thread that made it, and every WindowsFormsSynchronizationContext of the
''' process posts to one hidden control made by the first thread that makes a control; work posted
''' there (a BackgroundWorker's completion) runs only when that thread pumps. xunit runs tests on
''' varying pool threads, so these tests make and pump all their forms here.
''' </summary>
Friend NotInheritable Class UiThread

    Private Shared ReadOnly uiWork As New System.Collections.Concurrent.BlockingCollection(Of Action)
    Private Shared uiThread As Threading.Thread
    ' What the UI thread was doing, for the message when it does not finish; once it is stuck, every later
    ' UI test fails at once rather than waiting in turn.
    Private Shared stage As String = "not started"
    Private Shared stuck As Boolean = False

    ''' <summary>Runs work on the shared UI thread and rethrows what it threw.</summary>
    Public Shared Sub Run(work As Action)
        SyncLock uiWork
            If uiThread Is Nothing Then
                uiThread = New Threading.Thread(Sub()
                                                    ' Makes the context's hidden control on this thread first.
                                                    stage = "starting Windows Forms"
                                                    Threading.SynchronizationContext.SetSynchronizationContext(New Windows.Forms.WindowsFormsSynchronizationContext)
                                                    stage = "waiting for work"
                                                    For Each a As Action In uiWork.GetConsumingEnumerable()
                                                        a()
                                                    Next
                                                End Sub)
                uiThread.IsBackground = True
                uiThread.SetApartmentState(Threading.ApartmentState.STA)
                uiThread.Start()
            End If
        End SyncLock
        Assert.False(stuck, "UI thread stuck in an earlier test")
        Dim failure As Exception = Nothing
        Dim done As New Threading.ManualResetEventSlim(False)
        uiWork.Add(Sub()
                       Try
                           ' Messages left for an earlier test's windows are handled before this test's run.
                           stage = "running a test"
                           Windows.Forms.Application.DoEvents()
                           work()
                       Catch ex As Exception
                           failure = ex
                       Finally
                           done.Set()
                       End Try
                   End Sub)
        stuck = Not done.Wait(30000)
        Assert.False(stuck, "UI work did not finish: the UI thread was " & stage)
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

End Class
