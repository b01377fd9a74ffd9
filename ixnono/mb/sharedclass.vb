Namespace mb
    ''' <summary>
    ''' The shell's taskbar progress flags (TBPFLAG).
    ''' </summary>
    Public Enum TaskBarState
        NoProgress = 0
        Indeterminate = 1
        Normal = 2
        ErrorState = 4
        Paused = 8
    End Enum

    Public Module sharedclass
        ''' <summary>
        ''' A message box with the instruction as its first line and the text under it; returns
        ''' the button pressed.
        ''' </summary>
        Public Function msgboxex(instruction As String, text As String, caption As String, Optional icon As MessageBoxIcon = MessageBoxIcon.None, Optional buttons As MessageBoxButtons = MessageBoxButtons.OK) As DialogResult
            Return MessageBox.Show(instruction & vbCrLf & vbCrLf & text, caption, buttons, icon)
        End Function

        Private taskbar As ShellTaskbar.TaskbarList

        ''' <summary>
        ''' The shell's taskbar list, made and initialised on first use.
        ''' </summary>
        Private Function TaskbarList() As ShellTaskbar.TaskbarList
            If taskbar Is Nothing Then
                taskbar = New ShellTaskbar.TaskbarList()
                taskbar.HrInit()
            End If
            Return taskbar
        End Function

        ''' <summary>
        ''' Shows the state on the form's taskbar button.
        ''' </summary>
        Public Sub SetTaskProgressStare(form As Form, state As TaskBarState)
            TaskbarList().SetProgressState(form.Handle, state)
        End Sub

        ''' <summary>
        ''' Shows value out of maximum on the form's taskbar button.
        ''' </summary>
        Public Sub SetTaskProgressValue(form As Form, value As ULong, maximum As ULong)
            TaskbarList().SetProgressValue(form.Handle, value, maximum)
        End Sub
    End Module
End Namespace
