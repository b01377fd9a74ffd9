Namespace mb
    ''' <summary>
    ''' A TextBox that shows CueBanner in grey while it is empty and not focused.
    ''' </summary>
    Public Class TextBoxEx
        Inherits TextBox

        Public Property CueBanner As String = ""

        Protected Overrides Sub WndProc(ByRef m As Message)
            MyBase.WndProc(m)
            ' WM_PAINT: the cue is drawn over the box once the box has painted itself.
            If m.Msg = &HF AndAlso Text = "" AndAlso Not Focused AndAlso CueBanner <> "" Then
                Using g As Graphics = CreateGraphics()
                    TextRenderer.DrawText(g, CueBanner, Font, ClientRectangle, SystemColors.GrayText, TextFormatFlags.TextBoxControl)
                End Using
            End If
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnLostFocus(e As EventArgs)
            MyBase.OnLostFocus(e)
            Invalidate()
        End Sub
    End Class
End Namespace
