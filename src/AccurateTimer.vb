''' <summary>
''' Raises Tick every Interval milliseconds on a background thread of its own, timed against a
''' Stopwatch rather than a Windows Forms timer's coarse ticks.
''' </summary>
Public Class AccurateTimer
    Friend Interval As Integer
    ' milliseconds: the time measured since Start
    Friend Event Tick(ByVal milliseconds As Double)

    Private ReadOnly mLock As New Object
    Private mRunning As Boolean
    Private mThread As Threading.Thread

    Friend Sub Start()
        If mThread IsNot Nothing Then Exit Sub
        mRunning = True
        mThread = New Threading.Thread(AddressOf Run)
        mThread.IsBackground = True
        mThread.Start()
    End Sub

    ' Does not return while a Tick is still running.
    Friend Sub [Stop]()
        If mThread Is Nothing Then Exit Sub
        SyncLock mLock
            mRunning = False
            Threading.Monitor.PulseAll(mLock)
        End SyncLock
        mThread.Join()
        mThread = Nothing
    End Sub

    Private Sub Run()
        Dim clock As Stopwatch = Stopwatch.StartNew()
        Dim nextTick As Double = Interval
        ' Ticks run inside the lock, and the wait releases it, so Stop gets it only between ticks.
        SyncLock mLock
            Do While mRunning
                Dim wait As Double = nextTick - clock.Elapsed.TotalMilliseconds
                If wait > 0 Then
                    Threading.Monitor.Wait(mLock, CInt(Math.Ceiling(wait)))
                Else
                    RaiseEvent Tick(clock.Elapsed.TotalMilliseconds)
                    nextTick += Interval
                End If
            Loop
        End SyncLock
    End Sub
End Class
