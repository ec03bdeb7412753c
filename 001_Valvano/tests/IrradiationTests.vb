Imports Valvano

Public Class IrradiationTests
    ' Monthly mean daily global horizontal irradiation at 45 N [MJ/m²], and the ground reflectance.
    Private Shared ReadOnly Hhgm() As Single = {4.6, 7.6, 12.1, 16.5, 20.5, 22.5, 23.5, 19.3, 14.0, 8.6, 5.1, 3.9}
    Private Shared ReadOnly Rifl() As Single = Enumerable.Repeat(0.2F, 12).ToArray()

    Private Shared Function Hm(tilt As Single, Optional obstacle As Single = 0) As Single()
        Dim alfa() As Single = Enumerable.Repeat(obstacle, 26).ToArray()
        Return modEcIrraggiamento.Calcola_Hm(45, tilt, 0, alfa, Hhgm, Rifl)
    End Function

    ' Daily beam ratio of a south-facing surface (tilt b at latitude f) on the given day of the year.
    Private Shared Function RbSouth(f As Double, b As Double, n As Integer) As Double
        Dim g As Double = 2 * Math.PI * (n - 1) / 365, k As Double = Math.PI / 180
        Dim d As Double = 0.006918 - 0.399912 * Math.Cos(g) + 0.070257 * Math.Sin(g) - 0.006758 * Math.Cos(2 * g) + 0.000907 * Math.Sin(2 * g) - 0.002697 * Math.Cos(3 * g) + 0.00148 * Math.Sin(3 * g)
        Dim ws As Double = Math.Acos(-Math.Tan(f * k) * Math.Tan(d))
        Dim ws1 As Double = Math.Min(ws, Math.Acos(-Math.Tan((f - b) * k) * Math.Tan(d)))
        Return (Math.Cos((f - b) * k) * Math.Cos(d) * Math.Sin(ws1) + ws1 * Math.Sin((f - b) * k) * Math.Sin(d)) /
               (Math.Cos(f * k) * Math.Cos(d) * Math.Sin(ws) + ws * Math.Sin(f * k) * Math.Sin(d))
    End Function

    <Fact>
    Public Sub UniH_GivesTheHorizontalTotalAndASouthWall()
        Dim hd() As Double = {1.5, 2.2, 3.1, 4.2, 5.0, 5.4, 5.2, 4.5, 3.5, 2.4, 1.6, 1.3}
        Dim hb() As Double = {2.5, 4.3, 6.4, 8.5, 10.1, 11.3, 12.4, 10.4, 7.6, 4.4, 2.6, 2.1}
        Dim h0() As Double = IrradiazioneSolareUNI10349_2016.H(45.5, 0, 0, hd, hb)
        For m As Integer = 0 To 11
            Assert.Equal(hd(m) + hb(m), h0(m), 9)
        Next
        Dim h90() As Double = IrradiazioneSolareUNI10349_2016.H(45.5, 0, 90, hd, hb)
        ' December (day 344) and June (day 162): beam × Rb, half the diffuse, 0.1 of the global.
        Assert.Equal(hb(11) * RbSouth(45.5, 90, 344) + hd(11) * 0.5 + (hb(11) + hd(11)) * 0.1, h90(11), 6)
        Assert.Equal(hb(5) * RbSouth(45.5, 90, 162) + hd(5) * 0.5 + (hb(5) + hd(5)) * 0.1, h90(5), 6)
        Assert.True(h90(11) > h0(11) AndAlso h90(5) < h0(5) / 2)
    End Sub

    <Fact>
    Public Sub CalcolaHmGivesTheMonthlyTotalAndObstaclesLowerIt()
        Dim flat() As Single = Hm(0)
        Dim days() As Integer = {31, 28, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}
        For m As Integer = 0 To 11
            Assert.Equal(Hhgm(m) * days(m), flat(m), 2)
        Next
        Dim shaded() As Single = Hm(0, 20)
        For m As Integer = 0 To 11
            Assert.True(shaded(m) < flat(m), "month " & m)
        Next
        ' A south tilt gains in winter and loses in summer.
        Dim tilted() As Single = Hm(30)
        Assert.True(tilted(11) > flat(11) AndAlso tilted(5) < flat(5))
    End Sub

    <Fact>
    Public Sub OptimalTiltIsTheYearlyMaximum()
        Dim alfa(25) As Single
        Dim opt As Single = modEcIrraggiamento.OptimalTiltPanel(45, 0, alfa, Hhgm, Rifl)
        Dim best As Single = Hm(opt).Sum()
        For Each b As Single In {0, opt - 0.5F, opt + 0.5F, 60, 90}
            Assert.True(Hm(b).Sum() <= best, "tilt " & b)
        Next
        Assert.InRange(opt, 25, 45)
        ' A west wall at 70 N behind a 5° horizon leans as far as it can, but no further than upright.
        Assert.Equal(90, modEcIrraggiamento.OptimalTiltPanel(70, 90, Enumerable.Repeat(5.0F, 26).ToArray(), Hhgm, Rifl))
    End Sub

    <Fact>
    Public Sub HhoIsTheExtraterrestrialDailyTotal()
        Dim d As Date = New Date(2001, 6, 11)
        Dim k As Double = Math.PI / 180, decl As Double = 23.45 * Math.Sin(360 * (284 + 162) / 365 * k)
        Dim ws As Double = Math.Acos(-Math.Tan(45 * k) * Math.Tan(decl * k))
        Dim h0 As Double = 1353 * (1 + 0.033 * Math.Cos(360 * 162 / 365 * k)) * 24 / Math.PI *
                           (Math.Sin(45 * k) * Math.Sin(decl * k) * ws + Math.Cos(45 * k) * Math.Cos(decl * k) * Math.Sin(ws)) * 0.0036
        Assert.Equal(h0, modEcIrraggiamento.Hho(d, modEcIrraggiamento.Declination(d), 45), 1)
        Assert.True(modEcIrraggiamento.IsLeapYear(2000) AndAlso modEcIrraggiamento.IsLeapYear(2024))
        Assert.False(modEcIrraggiamento.IsLeapYear(1900) OrElse modEcIrraggiamento.IsLeapYear(2001))
    End Sub

    <Fact>
    Public Sub TiltEqualToLatitudeGetsBothSunshineLimits()
        ' June at 45 N: a 45° south tilt (T = 0) lies between 44.9° and 45.1°.
        Dim a As Single = Hm(44.9)(5), b As Single = Hm(45)(5), c As Single = Hm(45.1)(5)
        Assert.InRange(b, Math.Min(a, c) - 0.5, Math.Max(a, c) + 0.5)
        Dim wi, wii, t, u, v As Single
        Assert.True(modEcIrraggiamento.HourRangePlane(23, 45, 45, 0, wi, wii, t, u, v))
        Assert.Equal(0, t)
        Assert.Equal(-90, wi, 3)
        Assert.Equal(90, wii, 3)
        ' At the equinox T = 0 for any plane: a vertical south-west wall sees the sun from -35.26° on.
        Assert.True(modEcIrraggiamento.HourRangePlane(0, 45, 90, 45, wi, wii, t, u, v))
        Assert.Equal(-35.264, wi, 2)
        Assert.Equal(90, wii, 3)
    End Sub
End Class
