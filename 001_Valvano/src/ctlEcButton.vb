''' <summary>
''' Owner-drawn image button that paints a frame resource plus an optional icon, with two modes. In
''' push mode, pressing sinks the frame, and releasing over the control raises Click. In
''' CheckOnClick mode, releasing toggles Checked, which raises CheckedChanged and never Click. A
''' private pressed flag decides which frame and icon are drawn, and the Checked setter keeps it
''' equal to the checked value, so a checked toggle stays drawn sunken.
''' </summary>
<System.ComponentModel.DefaultEvent("Click")> _
Public Class ctlEcButton
    Event CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
    Event Click(ByVal sender As Object, ByVal e As EventArgs)

    Private mimgImagePressed As Image = Nothing
    Private mimgImage As Image = Nothing
    Private mblnChecked As Boolean = False
    Private mblnCheckOnClick As Boolean = False
    Private mblnPressed As Boolean = False

    <System.ComponentModel.Description("Immagine pulsante premuto (deve essere 16x16)"), System.ComponentModel.Category("EcButton")> _
    Public Property ImagePressed() As Image
        Get
            Return mimgImagePressed
        End Get
        Set(ByVal value As Image)
            mimgImagePressed = value
            ' The pressed image is shown only while pressed, so only then is a repaint needed.
            If mblnPressed Then Invalidate()
        End Set
    End Property

    <System.ComponentModel.Description("Immagine pulsante (deve essere 16x16)"), System.ComponentModel.Category("EcButton")> _
    Public Property Image() As Image
        Get
            Return mimgImage
        End Get
        Set(ByVal value As Image)
            mimgImage = value
            ' The normal image shows when not pressed, and also while pressed when there is no
            ' pressed image to use instead.
            If Not (mblnPressed) OrElse mimgImagePressed Is Nothing Then Invalidate()
        End Set
    End Property

    <System.ComponentModel.Description("Indica se il pulsante è o meno premuto"), System.ComponentModel.Category("EcButton")> _
    Public Property Checked() As Boolean
        Get
            Return mblnChecked
        End Get
        Set(ByVal value As Boolean)
            If value <> mblnChecked Then
                mblnChecked = value
                mblnPressed = value
                Invalidate()

                RaiseEvent CheckedChanged(Me, New EventArgs())
            End If
        End Set
    End Property
    <System.ComponentModel.Description("Indica se il pulsante deve essere attivato/disattivato quando si fa click su di esso"), System.ComponentModel.Category("EcButton")> _
    Public Property CheckOnClick() As Boolean
        Get
            Return mblnCheckOnClick
        End Get
        Set(ByVal value As Boolean)
            mblnCheckOnClick = value
        End Set
    End Property

    Private Sub uecButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        ' Repaints only on the transition; a checked toggle is already pressed and needs no
        ' repaint.
        If Not mblnPressed Then
            mblnPressed = True
            Invalidate()
        End If
    End Sub

    Private Sub uecButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        If CheckOnClick Then
            ' Trace: on an unchecked button, a press sets pressed, and releasing inside makes
            ' Checked True while pressed stays True. The next press changes nothing, and releasing
            ' inside sets Checked False, which clears pressed. Releasing outside leaves a checked
            ' button sunken but pops an unchecked one back up.
            If ClientRectangle.Contains(e.Location) Then
                Checked = Not (Checked)
            Else
                If Not (Checked) Then
                    mblnPressed = False
                    Invalidate()
                End If
            End If
        Else
            mblnPressed = False
            Invalidate()

            ' Releasing outside the control cancels the click, though the frame still pops up.
            If ClientRectangle.Contains(e.Location) Then
                RaiseEvent Click(Me, New EventArgs())
            End If
        End If
    End Sub

    Private Sub uecButton_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Try
            Dim imgBack As Image = Nothing
            Dim imgFront As Image = Nothing
            If mblnPressed Then
                imgBack = My.Resources.CornicePulsanteGiu20
                If ImagePressed IsNot Nothing Then
                    imgFront = ImagePressed
                ElseIf Image IsNot Nothing Then
                    imgFront = Image
                End If
            Else
                imgBack = My.Resources.CornicePulsanteSu20
                If Image IsNot Nothing Then
                    imgFront = Image
                End If
            End If

            ' Disabled buttons are drawn from gray copies. The gray frame replaces the resource
            ' image, which is disposed at once.
            If Not (Enabled) Then
                Dim imgResource As Image = imgBack
                imgBack = EcBase.CreateGrayscaledBitmap(imgResource)
                imgResource.Dispose()
                If imgFront IsNot Nothing Then
                    imgFront = EcBase.CreateGrayscaledBitmap(imgFront)
                End If
            End If

            e.Graphics.DrawImage(imgBack, 0, 0)
            If imgFront IsNot Nothing Then
                e.Graphics.DrawImage(imgFront, 2, 2)
            End If
            imgBack.Dispose()
            ' Only the gray copy is disposed. When the button is enabled, imgFront is the caller's
            ' Image or ImagePressed and must stay usable for later paints.
            If Not (Enabled) AndAlso imgFront IsNot Nothing Then
                imgFront.Dispose()
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
