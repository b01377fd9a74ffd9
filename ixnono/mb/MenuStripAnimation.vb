Namespace mb
    ''' <summary>
    ''' Fades in the drop-down menus of a form's controls as they open: with Uan on, the menus
    ''' themselves (a control's ContextMenuStrip, a MenuStrip's menus); with UseN on, their
    ''' sub-menus.
    ''' </summary>
    Public Class MenuStripAnimation
        Public Property Uan As Boolean
        Public Property UseN As Boolean

        Public Sub New(form As Form)
            ' Only controls already on the form are hooked, so menus or controls added after
            ' construction get no fade.
            HookControls(form.Controls)
        End Sub

        Private Sub HookControls(controls As Control.ControlCollection)
            For Each c As Control In controls
                If c.ContextMenuStrip IsNot Nothing Then Hook(c.ContextMenuStrip, False)
                If TypeOf c Is MenuStrip Then
                    For Each item As ToolStripItem In CType(c, MenuStrip).Items
                        If TypeOf item Is ToolStripMenuItem Then Hook(CType(item, ToolStripMenuItem).DropDown, False)
                    Next
                End If
                ' Recursing into each child's controls finds menus held inside panels and other
                ' containers.
                HookControls(c.Controls)
            Next
        End Sub

        Private Sub Hook(menu As ToolStripDropDown, isSub As Boolean)
            ' The flag is read on every Opening, not at hook time, so changing Uan or UseN later
            ' takes effect on the next open.
            AddHandler menu.Opening, Sub()
                                         If If(isSub, UseN, Uan) Then FadeIn(menu)
                                     End Sub
            For Each item As ToolStripItem In menu.Items
                Dim menuItem As ToolStripMenuItem = TryCast(item, ToolStripMenuItem)
                ' Only items that already have drop-down items are hooked, recursively, as
                ' sub-menus.
                If menuItem IsNot Nothing AndAlso menuItem.HasDropDownItems Then Hook(menuItem.DropDown, True)
            Next
        End Sub

        Private Shared Sub FadeIn(menu As ToolStripDropDown)
            ' Each tick raises opacity by 0.2 from 0, so the menu is fully shown after five ticks,
            ' about 75 ms.
            Dim timer As New Timer With {.Interval = 15}
            menu.Opacity = 0
            AddHandler timer.Tick, Sub()
                                       ' Capping at 1 makes the test below reach its limit, so the
                                       ' timer is disposed.
                                       menu.Opacity = Math.Min(1, menu.Opacity + 0.2)
                                       If menu.Opacity >= 1 Then timer.Dispose()
                                   End Sub
            timer.Start()
        End Sub
    End Class
End Namespace
