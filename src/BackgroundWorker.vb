Option Explicit On

''' <summary>
''' Runs DoWork on a background thread and raises ProgressChanged and RunWorkerCompleted on the
''' thread that called RunWorkerAsync, so their handlers may touch that thread's controls.
''' </summary>
Public Class BackgroundWorker

#Region " Private Members "

    Private mobjContext As SynchronizationContext
    Private mblnCancellationPending As Boolean = False

#End Region

#Region " Events "

    Public Event DoWork As DoWorkEventHandler
    Public Event ProgressChanged As ProgressChangedEventHandler
    Public Event RunWorkerCompleted As RunWorkerCompletedEventHandler

#End Region

#Region " Public Properties "

    Public ReadOnly Property CancellationPending As Boolean
        Get
            Return (mblnCancellationPending)
        End Get
    End Property

#End Region

    Public Sub RunWorkerAsync(vobjArgument As Object)

        ' Without a UI thread's context the plain one posts to the thread pool.
        mobjContext = If(SynchronizationContext.Current, New SynchronizationContext())
        mblnCancellationPending = False

        Dim objThread As New Thread(AddressOf RunWork)
        objThread.IsBackground = True
        objThread.Start(vobjArgument)

    End Sub

    Public Sub ReportProgress(vintPercent As Integer, vobjUserState As Object)
        mobjContext.Post(Sub() RaiseEvent ProgressChanged(Me, New ProgressChangedEventArgs(vintPercent, vobjUserState)), Nothing)
    End Sub

    Public Sub CancelAsync()
        mblnCancellationPending = True
    End Sub

    Private Sub RunWork(vobjArgument As Object)

        Dim objArgs As New DoWorkEventArgs(vobjArgument)
        Dim objError As Exception = Nothing

        Try
            RaiseEvent DoWork(Me, objArgs)
        Catch objException As Exception
            objError = objException
        End Try

        mobjContext.Post(Sub() RaiseEvent RunWorkerCompleted(Me, New RunWorkerCompletedEventArgs(objArgs.Result, objError, objArgs.Cancel)), Nothing)

    End Sub

End Class
