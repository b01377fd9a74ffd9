' Plain stand-in for the Windows shell's taskbar list (ITaskbarList3), a part of Windows that is
' not here (no COM under Mono). It draws nothing: it keeps each window's last progress state and
' value, keyed by the window's handle.
Public Class TaskbarList
    ''' <summary>The last TBPFLAG value set for each window.</summary>
    Public Shared ReadOnly States As New Dictionary(Of IntPtr, Integer)
    ''' <summary>The last completed and total values set for each window.</summary>
    Public Shared ReadOnly Values As New Dictionary(Of IntPtr, ULong())

    Public Sub HrInit()
    End Sub

    Public Sub SetProgressState(hwnd As IntPtr, tbpFlags As Integer)
        SyncLock States
            States(hwnd) = tbpFlags
        End SyncLock
    End Sub

    Public Sub SetProgressValue(hwnd As IntPtr, ullCompleted As ULong, ullTotal As ULong)
        SyncLock Values
            Values(hwnd) = {ullCompleted, ullTotal}
        End SyncLock
    End Sub
End Class
