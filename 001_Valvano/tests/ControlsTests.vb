Imports System.Reflection
Imports Valvano

' The library's own controls, driven through their protected input handlers (as the
' window would call them) and checked on their state, events and drawing.
Public Class ControlsTests

    Private Shared Function MouseAt(ByVal x As Integer, ByVal y As Integer) As MouseEventArgs
        Return New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)
    End Function

    Private Shared Function SameCorner(ByVal b1 As Bitmap, ByVal b2 As Bitmap) As Boolean
        For x As Integer = 2 To 10
            For y As Integer = 2 To 10
                If b1.GetPixel(x, y) <> b2.GetPixel(x, y) Then Return False
            Next
        Next
        Return True
    End Function

    Private Shared Function IsMesh(ByVal c As Color) As Boolean
        Return c.R = c.G AndAlso c.G = c.B AndAlso c.R <= 128
    End Function

    <Fact>
    Public Sub ButtonsAndTogglesRaiseTheirEvents()
        Dim btn As New ctlEcButton With {.Size = New Size(20, 20)}
        Dim intClicks, intChanges As Integer
        AddHandler btn.Click, Sub(s, e) intClicks += 1
        AddHandler btn.CheckedChanged, Sub(s, e) intChanges += 1
        CallPriv(btn, "OnMouseDown", MouseAt(5, 5)) : CallPriv(btn, "OnMouseUp", MouseAt(5, 5))
        CallPriv(btn, "OnMouseDown", MouseAt(5, 5)) : CallPriv(btn, "OnMouseUp", MouseAt(50, 5))
        Assert.Equal(1, intClicks)
        btn.CheckOnClick = True
        CallPriv(btn, "OnMouseDown", MouseAt(5, 5)) : CallPriv(btn, "OnMouseUp", MouseAt(5, 5))
        Assert.True(btn.Checked)
        btn.Checked = True
        Assert.Equal(1, intChanges)
        Assert.Equal(1, intClicks)
        ' Pressed with no ImagePressed, the plain image is on show: a new one is painted at once.
        Using frmBtn As Form = Host(btn, 20, 20)
            btn.Image = Solid(Color.Red)
            Pump()
            Dim shot As New Bitmap(20, 20)
            Using gr As Graphics = Graphics.FromImage(shot)
                gr.CopyFromScreen(btn.PointToScreen(Point.Empty), Point.Empty, shot.Size)
            End Using
            Assert.True(Count(shot, New Rectangle(0, 0, 20, 20), Function(c) c.R > 200 AndAlso c.G < 50) > 100)
        End Using

        Dim chk As New ctlEcCheckBox
        Dim blnVeto As Boolean = True, intChk As Integer
        AddHandler chk.ValidateCheckChanging, Sub(s, e) e.Cancel = blnVeto
        AddHandler chk.CheckedChanged, Sub(s, e) intChk += 1
        chk.Checked = True
        Assert.False(chk.Checked)
        blnVeto = False
        chk.Checked = True
        Assert.True(chk.Checked)
        Assert.Equal(1, intChk)

        Dim rb As New ECRadioButton With {.CheckStyle = ECRadioButton.eStyleCheck.ENumValue, .CheckedOnEnumValue = 2, .AllowDeselection = True}
        Dim lstProps As New List(Of String)
        AddHandler rb.PropertyChanged, Sub(s, e) lstProps.Add(e.PropertyName)
        CallPriv(rb, "OnClick", EventArgs.Empty)
        Assert.True(rb.Checked)
        Assert.Equal(2, rb.EnumValue)
        CallPriv(rb, "OnClick", EventArgs.Empty)
        Assert.False(rb.Checked)
        Assert.Equal(-1, rb.EnumValue)
        Assert.Equal({"EnumValue", "EnumValue"}, lstProps.ToArray)
        Assert.False(rb.AutoCheck)
        ' Three radios bound to one Version: a click on the second writes 2 back to the source,
        ' and the first, checked before, is unchecked at once.
        Dim objPrj As New ListsTests.Project
        Dim frm As New Form
        Dim rbs As ECRadioButton() = Enumerable.Range(1, 3).Select(Function(i) New ECRadioButton With {.CheckStyle = ECRadioButton.eStyleCheck.ENumValue, .CheckedOnEnumValue = i, .Top = 30 * i}).ToArray
        frm.Controls.AddRange(rbs)
        For Each rbEach As ECRadioButton In rbs : rbEach.DataBindingsAddEnumValue(objPrj, "Version") : Next
        frm.Show()
        Try
            Assert.True(rbs(0).Checked)
            rbs(1).PerformClick()
            Assert.Equal(2, objPrj.Version)
            Assert.Equal({False, True, False}, rbs.Select(Function(r) r.Checked).ToArray)
        Finally
            frm.Close()
        End Try

        Dim x As New ctlX
        Dim intX As Integer
        AddHandler x.CheckedChanged, Sub(s, e) intX += 1
        CallPriv(x, "OnClick", EventArgs.Empty)
        Assert.True(x.Checked)
        x.ReadOnly = True
        CallPriv(x, "OnClick", EventArgs.Empty)
        Assert.True(x.Checked)
        Assert.False(x.ReadWrite)
        x.Unchecked = True
        Assert.False(x.Checked)
        Assert.Equal(2, intX)
    End Sub

    ' Covers the slip where ShowCollapseBtn was stored and never read
    <Fact>
    Public Sub GroupBoxShowsAndUsesTheCollapseButtonOnlyWhenAsked()
        Dim gb As New EcGroupBox With {.Size = New Size(100, 80), .CollapsedHeight = 15}
        Dim bmpPlain As Bitmap = Snap(New GroupBox With {.Size = gb.Size})
        Dim lstEv As New List(Of String)
        AddHandler gb.Collapsed, Sub(s, e) lstEv.Add("C")
        AddHandler gb.Expanded, Sub(s, e) lstEv.Add("E")
        Using bmp As Bitmap = Snap(gb)
            Assert.False(SameCorner(bmp, bmpPlain))
        End Using
        CallPriv(gb, "OnMouseClick", MouseAt(5, 5))
        Assert.Equal(15, gb.Height)
        CallPriv(gb, "OnMouseClick", MouseAt(5, 5))
        Assert.Equal(80, gb.Height)
        Assert.Equal("CE", String.Concat(lstEv))

        gb.ShowCollapseBtn = False
        CallPriv(gb, "OnMouseClick", MouseAt(5, 5))
        Assert.Equal(80, gb.Height)
        Using bmp As Bitmap = Snap(gb)
            Assert.True(SameCorner(bmp, bmpPlain))
        End Using
        gb.Collapse()
        Assert.Equal(15, gb.Height)
        Assert.Equal("CEC", String.Concat(lstEv))
    End Sub

    <Fact>
    Public Sub CheckableGroupBoxAndPanelFollowTheirState()
        Dim cg As New EcCheckableGroupBox With {.DisableChildrenIfUnchecked = True, .Text = "Impianto"}
        Dim txt As New TextBox
        cg.Controls.Add(txt)
        Dim intChanged As Integer
        AddHandler cg.CheckedChanged, Sub(s, e) intChanged += 1
        cg.Checked = False
        Assert.False(txt.Enabled)
        Dim lbl As New Label
        cg.Controls.Add(lbl)
        Assert.False(lbl.Enabled)
        cg.Checked = True
        Assert.True(txt.Enabled AndAlso lbl.Enabled)
        Assert.Equal(2, intChanged)
        Assert.Equal("Impianto", cg.Text)
        ' A tip turned on and off again before the form shows stays hidden.
        Using frm As New Form
            frm.Controls.Add(cg)
            cg.HasTooltip = True
            cg.HasTooltip = False
            frm.Show()
            Assert.False(cg.ToolTipObject.Visible)
        End Using

        Dim pnl As New ECPanel With {.HighLightOnMouseHover = True, .BorderWidth = 2}
        Dim child As New Label
        pnl.Controls.Add(child)
        CallPriv(pnl, "OnMouseEnter", EventArgs.Empty)
        Assert.True(pnl.HighLighted)
        CallPriv(pnl, "OnMouseLeave", EventArgs.Empty)
        Assert.False(pnl.HighLighted)
        CallPriv(child, "OnMouseEnter", EventArgs.Empty)
        Assert.True(pnl.HighLighted)
        ' A child taken out of the panel no longer highlights it.
        CallPriv(child, "OnMouseLeave", EventArgs.Empty)
        pnl.Controls.Remove(child)
        CallPriv(child, "OnMouseEnter", EventArgs.Empty)
        Assert.False(pnl.HighLighted)
    End Sub

    ' Covers the slip where, with ShowCheckBox False, the date stayed disabled
    <Fact>
    Public Sub InputsTakeTheirValues()
        Dim num As New ctlEcNumericUpDown With {.DecimalPlaces = 2}
        Dim ciOld = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("it-IT")
            CallPriv(num, "OnKeyDown", New KeyEventArgs(Keys.Decimal))
            Dim kp As New KeyPressEventArgs("."c)
            CallPriv(num, "OnKeyPress", kp)
            Assert.Equal(","c, kp.KeyChar)
            CallPriv(num, "OnKeyDown", New KeyEventArgs(Keys.OemPeriod))
            kp = New KeyPressEventArgs("."c)
            CallPriv(num, "OnKeyPress", kp)
            Assert.Equal("."c, kp.KeyChar)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = ciOld
        End Try
        num.Value = 5
        num.AllowMouseWheel = False
        CallPriv(num, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 1, 1, 120))
        Assert.Equal(5D, num.Value)

        Dim tb As New ctlEcTextBox
        tb.BackColor = Color.Transparent
        Assert.Equal(Color.Transparent, tb.BackColor)

        Dim dp As New EcDatePick
        Dim dtp As DateTimePicker = dp.Controls(0).Controls.OfType(Of DateTimePicker).Single
        Assert.True(dp.NullDate)
        Assert.False(dtp.Enabled)
        ' Ticked and unticked from code: the picker follows and NullDateChanged is raised.
        Dim intNull As Integer
        AddHandler dp.NullDateChanged, Sub(s, e) intNull += 1
        dp.Value = New Date(2020, 3, 4)
        Assert.Equal(New Date(2020, 3, 4), dp.Value)
        dp.Checked = True
        Assert.True(dtp.Enabled)
        Assert.Equal(New Date(2020, 3, 4), dp.Value)
        dp.Value = dtp.MinDate
        Assert.True(dp.NullDate)
        Assert.False(dtp.Enabled)
        Assert.Equal(2, intNull)
        Dim lstProps As New List(Of String)
        AddHandler dp.PropertyChanged, Sub(s, e) lstProps.Add(e.PropertyName)
        dp.ShowCheckBox = False
        Assert.True(dtp.Enabled)
        Assert.False(dp.NullDate)
        dp.Value = New Date(1600, 1, 1)
        Assert.Equal(Today, dp.Value)
        Assert.Equal({"Value"}, lstProps.ToArray)
    End Sub

    <Fact>
    Public Sub TipsAndBalloonsShowWhatTheyAreGiven()
        Dim tt As New ECToolTip With {.ToolTipTitle = "Titolo"}
        tt.IsBalloon = True
        tt.OwnerDraw = False
        Assert.True(tt.OwnerDraw)
        Assert.False(tt.IsBalloon)
        Dim lbl As New Label
        tt.SetToolTip(lbl, "Testo della nota")
        Dim pe As New PopupEventArgs(lbl, lbl, False, Size.Empty)
        tt.GetType().GetMethod("ECToolTip_Popup", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(tt, {tt, pe})
        Dim szTitle As Size = TextRenderer.MeasureText("Titolo", New Font(lbl.Font.OriginalFontName, 12))
        Dim szText As Size = TextRenderer.MeasureText("Testo della nota", New Font(lbl.Font.OriginalFontName, 9))
        Assert.Equal(New Size(34 + Math.Max(szTitle.Width, szText.Width), Math.Max(szTitle.Height, 34) + szText.Height + 15), pe.ToolTipSize)

        Dim st As New ctlEcStandardTooltip
        Assert.True(st.IsBalloon)
        Assert.Equal({32000, 500, 100}, {st.AutoPopDelay, st.InitialDelay, st.ReshowDelay})
        Assert.Equal(ToolTipIcon.Info, st.ToolTipIcon)
        Assert.Equal("Informazioni aggiuntive", st.ToolTipTitle)

        Dim frm As New Form With {.StartPosition = FormStartPosition.Manual, .Location = New Point(300, 400)}
        Dim btn As New Button With {.Size = New Size(80, 30)}
        frm.Controls.Add(btn)
        frm.Show()
        Try
            Dim bal As New ECBalloon With {.BackColor = Color.LightYellow}
            bal.SetBalloon(btn, New Bitmap(100, 60))
            CallPriv(btn, "OnMouseMove", MouseAt(10, 10))
            Dim fb As Form = Application.OpenForms.OfType(Of frmBalloon).Single
            Assert.Equal(New Size(112, 112), fb.Size)
            Dim pntCursor As Point = btn.PointToScreen(New Point(10, 10))
            Assert.Equal(New Point(pntCursor.X + 5, pntCursor.Y - 117), fb.Location)
            Dim dtEnd As Date = Now.AddSeconds(5)
            Do While fb.Opacity < 1 AndAlso Now < dtEnd
                Application.DoEvents() : Threading.Thread.Sleep(10)
            Loop
            Assert.Equal(1.0, fb.Opacity, 2)
            ' Repainting only the lower part still draws the body where the whole balloon has it.
            Using bmp As New Bitmap(112, 112), g As Graphics = Graphics.FromImage(bmp)
                CallPriv(fb, "OnPaint", New PaintEventArgs(g, New Rectangle(0, 50, 112, 62)))
                Assert.Equal(Color.LightYellow.ToArgb, bmp.GetPixel(50, 60).ToArgb)
            End Using
            CallPriv(btn, "OnMouseLeave", EventArgs.Empty)
            dtEnd = Now.AddSeconds(5)
            Do While Not fb.IsDisposed AndAlso Now < dtEnd
                Application.DoEvents() : Threading.Thread.Sleep(10)
            Loop
            Assert.True(fb.IsDisposed)
            ' Removing all balloons while one is shown fades it out as well.
            CallPriv(btn, "OnMouseMove", MouseAt(10, 10))
            fb = Application.OpenForms.OfType(Of frmBalloon).Single
            bal.RemoveAllBalloons()
            dtEnd = Now.AddSeconds(5)
            Do While Not fb.IsDisposed AndAlso Now < dtEnd
                Application.DoEvents() : Threading.Thread.Sleep(10)
            Loop
            Assert.True(fb.IsDisposed)
        Finally
            frm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub LayersAreDrawnToScaleAndInOrder()
        Dim lay As New ctlEcLayers With {.Size = New Size(525, 125), .ShowBorderLayers = False}
        Dim sd As New ctlEcLayers.DrawedPattern("Sd", "Rete")
        Dim hd As New ctlEcLayers.DrawedPattern("Hd", "Cemento cellulare")
        Assert.Equal(New Size(36, 36), sd.Bitmap.Size)
        Assert.Equal(New Size(140, 150), hd.Bitmap.Size)
        Assert.Equal(0, New ctlEcLayers.DrawedPattern("??", "").Width)
        Dim bp As New ctlEcLayers.BitmapPattern("B", "Blu", New Bitmap(4, 4))
        Using g As Graphics = Graphics.FromImage(bp.Bitmap)
            g.Clear(Color.Blue)
        End Using
        Assert.Equal(4, bp.Width)

        ' Domain max(300, 500) over 500 px: one unit a pixel, the 300 px stack centred from 112.5.
        lay.AddLayer(sd, 100)
        lay.AddLayer(bp, 200)
        Dim pic As Control = lay.Controls(0)
        Using bmp As Bitmap = Snap(pic)
            Assert.Equal(Color.White.ToArgb, bmp.GetPixel(100, 60).ToArgb)
            Assert.True(IsMesh(bmp.GetPixel(150, 60)))
            Assert.Equal(Color.Blue.ToArgb, bmp.GetPixel(300, 60).ToArgb)
            Assert.Equal(Color.White.ToArgb, bmp.GetPixel(420, 60).ToArgb)
            ' The stack is 300 units high on the same scale (5 units a pixel): 60 px from 12.5.
            Assert.Equal(Color.White.ToArgb, bmp.GetPixel(300, 90).ToArgb)
        End Using
        lay.MoveLayer(0, 1)
        lay.UpdateLayer(0, 100)
        Assert.Equal(2, lay.LayerCount)
        ' Now blue 100 then mesh 100: 200 px centred from 162.5, 40 px high.
        Using bmp As Bitmap = Snap(pic)
            Assert.Equal(Color.White.ToArgb, bmp.GetPixel(150, 30).ToArgb)
            Assert.Equal(Color.Blue.ToArgb, bmp.GetPixel(200, 30).ToArgb)
            Assert.True(IsMesh(bmp.GetPixel(300, 30)))
        End Using
        ' Top to bottom: 200 units at 5 a pixel, 40 px high from 42.5 and as wide from 12.5.
        lay.DrawMode = ctlEcLayers.eLayersDrawMode.Top2Bottom
        Using bmp As Bitmap = Snap(pic)
            Assert.Equal(Color.Blue.ToArgb, bmp.GetPixel(30, 50).ToArgb)
            Assert.Equal(Color.White.ToArgb, bmp.GetPixel(100, 50).ToArgb)
        End Using
        lay.DrawMode = ctlEcLayers.eLayersDrawMode.Left2Right
        lay.Enabled = False
        Using bmp As Bitmap = Snap(pic)
            Dim c As Color = bmp.GetPixel(200, 30)
            Assert.True(c.R = c.G AndAlso c.G = c.B)
        End Using
    End Sub
End Class
