Imports Valvano
Imports Valvano.modCalcoliPompeCaloreUNITS_11300

Public Class HeatPumpTests
    ' Row and column of a cold/hot temperature pair in the COP/Pu table.
    Private Shared Function R(tf As Integer) As Integer
        Return tf - POMPA_CAL_TEMP_MIN_SORG_FREDDA
    End Function
    Private Shared Function C(tc As Integer) As Integer
        Return tc - POMPA_CAL_TEMP_MIN_SORG_CALDA
    End Function

    ' The declared points of an air/water heat pump on the grid the standard asks for.
    Private Shared Function Grid(cop As Func(Of Integer, Integer, Double), pu As Func(Of Integer, Integer, Double)) As EcBindingList(Of clsCondRif)
        Dim aTf() As Integer = Nothing, aTc() As Integer = Nothing
        Assert.True(GetTempFreddeCaldeCalcoloAnaliticoCOP_GUE(eTipoSorgenteFredda11300.AriaEsterna, eTipoSorgenteCalda11300.AcquaImpianto, 1UI, aTf, aTc))
        Assert.Equal(New Integer() {-7, 2, 7, 12}, aTf)
        Assert.Equal(New Integer() {35, 45, 55}, aTc)
        Dim lst As New EcBindingList(Of clsCondRif)
        For Each tf In aTf
            For Each tc In aTc
                lst.Add(New clsCondRif With {.TempSorgFredda = tf, .TempSorgCalda = tc, .CopeGue = cop(tf, tc), .Pu = pu(tf, tc)})
            Next
        Next
        Return lst
    End Function

    <Fact>
    Public Sub SimplifiedMethodScalesCopAndPowerFromTheDeclaredPoint()
        Dim t(,,) As Double = Nothing
        initMatriceCopGuePu(t)
        Assert.Equal(New Integer() {70, 65, 2}, {t.GetUpperBound(0), t.GetUpperBound(1), t.GetUpperBound(2)})
        calcolaCopGuePuSemplificato(eTipoPompaCalore11300.Elettrica, New clsCondRif With {.Pu = 10, .CopeGue = 4, .TempSorgFredda = 7, .TempSorgCalda = 35}, 0, t)
        Assert.Equal(2.667, t(R(-7), C(35), POMPA_CAL_COP_GUE_IDX), 3)
        Assert.Equal(6.667, t(R(-7), C(35), POMPA_CAL_PU_IDX), 3)
        Assert.Equal(4.0, t(R(7), C(35), POMPA_CAL_COP_GUE_IDX), 9)
        ' The reference cold temperature keeps the declared Pu in every hot column.
        Assert.Equal(10.0, t(R(7), C(55), POMPA_CAL_PU_IDX))
        ' Absorption pumps use the generator temperature: 150 °C at 7/35 gives the ideal 3.719.
        calcolaCopGuePuSemplificato(eTipoPompaCalore11300.AdAssorbimentoAFuocoDiretto, New clsCondRif With {.Pu = 10, .CopeGue = 1.5, .TempSorgFredda = 7, .TempSorgCalda = 35}, 150, t)
        Assert.Equal(1.5 * (308.15 / 423.15 * 152 / 37) / (308.15 / 423.15 * 143 / 28), t(R(-2), C(35), POMPA_CAL_COP_GUE_IDX), 9)
    End Sub

    <Fact>
    Public Sub AnalyticMethodInterpolatesEfficiencyAndPowerOnTheDeclaredGrid()
        ' Declared COPs at a constant second-law efficiency of 0.4, power rising with the cold side.
        Dim ideal = Function(tf As Integer, tc As Integer) (tc + 273.15) / Math.Max(tc - tf, 4)
        Dim lst = Grid(Function(tf, tc) 0.4 * ideal(tf, tc), Function(tf, tc) 10 + 0.5 * tf)
        Dim t(,,) As Double = Nothing
        initMatriceCopGuePu(t)
        calcolaCopGuePuAnalitico(eTipoPompaCalore11300.Elettrica, lst, 0, t)
        Assert.Equal(0.4 * ideal(0, 40), t(R(0), C(40), POMPA_CAL_COP_GUE_IDX), 9)
        Assert.Equal(10.0, t(R(0), C(40), POMPA_CAL_PU_IDX), 9)
        ' Below -7 the efficiency of -7 is held and the absorbed power of the -7 point is kept.
        Assert.Equal(0.4 * ideal(-10, 35), t(R(-10), C(35), POMPA_CAL_COP_GUE_IDX), 9)
        Assert.Equal(0.4 * ideal(-10, 35) * 6.5 / (0.4 * ideal(-7, 35)), t(R(-10), C(35), POMPA_CAL_PU_IDX), 9)
        ' Above 55 the 55 column's efficiency and Pu are carried over.
        Assert.Equal(0.4 * ideal(2, 65), t(R(2), C(65), POMPA_CAL_COP_GUE_IDX), 9)
        Assert.Equal(11.0, t(R(2), C(65), POMPA_CAL_PU_IDX), 9)
        ' One declared cold temperature is not enough: the table is left as it was.
        Dim t2(,,) As Double = Nothing
        initMatriceCopGuePu(t2)
        Dim one As New EcBindingList(Of clsCondRif) From {New clsCondRif With {.TempSorgFredda = 7, .TempSorgCalda = 35, .CopeGue = 4, .Pu = 10}}
        calcolaCopGuePuAnalitico(eTipoPompaCalore11300.Elettrica, one, 0, t2)
        Assert.Equal(0.0, t2(R(7), C(35), POMPA_CAL_COP_GUE_IDX))
    End Sub

    <Fact>
    Public Sub EngineDrivenPumpsInterpolateAndExtendStraightLines()
        Dim lst = Grid(Function(tf, tc) 1.2 + 0.01 * tf - 0.005 * (tc - 35), Function(tf, tc) 20 + tf)
        Dim t(,,) As Double = Nothing
        initMatriceCopGuePu(t)
        calcolaCopGuePuAnalitico_endotermico(lst, t)
        Assert.Equal(1.175, t(R(0), C(40), POMPA_CAL_COP_GUE_IDX), 9)
        Assert.Equal(0.975, t(R(-10), C(60), POMPA_CAL_COP_GUE_IDX), 9)
        Assert.Equal(10.0, t(R(-10), C(60), POMPA_CAL_PU_IDX), 9)
        ' The third slot carries the absorbed power Pu / COP of the declared points.
        Assert.Equal(27.0 / 1.27, t(R(7), C(35), POMPA_CAL_PU_ALTRI_IDX), 9)
    End Sub

    <Fact>
    Public Sub SourceTemperaturesFollowTheServices()
        Dim aTf() As Integer = Nothing, aTc() As Integer = Nothing
        GetTempFreddeCaldeCalcoloAnaliticoCOP_GUE(eTipoSorgenteFredda11300.AriaEsterna, eTipoSorgenteCalda11300.AcquaCaldaSanitaria, 2UI, aTf, aTc)
        Assert.Equal(New Integer() {7, 15, 20, 35}, aTf)
        Assert.Equal(New Integer() {55}, aTc)
        ' Heating together with hot water (3) takes the heating temperatures.
        GetTempFreddeCaldeCalcoloAnaliticoCOP_GUE(eTipoSorgenteFredda11300.TerrenoClimaPerturbato, eTipoSorgenteCalda11300.AriaRiscAmbienti, 3UI, aTf, aTc)
        Assert.Equal(New Integer() {-5, 0, 5, 10}, aTf)
        Assert.Equal(New Integer() {20}, aTc)
        ' Hot water alone with a heating-side hot source gives no hot temperature.
        GetTempFreddeCaldeCalcoloAnaliticoCOP_GUE(eTipoSorgenteFredda11300.AcquaFaldaMareLagoFiume, eTipoSorgenteCalda11300.AcquaImpianto, 2UI, aTf, aTc)
        Assert.Equal(New Integer() {5, 10, 15}, aTf)
        Assert.Empty(aTc)
    End Sub

    <Fact>
    Public Sub PartLoadFactorsFollowTheirTables()
        Assert.Equal(0.875, CalcFcorr(eTipoSorgenteCalda11300.AriaRiscAmbienti, eModFunzPompaCalore11300.UnitaOnOff, 0.25, 5, 0), 9)
        Assert.Equal(0.5 / 0.55, CalcFcorr(eTipoSorgenteCalda11300.AcquaImpianto, eModFunzPompaCalore11300.UnitaOnOff, 0.1, 5, 0), 9)
        Assert.Equal(1.0, CalcFcorr(eTipoSorgenteCalda11300.AcquaImpianto, eModFunzPompaCalore11300.UnitaModulanti, 0.1, 5, 0.5))
        ' Above the minimum modulation the load ratio is scaled by it: 0.5 / 0.8 = 0.625.
        Assert.Equal(0.625 / (0.9 * 0.625 + 0.1), CalcFcorr(eTipoSorgenteCalda11300.AcquaCaldaSanitaria, eModFunzPompaCalore11300.UnitaModulanti, 0.1, 5, 0.8), 9)
        Assert.Equal(1 - 0.25 * (1 - 0.5 / 0.8), CalcFcorr(eTipoSorgenteCalda11300.AriaRiscAmbienti, eModFunzPompaCalore11300.UnitaModulanti, 0.25, 5, 0.8), 9)
        Assert.Equal(0.68, CalcCd(eModFunzPompaCalore11300.UnitaOnOff, 0, 0), 6)
        Assert.Equal(1.0, CalcCd(eModFunzPompaCalore11300.UnitaModulanti, 4, 0.5))
        Assert.Equal(0.97, CalcCd(eModFunzPompaCalore11300.UnitaModulanti, 4, 0.6), 6)
        Assert.Equal(1.5, CalcPrestEER(7, 3.0, eTipoSorgenteEsternaInterna.Aria), 9)
        Assert.Equal(0.87 * 3, CalcPrestEER(6, 3.0, eTipoSorgenteEsternaInterna.Acqua), 9)
        Assert.Equal(0.0, CalcPrestEER(3, 3.0, eTipoSorgenteEsternaInterna.Aria))
    End Sub
End Class
