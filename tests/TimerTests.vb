''' <summary>
''' Tests the queue timer and the tick scheduler by polling state that callbacks change, using
''' WaitFor, which sleeps in 10-ms steps until a condition holds or 3 seconds pass and never fails
''' by itself, so each test asserts afterwards.
''' </summary>
Public Class TimerTests
    Friend Shared Sub WaitFor(ByVal done As Func(Of Boolean))
        Dim watch As Stopwatch = Stopwatch.StartNew()
        While Not done() AndAlso watch.ElapsedMilliseconds < 3000
            Threading.Thread.Sleep(10)
        End While
    End Sub

    <Fact>
    Public Sub QueueTimerCallsBackUntilStopped()
        Dim calls As Integer
        Dim others As Integer
        Using timer As New Timers.TimerQueueTimer()
            ' Interlocked keeps the count exact if callbacks overlap.
            timer.Start(0, 20, Sub(parameter, fired) Threading.Interlocked.Increment(calls))
            ' This second Start is expected to be ignored while the first timer exists, so others
            ' stays 0.
            timer.Start(0, 20, Sub(parameter, fired) Threading.Interlocked.Increment(others))
            Assert.True(timer.GetCreated())
            WaitFor(Function() calls >= 3)
            Assert.True(calls >= 3)
            Assert.Equal(0, others)

            timer.Stop()
            Assert.False(timer.GetCreated())
            Dim stoppedAt As Integer = calls
            Threading.Thread.Sleep(100)
            Assert.Equal(stoppedAt, calls)
        End Using
    End Sub

    <Fact>
    Public Sub SchedulerTicksItsSubscribersUntilTheLastLeaves()
        Dim seen As New List(Of Boolean)
        Dim handler As Scheduling.TickScheduler.InvalidateHandler = Sub(invalidate)
                                                                        SyncLock seen
                                                                            seen.Add(invalidate)
                                                                        End SyncLock
                                                                    End Sub
        Scheduling.TickScheduler.Subscribe(handler)
        WaitFor(Function() seen.Count >= 3)
        Scheduling.TickScheduler.Unsubscribe(handler)

        Assert.False(Scheduling.TickScheduler.QueueTimer.GetCreated())
        ' The first tick is expected to pass False and the next two True.
        Assert.Equal(New Boolean() {False, True, True}, seen.Take(3))
        Dim stoppedAt As Integer = seen.Count
        ' Waiting 150 ms proves no further tick arrives once the last subscriber has left.
        Threading.Thread.Sleep(150)
        Assert.Equal(stoppedAt, seen.Count)

        ' A handler that leaves during a tick does not break the tick for the ones after it.
        Dim leaver As Scheduling.TickScheduler.InvalidateHandler = Nothing
        leaver = Sub(invalidate)
                     ' Unsubscribes itself from inside a tick once new ticks arrive, while
                     ' handler, subscribed after it, must keep receiving ticks.
                     If seen.Count > stoppedAt Then Scheduling.TickScheduler.Unsubscribe(leaver)
                 End Sub
        Scheduling.TickScheduler.Subscribe(leaver)
        Scheduling.TickScheduler.Subscribe(handler)
        WaitFor(Function() seen.Count >= stoppedAt + 3)
        Scheduling.TickScheduler.Unsubscribe(handler)
        Assert.True(seen.Count >= stoppedAt + 3)
        ' With both gone the shared timer is expected to be destroyed again.
        Assert.False(Scheduling.TickScheduler.QueueTimer.GetCreated())
    End Sub
End Class
