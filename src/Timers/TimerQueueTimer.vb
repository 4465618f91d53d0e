' Wraps one kernel32 timer-queue timer: Start creates a periodic timer on the default queue that
' calls a managed delegate, Stop deletes it, and Dispose calls Stop. The _created flag keeps at
' most one native timer per instance.
Imports System.Runtime.InteropServices

Namespace Timers
    Class TimerQueueTimer
        Implements IDisposable

        <DllImport("kernel32.dll", EntryPoint:="CreateTimerQueueTimer", SetLastError:=True)>
        Private Shared Function CreateTimerQueueTimer(ByRef phNewTimer As IntPtr, timerQueue As IntPtr, callback As TimerCallback, parameter As IntPtr, dueTime As UInteger, period As UInteger, flags As UInteger) As Boolean
        End Function

        <DllImport("kernel32.dll", EntryPoint:="DeleteTimerQueueTimer")>
        Private Shared Function DeleteTimerQueueTimer(timerQueue As IntPtr, timer As IntPtr, completionEvent As IntPtr) As Boolean
        End Function

        Private _created As Boolean
        Public Function GetCreated() As Boolean
            Return _created
        End Function

        Private _timerHandle As IntPtr

        Delegate Sub TimerCallback(lpParameter As IntPtr, timerOrWaitFired As Boolean)
        ''' <summary>
        ''' Kept in a field so the delegate stays reachable while native code holds a pointer to it.
        ''' </summary>
        Private _callback As TimerCallback

        Public Sub Start(dueTime As UInteger, period As UInteger, callback As TimerCallback)
            If _created Then Return

            _callback = callback
            ' Flags 0 runs the callback on a thread-pool worker thread, not on the caller's
            ' thread.
            Dim ok As Boolean = CreateTimerQueueTimer(_timerHandle, IntPtr.Zero, _callback, IntPtr.Zero, dueTime, period, 0)
            If Not ok Then
                ThrowError("Error starting timer.")
            End If

            _created = ok
        End Sub

        Public Sub [Stop]()
            If Not _created Then Return

            ' A null completion event makes deletion return without waiting for a running
            ' callback.
            Dim deleted As Boolean = DeleteTimerQueueTimer(IntPtr.Zero, _timerHandle, IntPtr.Zero)

            ' If deletion fails, the flag stays set, so Stop can be called again.
            _created = Not deleted
        End Sub

        Private Sub ThrowError(message As String)
            Throw New Exception(String.Format("TimerQueueTimer error: {0} ({1}).", message, Marshal.GetLastWin32Error()))
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            [Stop]()
        End Sub
    End Class
End Namespace
