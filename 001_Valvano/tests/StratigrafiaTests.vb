Imports Valvano
Imports Valvano.Stratigrafia
Imports Valvano.Stratigrafia.CalcoliStratigrafia

Public Class StratigrafiaTests
    Private Shared Function L(fam As eMatFamiglie, mm As Single, lambda As Single, Optional rho As Single = 0, Optional perm As Single = 0,
                              Optional gap As eTipoInterc = eTipoInterc.None) As Strato
        Return New Strato(New MaterialeStrato With {.Famiglia = fam, .Spessore = mm, .Conduttivita = lambda, .MassaVol = rho, .Perm50 = perm, .TipoIntercapedine = gap})
    End Function

    ' Plaster 15 mm 0.7, brick 250 mm 0.5, insulation 80 mm 0.04, plaster 15 mm 0.9, from the inside.
    Private Shared Function Wall() As EcBindingList(Of Strato)
        Return New EcBindingList(Of Strato) From {
            L(eMatFamiglie.eIntonaci, 15, 0.7, 1400, 18), L(eMatFamiglie.eLaterizi, 250, 0.5, 800, 30),
            L(eMatFamiglie.eIsolanti, 80, 0.04, 30, 200), L(eMatFamiglie.eIntonaci, 15, 0.9, 1800, 20)}
    End Function

    Private Shared Function U(lst As EcBindingList(Of Strato)) As Double
        Return TrasmittanzaStruttura(eCalcTrasm.ePotenza, lst, eTipoElem.eMuro, eHeatFlow.Horizontal, 0.13, 0.04, False)
    End Function

    <Fact>
    Public Sub WallTransmittanceMassPermeanceAndThickness()
        Dim rsi As Double = ResLim6946_strOp(eResLiminare.Int, eCalcTrasm.ePotenza, eHeatFlow.Horizontal, eTipoTrasm.eT)
        Dim rse As Double = ResLim6946_strOp(eResLiminare.Est, eCalcTrasm.ePotenza, eHeatFlow.Horizontal, eTipoTrasm.eT)
        Assert.Equal(0.3693, TrasmittanzaStruttura(eCalcTrasm.ePotenza, Wall(), eTipoElem.eMuro, eHeatFlow.Horizontal, rsi, rse, False), 4)
        Assert.Equal(360.0F, SpessoreStruttura(Wall()))
        Assert.Equal(0.015F * 1400 + 0.25F * 800 + 0.08F * 30 + 0.015F * 1800, MassaSuperficialeStruttura(eTpMassa.Areica, Wall()), 2)
        Assert.Equal(0.25F * 800 + 0.08F * 30, MassaSuperficialeStruttura(eTpMassa.AreicaNoIntonaci, Wall()), 2)
        Dim sumZ As Double = 0.015 * 18 + 0.25 * 30 + 0.08 * 200 + 0.015 * 20
        Assert.InRange(PermeanzaStruttura(eTipoElem.eMuro, Wall()) / (200 / sumZ), 0.99999, 1.00001)
        ' A conductivity correction of 1.25 on the brick is applied only when asked for.
        Dim lst = Wall()
        lst(1).CoeffCorrCond = 1.25
        Assert.Equal(0.3693, U(lst), 4)
        Assert.Equal(1 / (2.7081 - 0.1), TrasmittanzaStruttura(eCalcTrasm.ePotenza, lst, eTipoElem.eMuro, eHeatFlow.Horizontal, 0.13, 0.04, True), 3)
    End Sub

    <Fact>
    Public Sub SurfaceResistancesFollowFlowAndTransmissionType()
        Assert.Equal(0.17, ResLim6946_strOp(eResLiminare.Int, eCalcTrasm.ePotenza, eHeatFlow.Downwards, eTipoTrasm.eT))
        Assert.Equal(0.1, ResLim6946_strOp(eResLiminare.Est, eCalcTrasm.ePotenza, eHeatFlow.Upwards, eTipoTrasm.eU))
        Assert.Equal(0.0, ResLim6946_strOp(eResLiminare.Est, eCalcTrasm.ePotenza, eHeatFlow.Upwards, eTipoTrasm.eG))
        ' Energy with a computed exterior resistance: 0 °C and 4 m/s give 1 / (0.9·4σ·273³ + 20).
        Dim rse As Double = 1 / (0.9 * 4 * 0.0000000567 * 273 ^ 3 + 20)
        Assert.Equal(rse, ResLim6946_strOp(eResLiminare.Est, eCalcTrasm.eEnergia, eHeatFlow.Horizontal, eTipoTrasm.eT, False, 4, 0), 9)
        Assert.Equal(0.04, ResLim6946_strOp(eResLiminare.Est, eCalcTrasm.eEnergia, eHeatFlow.Horizontal, eTipoTrasm.eT, True, 4, 0))
        Assert.Equal(0.13, ResLim6946_strTrasp(eResLiminare.Int, eCalcTrasm.ePotenza, eHeatFlow.Horizontal, eTipoTrasm.eT))
        Assert.Equal(0.0, ResLim6946_strTrasp(eResLiminare.Int, eCalcTrasm.ePotenza, eHeatFlow.Downwards, eTipoTrasm.eT))
    End Sub

    <Fact>
    Public Sub VentilatedCavityBlendsTheTwoSides()
        ' Plaster, brick, weakly ventilated 40 mm cavity (700), brick, from the inside.
        Dim lst As New EcBindingList(Of Strato) From {
            L(eMatFamiglie.eIntonaci, 15, 0.7), L(eMatFamiglie.eLaterizi, 120, 0.4),
            L(eMatFamiglie.eIntercapedine, 40, 0, gap:=eTipoInterc.DebV0700), L(eMatFamiglie.eLaterizi, 120, 0.6)}
        Dim ri As Double = 0.13 + 0.015 / 0.7 + 0.12 / 0.4, re As Double = 0.12 / 0.6 + 0.04
        Dim u0 As Double = 1 / (ri + 0.18 + re), ue As Double = 1 / re, ui As Double = 1 / ri
        Dim expected As Double = 0.5 * u0 + 0.5 * ue * ui / (ue + ui + 15)
        Assert.Equal(expected, TrasmittanzaStrutturaEquivalente(eCalcTrasm.ePotenza, lst, eTipoElem.eMuro, eHeatFlow.Horizontal, 0.13, 0.04, False), 9)
        ' The ordinary calculation weighs non-ventilated (0.8) against strongly ventilated (0.2).
        Assert.Equal(0.8 * (ri + 0.18 + re) + 0.2 * (ri + 0.13), 1 / U(lst), 9)
        ' A strongly ventilated cavity drops the outer leaf and uses Rsi outside.
        lst(2).Materiale.TipoIntercapedine = eTipoInterc.ForteV
        Assert.Equal(1 / (ri + 0.13), U(lst), 9)
        Assert.Equal(0.2 * u0 + 0.8 * ue * ui / (ue + ui + 15), TrasmittanzaStrutturaEquivalente(eCalcTrasm.ePotenza, lst, eTipoElem.eMuro, eHeatFlow.Horizontal, 0.13, 0.04, False), 9)
    End Sub

    <Fact>
    Public Sub LayersWithoutConductivityAddNoResistance()
        ' A 0.2 mm vapour barrier with conductivity 0 after the insulation.
        Dim lst = Wall()
        lst.Insert(3, L(eMatFamiglie.eBarriereVapore, 0.2, 0))
        Assert.Equal(0.3693, U(lst), 4)
        lst.Insert(2, L(eMatFamiglie.eIntercapedine, 40, 0, gap:=eTipoInterc.DebV0700))
        Dim withCavity As Double = TrasmittanzaStrutturaEquivalente(eCalcTrasm.ePotenza, lst, eTipoElem.eMuro, eHeatFlow.Horizontal, 0.13, 0.04, False)
        lst.RemoveAt(4)
        Assert.Equal(TrasmittanzaStrutturaEquivalente(eCalcTrasm.ePotenza, lst, eTipoElem.eMuro, eHeatFlow.Horizontal, 0.13, 0.04, False), withCavity, 9)
    End Sub

    <Fact>
    Public Sub RadiantPanelSplitsTheFloor()
        ' Floor from the inside: tiles 10 mm 1.0, screed 50 mm 1.4, panel, insulation 40 mm 0.035.
        Dim lst As New EcBindingList(Of Strato) From {
            L(eMatFamiglie.eVari, 10, 1), L(eMatFamiglie.eCalcestruzzi, 50, 1.4), L(eMatFamiglie.ePannelloTubo, 20, 0), L(eMatFamiglie.eIsolanti, 40, 0.035)}
        Assert.Equal(2, IdxStratoPannello(eTipoElem.ePav, lst))
        Assert.Equal(3, IdxStratoIsolante(eTipoElem.ePav, lst))
        Dim ui, ue As Double
        TrasmittanzeStrutturaConPannello(eCalcTrasm.eEnergia, lst, eTipoElem.ePav, eHeatFlow.Downwards, 0.17, 0.04, ui, ue, False)
        Assert.Equal(1 / (0.17 + 0.01 + 0.05 / 1.4), ui, 5)
        Assert.Equal(1 / (0.04 / 0.035 + 0.04), ue, 5)
        ' Ceilings are read from the other end.
        TrasmittanzeStrutturaConPannello(eCalcTrasm.eEnergia, lst, eTipoElem.eSof, eHeatFlow.Upwards, 0.1, 0.04, ui, ue, False)
        Assert.Equal(1 / (0.04 / 0.035 + 0.1), ui, 5)
    End Sub

    <Fact>
    Public Sub AdaptersShowEachLayerForTheGrid()
        Dim lst = Wall()
        lst.Insert(2, L(eMatFamiglie.eIntercapedine, 30, 0, gap:=eTipoInterc.ForteV))
        lst(1).CoeffCorrCond = 1.1
        Dim ad As New clsStratigrafiaAdapter(lst, eHeatFlow.Horizontal, eTipoElem.eMuro)
        Assert.Equal(390.0F, ad.SpessoreStruttura)
        Dim rows = ad.StratigrafiaAdapter
        Assert.Equal({1, 2, 3, 4, 5}, rows.Select(Function(r) r.NumStrato).ToArray())
        Assert.Equal(0.5F, rows(1).bdMatR, 5)
        Assert.Equal(0.25 / 0.55, rows(1).bdMatRCorr, 5)
        Assert.Equal((0.55).ToString("0.000"), rows(1).ST_MatCondCorr)
        ' From the strongly ventilated cavity outwards no resistance counts.
        Assert.Equal("-", rows(3).ST_ResTerm)
        Assert.Equal(-1.0F, rows(4).bdMatRCorr)
        Assert.Equal(-1.0F, rows(2).bdMatCondCorr)
        Dim cod As Integer, valv As Boolean, pann As Boolean
        MaterialeStrato.Caratteristiche("EP12", cod, valv, pann)
        Assert.Equal((12, True, True), (cod, valv, pann))
        pann = False
        MaterialeStrato.Caratteristiche("u7", cod, valv, pann)
        Assert.Equal((7, False, False), (cod, valv, pann))
        MaterialeStrato.Caratteristiche("42", cod, valv, pann)
        Assert.Equal((42, True), (cod, valv))
    End Sub
End Class
