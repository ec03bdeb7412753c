Imports Valvano

Public Class SolarControlsTests

    ' Logs the pictures the library fetches (the bitmaps of this build are all alike).
    Private Class PictureLog
        Inherits Global.System.Resources.ResourceManager
        Public ReadOnly Names As New List(Of String)
        Public Sub New()
            MyBase.New("Valvano.Resources", GetType(EcBussolaOrientSud).Assembly)
        End Sub
        Public Overrides Function GetObject(name As String, culture As Globalization.CultureInfo) As Object
            Names.Add(name)
            Return MyBase.GetObject(name, culture)
        End Function
    End Class

    <Fact>
    Public Sub CompassShowsThePictureOfTheOrientation()
        Dim res As Type = GetType(EcBussolaOrientSud).Assembly.GetType("Valvano.My.Resources.Resources")
        Dim fld = res.GetField("resourceMan", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic)
        Dim saved As Object = fld.GetValue(Nothing), log As New PictureLog
        Dim b As New EcBussolaOrientSud
        Dim shown = Function(gamma As Double) As String
                        b.Gamma = gamma
                        b.Refresh()
                        Return log.Names.Last()
                    End Function
        Try
            fld.SetValue(Nothing, log)
            Using frm = Host(b, 120, 120)
                Assert.Equal("bussola240", shown(30))
                Assert.Equal("bussola300", shown(-30))
                Assert.Equal("Bussola270", shown(0))
                Assert.Equal("bussola180", shown(90))
                ' Fractional angles fall in the band of their rounded value.
                Assert.Equal("bussola255", shown(20.5))
                Assert.Equal("bussola300", shown(-35.2))
            End Using
        Finally
            fld.SetValue(Nothing, saved)
        End Try
    End Sub

    <Fact>
    Public Sub FrameValuePickerSetsTheTextBox()
        Dim k As New ctlKTelaio
        Dim t As New uecText With {.CommandType = uecText.eCmdType.ecCmdCombo, .CustomComboCtrl = k}
        Using frm = Host(t, 200, 24)
            t.Dock = DockStyle.None
            ' The drop-down button opens the picker; the value 1.6 is clicked where it shows.
            Dim cmd = t.Controls("cmdCbo")
            ClickAt(cmd.PointToScreen(New Point(cmd.Width \ 2, cmd.Height \ 2)))
            Assert.True(t.DroppedDown)
            Dim lbl = Find(Of Label)(k, "lblTrasm08")
            Assert.Equal((1.6).ToString("0.0"), lbl.Text)
            ClickAt(lbl.PointToScreen(New Point(lbl.Width \ 2, lbl.Height \ 2)))
            Assert.False(t.DroppedDown)
            Assert.Equal(1.6, k.SelectedValue)
            Assert.Equal((1.6).ToString(), t.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ClassificationPlacesTheMarkerOnItsClass()
        Assert.Equal("D", ctlClassificazioneNazionale.GetClasseEnergetica(100, 80, True, 0, 0, True))
        ' Limits are strict: 98 is C's own limit and already D.
        Assert.Equal("D", ctlClassificazioneNazionale.GetClasseEnergetica(98, 80, True, 0, 0, True))
        Assert.Equal("C", ctlClassificazioneNazionale.GetClasseEnergetica(97.9, 80, True, 0, 0, True))
        ' Without the hot-water term, or not residential with no volume, only EPiL counts: E.
        Assert.Equal("E", ctlClassificazioneNazionale.GetClasseEnergetica(100, 80, False, 0, 0, True))
        Assert.Equal("G", ctlClassificazioneNazionale.GetClasseEnergetica(250, 80, True, 0, 0, False))
        Dim c As New ctlClassificazioneNazionale With {.EPiL = 80, .EPg = 100, .Residenziale = True}
        Using frm = Host(c, 600, 400)
            Dim bmp = Snap(c)
            ' Rows are 9% high with 3% gaps from a 3% top; the grey marker sits on row D (index 4).
            Dim rowY = Function(i As Integer) CInt(400 * 0.03) + i * (CInt(400 * 0.09) + CInt(400 * 0.03)) + CInt(400 * 0.09) \ 2
            Dim grey = Function(y As Integer) Enumerable.Range(300, 290).Any(Function(x) bmp.GetPixel(x, y).ToArgb() = ctlClassificazioneNazionale.COLORE_EPg)
            Assert.True(grey(rowY(4)))
            Assert.False(grey(rowY(3)) OrElse grey(rowY(5)))
        End Using
    End Sub

    <Fact>
    Public Sub DashboardNeedlesPointAtTheirValues()
        Dim c As New ctlCruscottoNazionale With {.PrestazioneTot = 100, .PrestazioneRisc = 150, .PrestazioneRaff = 150}
        Using frm = Host(c, 800, 600)
            Dim bmp = Snap(c)
            ' Needle pixel at half the inner radius, angle measured from the right end of the arc.
            Dim needle = Function(widthPct As Integer, topPct As Integer, angle As Double) As Boolean
                             Dim w As Integer = CInt(800 / 100 * widthPct), top As Integer = CInt(600 / 100 * topPct)
                             Dim cx As Integer = CInt(CInt(400 - w / 2) + w / 2), cy As Integer = top + CInt(w / 2)
                             Dim r As Double = (w / 2 - CInt(w / 100 * 15)) / 2
                             Dim p = bmp.GetPixel(CInt(cx + r * Math.Cos(angle * Math.PI / 180)), CInt(cy - r * Math.Sin(angle * Math.PI / 180)))
                             Return p.R < 60 AndAlso p.G < 60 AndAlso p.B < 60
                         End Function
            ' Global: 100 of 0..250 over 150° is 60°. Heating: 150 of 0..300 over 180° is 90°.
            Assert.True(needle(35, 3, 60))
            Assert.False(needle(35, 3, 90))
            Assert.True(needle(24, 42, 90))
            Assert.False(needle(24, 42, 60))
            ' Cooling: 150 is 90° too, on the gauge 24% wide at 69% whose right edge is 19% left of the
            ' centre, so its centre is x 152, y 414 + 96, and half the inner radius is 34.
            Dim cool = bmp.GetPixel(152, 414 + 96 - 34)
            Assert.True(cool.R < 60 AndAlso cool.G < 60 AndAlso cool.B < 60)
        End Using
    End Sub
End Class
