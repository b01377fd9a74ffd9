Namespace mb
    ''' <summary>
    ''' A Button that, with SplitButton on, has a drop-down arrow part at its right edge. With
    ''' UseContextMenuStripinSplitButton on, a click on that part opens the ContextMenuStrip under
    ''' the button instead of raising Click.
    ''' </summary>
    Public Class buttonex
        Inherits Button

        Const SplitWidth As Integer = 20

        Public Property SplitButton As Boolean
        Public Property UseContextMenuStripinSplitButton As Boolean

        ''' <summary>
        ''' True only while the mouse button is released over the arrow part, when the click is
        ''' raised.
        ''' </summary>
        Private clickInSplit As Boolean

        Private ReadOnly Property SplitPart As Rectangle
            Get
                Return New Rectangle(Width - SplitWidth, 0, SplitWidth, Height)
            End Get
        End Property

        Protected Overrides Sub OnMouseUp(mevent As MouseEventArgs)
            clickInSplit = SplitButton AndAlso SplitPart.Contains(mevent.Location)
            MyBase.OnMouseUp(mevent)
            clickInSplit = False
        End Sub

        Protected Overrides Sub OnClick(e As EventArgs)
            If clickInSplit AndAlso UseContextMenuStripinSplitButton AndAlso ContextMenuStrip IsNot Nothing Then
                ContextMenuStrip.Show(Me, 0, Height)
            Else
                MyBase.OnClick(e)
            End If
        End Sub

        Protected Overrides Sub OnPaint(pevent As PaintEventArgs)
            MyBase.OnPaint(pevent)
            If SplitButton Then
                Dim part As Rectangle = SplitPart
                Dim x As Integer = part.Left + part.Width \ 2
                Dim y As Integer = part.Top + part.Height \ 2
                pevent.Graphics.DrawLine(SystemPens.ControlDark, part.Left, part.Top + 4, part.Left, part.Bottom - 5)
                pevent.Graphics.FillPolygon(SystemBrushes.ControlText, {New Point(x - 4, y - 2), New Point(x + 5, y - 2), New Point(x, y + 3)})
            End If
        End Sub
    End Class
End Namespace
