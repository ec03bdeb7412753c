Imports System.ComponentModel
Imports Valvano

Public Class ShadowsTests

    ' Puts the chart point (azimuth, elevation) of a ctlEcShadows on its picture, in pixels.
    Private Shared Function ChartPoint(c As ctlEcShadows, az As Single, el As Single) As Point
        Dim lbl As SizeF = CType(Priv(c, "mszLabel"), SizeF)
        Dim p() As PointF = {New PointF(lbl.Width + az, 90 - el)}
        CType(Priv(c, "mObjMatGraph"), Drawing2D.Matrix).TransformPoints(p)
        Return Point.Round(p(0))
    End Function

    Private Shared Sub MoveOn(pic As PictureBox, btn As MouseButtons, p As Point)
        CallPriv(pic, "OnMouseMove", New MouseEventArgs(btn, 0, p.X, p.Y, 0))
    End Sub

    <Fact>
    Public Sub ShadowToolSetsTheSectorsItCovers()
        Dim c As New ctlEcShadows
        Dim shown As Form = Nothing
        Dim alfa As String = "0"
        Dim fill As Action(Of Form) = Sub(dlg)
                                          shown = dlg
                                          Find(Of uecText)(dlg, "txtH").Text = "10"
                                          Find(Of uecText)(dlg, "txtD").Text = "10"
                                          Find(Of uecText)(dlg, "txtL").Text = "20"
                                          Find(Of uecText)(dlg, "txtAlfa").Text = alfa
                                          Find(Of Button)(dlg, "cmdOk").PerformClick()
                                      End Sub
        Using frm = Host(c, 800, 560), ui = New UiDriver().Answer("dlgShadowTool", fill)
            c.Latitudine_gr = 45
            c.ShadowTool()
            shown.Dispose()
            ' atan(10/10) = 45°; half of 20 m seen from 10 m spans ±45°, sectors 8 to 17.
            Assert.Equal(Enumerable.Range(0, 26).Select(Function(i) If(i >= 8 AndAlso i <= 17, 45, 0)).ToArray(),
                         Enumerable.Range(0, 26).Select(Function(i) c.get_H(i)).ToArray())
            c.set_H(13, 30)
            Assert.Equal(30, c.get_H(13))
            Dim pic = Find(Of PictureBox)(c, "picGraph")
            Assert.StartsWith(String.Format("{{\pict\pngblip\picw{0}\pich{1}", pic.Width, pic.Height), c.RTFShadowsBitmap())
            ' South of the equator the axis runs 50..310: an obstacle at -150 (30° east of north) is at
            ' 210, sectors 11 to 20.
            For i As Integer = 0 To 25
                c.set_H(i, 0)
            Next
            c.Latitudine_gr = -40
            alfa = "-150"
            ui.Answer("dlgShadowTool", fill)
            c.ShadowTool()
            shown.Dispose()
            Assert.Equal(Enumerable.Range(0, 26).Select(Function(i) If(i >= 11 AndAlso i <= 20, 45, 0)).ToArray(),
                         Enumerable.Range(0, 26).Select(Function(i) c.get_H(i)).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub LegendShowsSunriseAndSunsetOfItsDay()
        Dim lg As New ctlEcDynamicShadowsLegend
        Using frm = Host(lg, 300, 200)
            ' Left at its default 45° and date, it already shows that day.
            Assert.Matches("^\d\d:\d\d$", Find(Of Label)(lg, "lAlba").Text)
            Assert.Matches("^\d\d:\d\d$", Find(Of Label)(lg, "lTramonto").Text)
            Assert.Equal(lg.SunDateTime.ToString("dd MMMM", Threading.Thread.CurrentThread.CurrentUICulture), Find(Of Label)(lg, "lOggi").Text)
            lg.Latitude = 45
            lg.SunDateTime = New Date(2021, 6, 21)
            Assert.Equal("04:17", Find(Of Label)(lg, "lAlba").Text)
            Assert.Equal("19:43", Find(Of Label)(lg, "lTramonto").Text)
            ' A rounded minute carries into the hour.
            lg.SunDateTime = New Date(2021, 2, 11)
            Assert.Equal("17:00", Find(Of Label)(lg, "lTramonto").Text)
            ' Beyond the polar circle in winter there is no sunrise.
            lg.Latitude = 80
            lg.SunDateTime = New Date(2021, 12, 21)
            Assert.Equal("-", Find(Of Label)(lg, "lAlba").Text)
            Assert.False(Find(Of Label)(lg, "lAlba").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub HourLinesAreLabelledWithTheirOwnHour()
        Dim c As New ctlEcShadows
        Using frm = Host(c, 800, 560)
            c.Latitudine = 60
            Pump()
            Dim pic = Find(Of PictureBox)(c, "picGraph")
            ' The noon line drawn after 7 or after 8 labelled lines (45 N and 60 N) reads the same.
            Dim draw = Function(count As Integer) As Bitmap
                           Dim bmp As New Bitmap(pic.Width, pic.Height)
                           Using g = Graphics.FromImage(bmp)
                               g.Transform = CType(Priv(c, "mObjMatGraph"), Drawing2D.Matrix)
                               SetPriv(c, "intcount", count)
                               CallPriv(c, "drawSunPathHourAngle", g, 0.0F, New Pen(Color.Magenta, 0.25F))
                           End Using
                           Return bmp
                       End Function
            Dim at7 As Bitmap = draw(7)
            Assert.Contains(Enumerable.Range(0, at7.Width), Function(x) Enumerable.Range(0, at7.Height).Any(Function(y) at7.GetPixel(x, y).A <> 0))
            Assert.True(SameImage(at7, draw(8)))
        End Using
    End Sub

    <Fact>
    Public Sub ObstaclesRespondSouthOfTheEquator()
        Dim c As New ctlEcShadows
        Using frm = Host(c, 800, 560)
            c.Latitudine = -40
            c.set_H(20, 30)
            Pump()
            Dim pic = Find(Of PictureBox)(c, "picGraph")
            ' Sector 20 spans azimuth 250..260 on the southern layout (50..310).
            MoveOn(pic, MouseButtons.None, ChartPoint(c, 255, 30))
            Assert.Equal(Cursors.SizeNS, pic.Cursor)
            MoveOn(pic, MouseButtons.Left, ChartPoint(c, 255, 50))
            Assert.Equal(50, c.get_H(20))
        End Using
    End Sub

    <Fact>
    Public Sub DynamicChartFollowsLatitudeAzimuthAndObstacles()
        Dim c As New ctlEcDynamicShadows
        Using frm = Host(c, 900, 560)
            Dim lg = Find(Of ctlEcDynamicShadowsLegend)(c, "ctlLegend")
            c.Latitude = 40.5
            Assert.Equal((40, 30), (lg.Latitude_deg, lg.Latitude_mm))
            Assert.Contains("40°30'", Find(Of Label)(c, "lLatitudine").Text)
            ' A latitude that rounds to a whole degree carries the minutes.
            c.Latitude = 45.9999
            Assert.Equal((46, 0), (c.Latitude_deg, c.Latitude_mm))
            Assert.Contains("46°00'", Find(Of Label)(c, "lLatitudine").Text)
            Dim pic = Find(Of PictureBox)(c, "picGraph")
            Dim before As Bitmap = Snap(pic)
            c.ObstacleElevation(-100.0F) = 30
            Assert.Equal(30.0F, c.ObstacleElevation(30))
            c.LandscapeOstacle(2) = 15
            Assert.Equal(0.0F, c.LandscapeOstacle(8))
            Pump()
            Assert.False(SameImage(before, Snap(pic)))
            ' Obstacles follow the viewing direction; a new azimuth range clears them.
            c.ObservationAzimuth = 90
            Assert.Equal(30.0F, c.ObstacleElevation(30))
            c.AzimuthMinValue = -120
            Assert.Equal(250, c.NObstacles)
            Assert.Equal(0.0F, c.ObstacleElevation(30))
        End Using
    End Sub

    <Fact>
    Public Sub SettersRaisePropertyChanged()
        Dim c As New ctlEcDynamicShadows
        Using frm = Host(c, 900, 560)
            Dim lg = Find(Of ctlEcDynamicShadowsLegend)(c, "ctlLegend")
            Dim names As New List(Of String)
            AddHandler c.PropertyChanged, Sub(s, e) names.Add("c." & e.PropertyName)
            AddHandler lg.PropertyChanged, Sub(s, e) names.Add("lg." & e.PropertyName)
            c.ObservationAzimuth = 90
            c.DrawHours = False
            lg.SunDateTime = New Date(2021, 6, 21)
            lg.Latitude_mm = 15
            Assert.Equal({"c.ObservationAzimuth", "c.DrawHours", "lg.SunDateTime", "lg.Latitude_mm", "lg.Latitude"}, names.ToArray())
        End Using
    End Sub
End Class
