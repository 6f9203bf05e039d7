Option Explicit On

''' <summary>
''' These tests wait on events rather than a UI thread, so the worker's callbacks run wherever its
''' captured context posts them.
''' </summary>
Public Class BackgroundWorkerTests

    ''' <summary>
    ''' Holds the completion arguments of the latest Run, set by the handler that Run attaches.
    ''' </summary>
    Private mobjCompleted As RunWorkerCompletedEventArgs

    ''' <summary>
    ''' Starts the work and waits for RunWorkerCompleted.
    ''' </summary>
    Private Sub Run(vobjWorker As BackgroundWorker, vobjArgument As Object)
        Dim objDone As New ManualResetEvent(False)
        ' The handler records the arguments before it signals, so they are in place once WaitOne
        ' returns.
        AddHandler vobjWorker.RunWorkerCompleted, Sub(sender, e)
                                                      mobjCompleted = e
                                                      objDone.Set()
                                                  End Sub
        vobjWorker.RunWorkerAsync(vobjArgument)
        ' The 10-second limit turns a completion that never comes into a failed test instead of a
        ' hang.
        Assert.True(objDone.WaitOne(10000))
    End Sub

    <Fact>
    Public Sub RunHandsOnArgumentProgressAndResult()

        Dim objWorker As New BackgroundWorker
        Dim intWorkThread As Integer
        Dim objProgress As ProgressChangedEventArgs = Nothing
        Dim objProgressed As New ManualResetEvent(False)

        AddHandler objWorker.DoWork, Sub(sender, e)
                                         intWorkThread = Thread.CurrentThread.ManagedThreadId
                                         ' Progress is reported from inside DoWork, the way the
                                         ' form reports each sized folder.
                                         objWorker.ReportProgress(50, "half")
                                         e.Result = CStr(e.Argument) & " done"
                                     End Sub
        AddHandler objWorker.ProgressChanged, Sub(sender, e)
                                                  objProgress = e
                                                  objProgressed.Set()
                                              End Sub
        Run(objWorker, "job")
        ' Without a UI thread the report and the completion may run in either order.
        Assert.True(objProgressed.WaitOne(10000))

        ' This checks that DoWork ran on a thread other than the test's own.
        Assert.NotEqual(Thread.CurrentThread.ManagedThreadId, intWorkThread)
        Assert.Equal(50, objProgress.ProgressPercentage)
        Assert.Equal("half", objProgress.UserState)
        Assert.Equal("job done", mobjCompleted.Result)
        Assert.Null(mobjCompleted.Error)
        Assert.False(mobjCompleted.Cancelled)

    End Sub

    <Fact>
    Public Sub WorkThatThrowsEndsWithItsError()

        Dim objWorker As New BackgroundWorker

        ' The worker catches this throw and passes it on as Error instead of letting it end the
        ' process.
        AddHandler objWorker.DoWork, Sub(sender, e) Throw New IOException("disk gone")
        Run(objWorker, Nothing)

        Assert.Equal("disk gone", mobjCompleted.Error.Message)

    End Sub

    <Fact>
    Public Sub CancelledWorkEndsCancelled()

        Dim objWorker As New BackgroundWorker

        ' This is a cancellation handshake: the progress handler calls CancelAsync and DoWork
        ' polls for the flag. Cancelled becomes True only because DoWork then sets e.Cancel
        ' itself.
        AddHandler objWorker.DoWork, Sub(sender, e)
                                         objWorker.ReportProgress(10, Nothing)
                                         Do Until objWorker.CancellationPending
                                             Thread.Sleep(10)
                                         Loop
                                         e.Cancel = True
                                     End Sub
        AddHandler objWorker.ProgressChanged, Sub(sender, e) objWorker.CancelAsync()
        Run(objWorker, Nothing)

        Assert.True(mobjCompleted.Cancelled)

    End Sub

End Class
