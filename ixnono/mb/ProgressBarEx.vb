Namespace mb
    Public Enum BarState
        Normal
        Pausing
        Danger
    End Enum

    ''' <summary>
    ''' A ProgressBar that paints itself in the colour of its State: green, yellow or red, as
    ''' Windows shows a normal, paused and error bar.
    ''' </summary>
    Public Class ProgressBarEx
        Inherits ProgressBar

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
        End Sub

        Private m_State As BarState
        Public Property State As BarState
            Get
                Return m_State
            End Get
            Set(value As BarState)
                m_State = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Set by the designer; the bar draws the same either way.
        ''' </summary>
        Public Property UseHen As Boolean

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim color As Color = Color.FromArgb(6, 176, 37)
            If State = BarState.Pausing Then color = Color.FromArgb(218, 203, 38)
            If State = BarState.Danger Then color = Color.FromArgb(218, 38, 38)
            e.Graphics.Clear(SystemColors.Control)
            If Maximum > Minimum Then
                Dim done As Integer = CInt((ClientSize.Width - 2) * CLng(Value - Minimum) \ (Maximum - Minimum))
                Using brush As New SolidBrush(color)
                    e.Graphics.FillRectangle(brush, 1, 1, done, ClientSize.Height - 2)
                End Using
            End If
            ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
        End Sub
    End Class
End Namespace
