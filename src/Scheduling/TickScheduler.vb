' Drives a list of handlers from one shared periodic native timer that runs only while at least
' one handler is subscribed. Each tick passes every handler a flag that is true once the time
' counted since the last true tick reaches Threshold.
Namespace Scheduling
Module TickScheduler
    Private elapsed As Integer
    Private invalidatePending As Boolean

    Public QueueTimer As Timers.TimerQueueTimer
    Public Threshold As Integer = 20
    Public Interval As Integer = 50

    Delegate Sub InvalidateHandler(invalidate As Boolean)
    Private subscribers As List(Of InvalidateHandler)

    Sub New()
        QueueTimer = New Timers.TimerQueueTimer()
        subscribers = New List(Of InvalidateHandler)
    End Sub

    Private Sub OnTick(parameter As IntPtr, timerOrWaitFired As Boolean)
        ' With defaults (Interval 50, Threshold 20), the first tick sees elapsed 0 and passes
        ' false, and each later tick sees 50 and passes true.
        invalidatePending = elapsed >= Threshold
        If invalidatePending Then
            elapsed = 0
        End If
        SyncLock subscribers
            ' Loops over a copy, so a handler may subscribe or unsubscribe during the tick.
            For Each subscriber As InvalidateHandler In subscribers.ToArray()
                subscriber.Invoke(invalidatePending)
            Next
        End SyncLock
        elapsed += Interval
    End Sub

    Private Sub RefreshTimer()
        If subscribers.Count = 0 Then
            QueueTimer.Stop()
        Else
            ' Start does nothing while the timer already exists, so an Interval change takes
            ' effect only after the timer has stopped.
            QueueTimer.Start(0, CUInt(Interval), AddressOf OnTick)
        End If
    End Sub

    Public Sub Subscribe(e As InvalidateHandler)
        SyncLock subscribers
            If subscribers.Contains(e) Then Return
            subscribers.Add(e)
            RefreshTimer()
        End SyncLock
    End Sub

    Public Sub Unsubscribe(e As InvalidateHandler)
        SyncLock subscribers
            If Not subscribers.Contains(e) Then Return
            subscribers.Remove(e)
            RefreshTimer()
        End SyncLock
    End Sub
End Module
End Namespace
