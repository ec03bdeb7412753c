' Button whose face is drawn as a combo-box drop-down arrow by ComboBoxRenderer. mintStatus holds
' the state to draw. Enable changes, mouse enter, leave and down, and RePaint update it and then
' invalidate. When the renderer is unsupported, mouse and RePaint updates are skipped and only the
' base button paints.
Imports System.Windows.Forms.VisualStyles

Friend Class uecCmd
    Inherits Button

    Private mintStatus As ComboBoxState = ComboBoxState.Normal

    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        MyBase.OnEnabledChanged(e)
        ' Re-enabling always returns to Normal, even if the mouse is over the button.
        If Me.Enabled Then
            mintStatus = ComboBoxState.Normal
        Else
            mintStatus = ComboBoxState.Disabled
        End If
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        If ComboBoxRenderer.IsSupported Then
            ComboBoxRenderer.DrawDropDownButton(e.Graphics, Me.DisplayRectangle, mintStatus)
        End If
    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
        MyBase.OnMouseEnter(e)
        If ComboBoxRenderer.IsSupported Then
            If Me.Enabled Then
                mintStatus = ComboBoxState.Hot
            Else
                mintStatus = ComboBoxState.Disabled
            End If
            Me.Invalidate()
        End If
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        MyBase.OnMouseLeave(e)
        If ComboBoxRenderer.IsSupported Then
            If Me.Enabled Then
                mintStatus = ComboBoxState.Normal
            Else
                mintStatus = ComboBoxState.Disabled
            End If
            Me.Invalidate()
        End If
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        If ComboBoxRenderer.IsSupported Then
            ' With no mouse-up handling, Pressed lasts until a leave, an Enabled change or a
            ' RePaint call.
            If Me.Enabled Then
                mintStatus = ComboBoxState.Pressed
            Else
                mintStatus = ComboBoxState.Disabled
            End If
            Me.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Lets callers set any state directly; it is drawn on the next paint.
    ''' </summary>
    Public Sub RePaint(ByVal vintStatus As ComboBoxState)
        If ComboBoxRenderer.IsSupported Then
            mintStatus = vintStatus
            Me.Invalidate()
        End If
    End Sub
End Class
