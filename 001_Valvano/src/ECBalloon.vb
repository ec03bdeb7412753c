' Shows a floating balloon beside the mouse pointer while it moves over registered controls,
' holding either an image or a snapshot of a user control. SetBalloon records each control with
' its content and hooks its mouse events. The first MouseMove builds a frmBalloon, sizes it for
' the content, places it beside the cursor and starts the timer to fade it in, and later moves
' only reposition it. Leaving, clicking, double-clicking or HideBalloon clear mblnShown and
' restart the same timer, which then fades the form out and disposes it. The Paint handler draws a
' rounded or square outline with a tail on the edge facing the cursor, using mblnDown and mblnLeft
' set during placement.
Imports System.Collections.Generic


Public Class ECBalloon
    ''' <summary>
    ''' WithEvents lets the Handles clause on mfrmBalloon_Paint follow this field, so each newly
    ''' created balloon form is painted by this class without an AddHandler call; the field is
    ''' Nothing when no balloon exists.
    ''' </summary>
    Private WithEvents mfrmBalloon As Form

    ''' <summary>
    ''' One timer drives both fade-in and fade-out, and the direction is read from mblnShown at each
    ''' tick.
    ''' </summary>
    Private mtmrTimer As Timer
    Private mimgCurrImage As Image
    ''' <summary>
    ''' True from the first MouseMove until a leave, click, double-click or HideBalloon.
    ''' </summary>
    Private mblnShown As Boolean = False
    ''' <summary>
    ''' Set when the balloon sits below the cursor, so the tail is drawn on its top edge.
    ''' </summary>
    Private mblnDown As Boolean = False
    ''' <summary>
    ''' Set when the balloon sits left of the cursor, so the tail is drawn near its right end
    ''' instead of its left.
    ''' </summary>
    Private mblnLeft As Boolean = False

    ''' <summary>
    ''' Content of the balloon now shown, copied from the matching entry when the form is created so
    ''' painting need not search the list.
    ''' </summary>
    Private mctlCurrUserCtrl As UserControl = Nothing

    ''' <summary>
    ''' One entry per linked control, because SetBalloon updates an existing entry instead of adding
    ''' a second one, so handlers are attached once per control.
    ''' </summary>
    Private mlstCtrls As New List(Of clsCtrlItem)

    Private meBackColor As System.Drawing.Color = Color.White

    Public Property BackColor() As Color
        Get
            Return meBackColor
        End Get
        Set(value As Color)
            meBackColor = value
        End Set
    End Property

    ''' <summary>
    ''' Pairs a hovered control with its balloon content; when both UserCtrl and Image are set,
    ''' sizing and painting use UserCtrl.
    ''' </summary>
    Private Class clsCtrlItem
        Private mctlLinkedCtrl As Control = Nothing
        Private mctlUserCtrl As UserControl = Nothing
        Private mimgImage As Image = Nothing

        Public Property LinkedCtrl As Control
            Get
                Return mctlLinkedCtrl
            End Get
            Set(value As Control)
                mctlLinkedCtrl = value
            End Set
        End Property

        Public Property UserCtrl As UserControl
            Get
                Return mctlUserCtrl
            End Get
            Set(value As UserControl)
                mctlUserCtrl = value
            End Set
        End Property

        Public Property Image As Image
            Get
                Return mimgImage
            End Get
            Set(value As Image)
                mimgImage = value
            End Set
        End Property
    End Class

    Public Sub New()
        mlstCtrls.Clear()

        mtmrTimer = New Timer()
        ' Tick interval in milliseconds, taking the constant's value of 20.
        mtmrTimer.Interval = LATO_RECT_PUNTA
        mtmrTimer.Enabled = False

        AddHandler mtmrTimer.Tick, AddressOf mtmrTimer_Tick
    End Sub

    Private Sub mtmrTimer_Tick(sender As [Object], e As EventArgs)
        If mblnShown Then
            If mfrmBalloon IsNot Nothing Then
                ' Fade-in starts from the 0.1 opacity set by frmBalloon and adds 0.1 per tick, so
                ' full opacity takes about nine 20 ms ticks.
                If mfrmBalloon.Opacity >= 1 Then
                    mtmrTimer.[Stop]()
                Else
                    mfrmBalloon.Opacity += 0.1
                End If
            End If
        Else
            If mfrmBalloon IsNot Nothing Then
                If mfrmBalloon.Opacity <= 0 Then
                    mtmrTimer.[Stop]()
                    mfrmBalloon.Close()
                    mfrmBalloon.Dispose()
                    mfrmBalloon = Nothing
                Else
                    ' Fade-out steps twice as fast, reaching 0 from 1 after about five ticks; the
                    ' form is then closed, disposed and the field cleared so the next MouseMove
                    ' builds a fresh one.
                    mfrmBalloon.Opacity -= 0.2
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates the balloon on the first move after it was hidden and repositions it on every move,
    ''' 5 px from the cursor on both axes.
    ''' </summary>
    Private Sub LinkedCtrl_MouseMove(sender As [Object], e As MouseEventArgs)
        Dim pnt As Point = DirectCast(sender, Control).PointToScreen(e.Location)

        Dim blnChanged As Boolean = False

        ' A balloon still fading out has mblnShown False, so it is stopped and thrown away at once
        ' rather than faded back in.
        If Not mblnShown Then
            If mfrmBalloon IsNot Nothing Then
                mtmrTimer.[Stop]()

                mfrmBalloon.Close()
                mfrmBalloon.Dispose()
                mfrmBalloon = Nothing
            End If

            mfrmBalloon = New frmBalloon()

            mfrmBalloon.BackColor = BackColor

            For Each cItem In mlstCtrls
                If cItem.LinkedCtrl Is sender Then
                    mimgCurrImage = cItem.Image
                    mctlCurrUserCtrl = cItem.UserCtrl
                    If mctlCurrUserCtrl IsNot Nothing Then
                        ' Width adds IMG_MARGIN and height adds 52, which is two 20 px
                        ' LATO_RECT_PUNTA strips for the tail plus 12; for example a 200x100
                        ' control gives a 212x152 form.
                        mfrmBalloon.Size = Size.Add(mctlCurrUserCtrl.Size, New Size(IMG_MARGIN, 52))
                    Else
                        If mimgCurrImage IsNot Nothing Then
                            mfrmBalloon.Size = Size.Add(mimgCurrImage.Size, New Size(IMG_MARGIN, 52))
                        Else
                            ' With neither a control nor an image the form keeps its default size
                            ' and shows only the empty outline.
                            Exit For
                        End If
                    End If
                    Exit For
                End If
            Next
        End If

        ' Prefers placing the balloon above the cursor. Example: cursor at screen Y 30 with a 152
        ' px tall balloon gives 30 - 152 < 0, so it goes 5 px below at Y 35 and mblnDown becomes
        ' True.
        If (pnt.Y - mfrmBalloon.Height) > 0 Then
            pnt.Offset(0, -(mfrmBalloon.Height + 5))
            If mblnDown Then
                mblnDown = False
                blnChanged = True
            End If
        Else
            pnt.Offset(0, 5)
            If Not mblnDown Then
                mblnDown = True
                blnChanged = True
            End If
        End If

        ' Prefers the right side; if the form would cross the primary screen's right edge it is
        ' moved width + 5 px to the left of the cursor instead.
        If (pnt.X + mfrmBalloon.Width) < Screen.PrimaryScreen.Bounds.Width Then
            pnt.Offset(5, 0)
            If mblnLeft Then
                mblnLeft = False
                blnChanged = True
            End If
        Else
            pnt.Offset(-(mfrmBalloon.Width + 5), 0)
            If Not mblnLeft Then
                mblnLeft = True
                blnChanged = True
            End If
        End If

        ' The tail's edge depends on mblnDown and mblnLeft, so a side change forces a repaint,
        ' while a plain move needs none.
        If blnChanged Then
            mfrmBalloon.Invalidate()
        End If

        mfrmBalloon.Location = pnt

        ' Show comes after Location is set so the form appears at the cursor, and starting the
        ' timer with mblnShown True begins the fade-in.
        If Not mblnShown Then
            mfrmBalloon.Show()
            mblnShown = True
            mtmrTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Starts the fade-out; the form stays until the timer drops its opacity to zero.
    ''' </summary>
    Private Sub LinkedCtrl_MouseLeave(sender As [Object], e As EventArgs)
        If mblnShown Then
            mblnShown = False
            mtmrTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' A click hides the balloon the same way as leaving the control.
    ''' </summary>
    Private Sub LinkedCtrl_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        If mblnShown Then
            mblnShown = False
            mtmrTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' A double-click hides the balloon the same way as leaving the control.
    ''' </summary>
    Private Sub LinkedCtrl_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        If mblnShown Then
            mblnShown = False
            mtmrTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Height of the strips above and below the body reserved for the tail, and the width of the
    ''' tail's base.
    ''' </summary>
    Private Const LATO_RECT_PUNTA As Integer = 20
    ''' <summary>
    ''' Distance from each corner at which straight edges start, matching the 21 to 22 px arc boxes.
    ''' </summary>
    Private Const LATO_ARCO As Integer = 11
    ''' <summary>
    ''' Extra width added to the form around the content.
    ''' </summary>
    Private Const IMG_MARGIN As Integer = 12

    ''' <summary>
    ''' SquareBallon is read on every paint, so changing it affects the next repaint.
    ''' </summary>
    Private Sub mfrmBalloon_Paint(sender As Object, e As PaintEventArgs) Handles mfrmBalloon.Paint
        If SquareBallon Then
            drawSquareBallon(e)
        Else
            drawBallon(e)
        End If
    End Sub

    ''' <summary>
    ''' Builds one path in the order top edge, top-right arc, right edge, bottom-right arc, bottom
    ''' edge, bottom-left arc, left edge, top-left arc; the tail is spliced into the top edge when
    ''' mblnDown is set, else into the bottom edge.
    ''' </summary>
    Private Sub drawBallon(e As PaintEventArgs)
        Dim x As Integer
        Dim y As Integer
        Dim st_x As Integer
        Dim st_y As Integer
        Dim width As Integer
        Dim height As Integer
        Dim px0 As New Pen(Color.Black, 2)
        Dim rctForm As Rectangle = mfrmBalloon.ClientRectangle
        Dim rect As Rectangle = rctForm
        ' Shrinks 1 px on each side and 20 px top and bottom; those strips hold the tail, whose
        ' tip touches rctForm's top or bottom edge.
        rect.Inflate(-1, -LATO_RECT_PUNTA)

        ' Fuchsia is frmBalloon's TransparencyKey, so everything the path below does not cover
        ' becomes see-through.
        e.Graphics.FillRectangle(Brushes.Fuchsia, e.ClipRectangle)

        Dim dosi As New Drawing2D.GraphicsPath()

        If mblnDown Then
            ' Tail near the top-right corner. Example: rect.Left 1 and width 210 give a base from
            ' x 179 to 199 and a tip at x 210 on the form's top edge.
            If mblnLeft Then
                x = rect.Left + LATO_ARCO
                y = rect.Top
                st_x = rect.Left + rect.Width - 1 - LATO_ARCO - LATO_RECT_PUNTA
                st_y = rect.Top

                dosi.AddLine(x, y, st_x, st_y)


                x = rect.Left + rect.Width - 1 - LATO_ARCO - LATO_RECT_PUNTA
                y = rect.Top
                st_x = rect.Left + rect.Width - 1
                st_y = rctForm.Top

                dosi.AddLine(x, y, st_x, st_y)

                x = rect.Left + rect.Width - 1
                y = rctForm.Top
                st_x = rect.Left + rect.Width - 1 - LATO_ARCO
                st_y = rect.Top

                dosi.AddLine(x, y, st_x, st_y)
            Else
                ' Tail near the top-left corner: tip at rect.Left, base from LATO_ARCO to
                ' LATO_ARCO + LATO_RECT_PUNTA along the top edge.
                x = rect.Left + LATO_ARCO
                y = rect.Top
                st_x = rect.Left
                st_y = rctForm.Top

                dosi.AddLine(x, y, st_x, st_y)

                x = rect.Left
                y = rctForm.Top
                st_x = rect.Left + LATO_ARCO + LATO_RECT_PUNTA
                st_y = rect.Top

                dosi.AddLine(x, y, st_x, st_y)

                x = rect.Left + LATO_ARCO + LATO_RECT_PUNTA
                y = rect.Top
                st_x = rect.Left + rect.Width - 1 - LATO_ARCO
                st_y = rect.Top

                dosi.AddLine(x, y, st_x, st_y)
            End If
        Else
            ' Balloon above the cursor: plain top edge between the two corner arcs.
            x = rect.Left + LATO_ARCO
            y = rect.Top
            st_x = rect.Left + rect.Width - 1 - LATO_ARCO
            st_y = rect.Top

            dosi.AddLine(x, y, st_x, st_y)
        End If

        x = rect.Left + rect.Width - 22
        y = rect.Top
        width = 21
        height = 21

        ' GDI+ angles are in degrees, clockwise from the x axis, so a start of -90 with a sweep of
        ' 90 is the top-right quarter.
        dosi.AddArc(x, y, width, height, -90, 90)

        x = rect.Left + rect.Width - 1
        y = rect.Top + LATO_ARCO
        st_x = rect.Left + rect.Width - 1
        st_y = rect.Top + rect.Height - 1 - LATO_ARCO

        dosi.AddLine(x, y, st_x, st_y)


        x = rect.Left + rect.Width - 22
        y = rect.Top + rect.Height - 1 - 22
        width = 21
        height = 22

        dosi.AddArc(x, y, width, height, 0, 90)

        ' The bottom edge gets the tail only when the balloon is above the cursor, mirroring the
        ' choice for the top edge.
        If mblnDown Then
            x = rect.Left + LATO_ARCO
            y = rect.Top + rect.Height - 1
            st_x = rect.Left + rect.Width - 1 - LATO_ARCO
            st_y = rect.Top + rect.Height - 1

            dosi.AddLine(x, y, st_x, st_y)
        Else
            If mblnLeft Then
                x = rect.Left + rect.Width - 1 - LATO_ARCO
                y = rect.Top + rect.Height - 1
                st_x = rect.Left + rect.Width - 1
                st_y = rctForm.Top + rctForm.Height - 1

                dosi.AddLine(x, y, st_x, st_y)

                x = rect.Left + rect.Width - 1
                y = rctForm.Top + rctForm.Height - 1
                st_x = rect.Left + rect.Width - 1 - LATO_ARCO - LATO_RECT_PUNTA
                st_y = rect.Top + rect.Height - 1

                dosi.AddLine(x, y, st_x, st_y)

                x = rect.Left + LATO_ARCO
                y = rect.Top + rect.Height - 1
                st_x = rect.Left + rect.Width - 1 - LATO_ARCO - LATO_RECT_PUNTA
                st_y = rect.Top + rect.Height - 1

                dosi.AddLine(x, y, st_x, st_y)
            Else
                x = rect.Left + LATO_ARCO + LATO_RECT_PUNTA
                y = rect.Top + rect.Height - 1
                st_x = rect.Left + rect.Width - 1 - LATO_ARCO
                st_y = rect.Top + rect.Height - 1

                dosi.AddLine(x, y, st_x, st_y)


                x = rect.Left + LATO_ARCO + LATO_RECT_PUNTA
                y = rect.Top + rect.Height - 1
                st_x = rect.Left
                st_y = rctForm.Top + rctForm.Height - 1

                dosi.AddLine(x, y, st_x, st_y)

                x = rect.Left
                y = rctForm.Top + rctForm.Height - 1
                st_x = rect.Left + LATO_ARCO
                st_y = rect.Top + rect.Height - 1

                dosi.AddLine(x, y, st_x, st_y)
            End If

        End If
        ' Bottom-left arc, left edge and top-left arc close the outline back to its starting
        ' corner.
        x = rect.Left
        y = rect.Top + rect.Height - 1 - 22
        width = 21
        height = 22

        dosi.AddArc(x, y, width, height, 90, 90)

        x = rect.Left
        y = rect.Top + LATO_ARCO
        st_x = rect.Left
        st_y = rect.Top + rect.Height - 1 - LATO_ARCO

        dosi.AddLine(x, y, st_x, st_y)

        x = rect.Left
        y = rect.Top
        width = 21
        height = 22

        dosi.AddArc(x, y, width, height, 180, 90)

        ' The fill follows the outline, with a BackColor brush that Using disposes.
        e.Graphics.DrawPath(px0, dosi)
        Using brsBack As New SolidBrush(BackColor)
            e.Graphics.FillPath(brsBack, dosi)
        End Using
        px0.Dispose()
        dosi.Dispose()

        ' Images are drawn as they are; a user control is rendered with DrawToBitmap into a
        ' temporary bitmap on each paint, so the balloon shows a still snapshot of it, 6 px inside
        ' rect.
        If mctlCurrUserCtrl Is Nothing AndAlso mimgCurrImage IsNot Nothing Then
            e.Graphics.DrawImage(mimgCurrImage, rect.Left + 6, rect.Top + 6)
        ElseIf mctlCurrUserCtrl IsNot Nothing Then
            Dim bmp As Bitmap
            Dim rctTemp As Rectangle

            bmp = New Bitmap(mctlCurrUserCtrl.Width, mctlCurrUserCtrl.Height)
            rctTemp = New Rectangle(0, 0, mctlCurrUserCtrl.Width, mctlCurrUserCtrl.Height)

            mctlCurrUserCtrl.DrawToBitmap(bmp, rctTemp)

            e.Graphics.DrawImage(bmp, rect.Left + 6, rect.Top + 6)
            bmp.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Same layout as drawBallon with sharp corners: a polyline that starts and ends at rect's
    ''' top-left, with the three tail points inserted into the top or bottom edge.
    ''' </summary>
    Private Sub drawSquareBallon(e As PaintEventArgs)
        Dim rctForm As Rectangle = mfrmBalloon.ClientRectangle
        Dim rect As Rectangle = rctForm
        rect.Inflate(-1, -LATO_RECT_PUNTA)
        Dim ptList As New List(Of Point)

        ptList.Add(New Point(rect.Left, rect.Top))

        If mblnDown Then
            If mblnLeft Then
                ptList.Add(New Point(rect.Left + rect.Width - 1 - LATO_ARCO - LATO_RECT_PUNTA, rect.Top))
                ptList.Add(New Point(rect.Left + rect.Width - 1, rctForm.Top))
                ptList.Add(New Point(rect.Left + rect.Width - 1 - LATO_ARCO, rect.Top))
            Else
                ptList.Add(New Point(rect.Left + LATO_ARCO, rect.Top))
                ptList.Add(New Point(rect.Left, rctForm.Top))
                ptList.Add(New Point(rect.Left + LATO_ARCO + LATO_RECT_PUNTA, rect.Top))
            End If
        End If

        ptList.Add(New Point(rect.Left + rect.Width - 1, rect.Top))
        ptList.Add(New Point(rect.Left + rect.Width - 1, rect.Top + rect.Height - 1))
        If Not mblnDown Then
            If mblnLeft Then
                ptList.Add(New Point(rect.Left + rect.Width - 1 - LATO_ARCO, rect.Top + rect.Height - 1))
                ptList.Add(New Point(rect.Left + rect.Width - 1, rctForm.Top + rctForm.Height - 1))
                ptList.Add(New Point(rect.Left + rect.Width - 1 - LATO_ARCO - LATO_RECT_PUNTA, rect.Top + rect.Height - 1))
            Else
                ptList.Add(New Point(rect.Left + LATO_ARCO + LATO_RECT_PUNTA, rect.Top + rect.Height - 1))
                ptList.Add(New Point(rect.Left, rctForm.Top + rctForm.Height - 1))
                ptList.Add(New Point(rect.Left + LATO_ARCO, rect.Top + rect.Height - 1))
            End If
        End If

        ptList.Add(New Point(rect.Left, rect.Top + rect.Height - 1))
        ptList.Add(New Point(rect.Left, rect.Top))

        Dim gpr As New Drawing2D.GraphicsPath()

        gpr.AddLines(ptList.ToArray)

        Dim px0 As New Pen(Color.Black, 2)
        ' Fuchsia marks everything outside the polygon as transparent on the form.
        e.Graphics.FillRectangle(Brushes.Fuchsia, e.ClipRectangle)

        e.Graphics.DrawPath(px0, gpr)
        Using brsBack As New SolidBrush(BackColor)
            e.Graphics.FillPath(brsBack, gpr)
        End Using
        px0.Dispose()
        gpr.Dispose()

        If mctlCurrUserCtrl Is Nothing AndAlso mimgCurrImage IsNot Nothing Then
            e.Graphics.DrawImage(mimgCurrImage, rect.Left + 6, rect.Top + 6)
        ElseIf mctlCurrUserCtrl IsNot Nothing Then
            Dim bmp As Bitmap
            Dim rctTemp As Rectangle

            bmp = New Bitmap(mctlCurrUserCtrl.Width, mctlCurrUserCtrl.Height)
            rctTemp = New Rectangle(0, 0, mctlCurrUserCtrl.Width, mctlCurrUserCtrl.Height)

            mctlCurrUserCtrl.DrawToBitmap(bmp, rctTemp)

            e.Graphics.DrawImage(bmp, rect.Left + 6, rect.Top + 6)
            bmp.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Registers or updates a control whose balloon shows a user control; for a control already in
    ''' the list only UserCtrl changes, any Image stays, and no handlers are added again.
    ''' </summary>
    Public Sub SetBalloon(vctlLinkedCtrl As Control, vctlUserCtrl As UserControl)
        Dim nCtrlItem As clsCtrlItem

        For Each cItem In mlstCtrls
            If cItem.LinkedCtrl Is vctlLinkedCtrl Then
                cItem.UserCtrl = vctlUserCtrl
                Exit Sub
            End If
        Next

        nCtrlItem = New clsCtrlItem()

        nCtrlItem.LinkedCtrl = vctlLinkedCtrl
        ' All four events go to shared handlers, and the sender picks the list entry to show.
        AddHandler nCtrlItem.LinkedCtrl.MouseMove, AddressOf LinkedCtrl_MouseMove
        AddHandler nCtrlItem.LinkedCtrl.MouseLeave, AddressOf LinkedCtrl_MouseLeave
        AddHandler nCtrlItem.LinkedCtrl.MouseClick, AddressOf LinkedCtrl_MouseClick
        AddHandler nCtrlItem.LinkedCtrl.MouseDoubleClick, AddressOf LinkedCtrl_MouseDoubleClick

        nCtrlItem.UserCtrl = vctlUserCtrl

        mlstCtrls.Add(nCtrlItem)
    End Sub

    ''' <summary>
    ''' Image form of SetBalloon; an existing entry keeps its UserCtrl, which still takes precedence
    ''' over the new image.
    ''' </summary>
    Public Sub SetBalloon(vctlLinkedCtrl As Control, vimgImage As Image)
        Dim nCtrlItem As clsCtrlItem

        For Each cItem In mlstCtrls
            If cItem.LinkedCtrl Is vctlLinkedCtrl Then
                cItem.Image = vimgImage
                Exit Sub
            End If
        Next

        nCtrlItem = New clsCtrlItem()

        nCtrlItem.LinkedCtrl = vctlLinkedCtrl
        AddHandler nCtrlItem.LinkedCtrl.MouseMove, AddressOf LinkedCtrl_MouseMove
        AddHandler nCtrlItem.LinkedCtrl.MouseLeave, AddressOf LinkedCtrl_MouseLeave
        AddHandler nCtrlItem.LinkedCtrl.MouseClick, AddressOf LinkedCtrl_MouseClick
        AddHandler nCtrlItem.LinkedCtrl.MouseDoubleClick, AddressOf LinkedCtrl_MouseDoubleClick

        nCtrlItem.Image = vimgImage

        mlstCtrls.Add(nCtrlItem)
    End Sub

    ''' <summary>
    ''' Detaches every handler before clearing the list, so the linked controls stop raising
    ''' balloons, then fades out any visible one.
    ''' </summary>
    Public Sub RemoveAllBalloons()
        For Each cItem In mlstCtrls
            RemoveHandler cItem.LinkedCtrl.MouseMove, AddressOf LinkedCtrl_MouseMove
            RemoveHandler cItem.LinkedCtrl.MouseLeave, AddressOf LinkedCtrl_MouseLeave
            RemoveHandler cItem.LinkedCtrl.MouseClick, AddressOf LinkedCtrl_MouseClick
            RemoveHandler cItem.LinkedCtrl.MouseDoubleClick, AddressOf LinkedCtrl_MouseDoubleClick
        Next

        mlstCtrls.Clear()
        HideBalloon()
    End Sub

    ''' <summary>
    ''' Only starts the fade-out, and the timer disposes the form later; when nothing is shown this
    ''' does nothing.
    ''' </summary>
    Public Sub HideBalloon()
        If mblnShown Then
            mblnShown = False
            mtmrTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Makes the Paint handler use drawSquareBallon instead of drawBallon.
    ''' </summary>
    Public Property SquareBallon() As Boolean = False
End Class
