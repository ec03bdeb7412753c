' Paints a fixed 20 by 20 push button into an offscreen bitmap, centres the assigned Image on it,
' then copies the result onto the control. The mouse overrides keep meState in step with hover and
' press. Each state change calls Invalidate, so OnPaint redraws with the new state.
Imports System
Imports System.ComponentModel.Design.Serialization
Imports System.CodeDom
Imports System.Windows.Forms
Imports System.Windows.Forms.VisualStyles

Friend Class ButtonCmd
    Inherits Button

    ''' <summary>
    ''' Stays true from mouse-down to mouse-up, so enter and leave events cannot replace the Pressed
    ''' look while the button is held.
    ''' </summary>
    Dim mblnPressed As Boolean = False
    Private meState As PushButtonState = PushButtonState.Normal

    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        MyBase.OnEnabledChanged(e)
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)

        ' The composed button is always 20 by 20 pixels at the top-left corner, whatever size the
        ' control is.
        Dim mImage As Image = New Bitmap(20, 20, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        ' Keeps the first bitmap so it can still be disposed after mImage is replaced by the
        ' grayscale copy.
        Dim mComposed As Image = mImage
        Dim g As Graphics = Graphics.FromImage(mImage)

        ButtonRenderer.DrawButton(g, New Rectangle(0, 0, 20, 20), meState)
        ' Below 13, a white frame is drawn with single white pixels just inside each corner.
        If CInt(EcBase.InstalledOS()) < 13 Then
            g.DrawRectangle(Pens.White, 0, 0, 19, 19)
            g.FillRectangle(Brushes.White, 1, 1, 1, 1)
            g.FillRectangle(Brushes.White, 18, 1, 1, 1)
            g.FillRectangle(Brushes.White, 18, 18, 1, 1)
            g.FillRectangle(Brushes.White, 1, 18, 1, 1)
        End If
        ' Centres on point 10,10. A 15-pixel width gives 7.5, which CInt rounds to 8, so x is 2.
        If Not (Me.Image Is Nothing) Then g.DrawImage(Me.Image, 10 - CInt(Me.Image.Width / 2), 10 - CInt(Me.Image.Height / 2), Me.Image.Width, Me.Image.Height)

        If Not Me.Enabled Then mImage = EcBase.CreateGrayscaledBitmap(mImage)

        e.Graphics.DrawImage(mImage, 0, 0)
        g.Dispose()
        mImage.Dispose()
        mComposed.Dispose()
    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
        MyBase.OnMouseEnter(e)
        ' Hover tracking runs only when ComboBoxRenderer reports support; otherwise the state is
        ' left unchanged.
        If Not System.Windows.Forms.ComboBoxRenderer.IsSupported Then Exit Sub
        If mblnPressed = True Then Exit Sub
        meState = PushButtonState.Hot
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        MyBase.OnMouseLeave(e)
        If Not System.Windows.Forms.ComboBoxRenderer.IsSupported Then Exit Sub
        If mblnPressed = True Then Exit Sub
        meState = PushButtonState.Normal
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        meState = PushButtonState.Pressed
        mblnPressed = True
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal mevent As MouseEventArgs)
        MyBase.OnMouseUp(mevent)
        If Me.ClientRectangle.Contains(mevent.X, mevent.Y) Then
            meState = System.Windows.Forms.VisualStyles.PushButtonState.Hot
        Else
            meState = System.Windows.Forms.VisualStyles.PushButtonState.Normal
        End If
        mblnPressed = False
        Me.Invalidate()
    End Sub
End Class
