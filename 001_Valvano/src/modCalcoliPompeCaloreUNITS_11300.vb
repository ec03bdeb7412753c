Public Module modCalcoliPompeCaloreUNITS_11300
    ''' <summary>
    ''' Bit flags tested against a service mask: GetTempFreddeCaldeCalcoloAnaliticoCOP_GUE treats a
    ''' mask exactly equal to SERVIZIO_ACS as hot-water-only, and any mask with the heating bit set
    ''' (1 or 3) as heating.
    ''' </summary>
    Private Const SERVIZIO_RISCALDAMENTO As UInt32 = 1
    Private Const SERVIZIO_ACS As UInt32 = 2
    ''' <summary>
    ''' The water value also sets the nominal step in CalcFcorr (0.1 × index) and the threshold in
    ''' CalcCd and CalcFattCd (0.1 + 0.1 × index).
    ''' </summary>
    Public Const FATT_CORR_POMPA_CALORE_SORG_CALDA_ARIA As Double = 0.25
    Public Const FATT_CORR_POMPA_CALORE_SORG_CALDA_ACQUA As Double = 0.1
    <Obsolete("usare FATT_CORR_POMPA_CALORE_SORG_CALDA_ARIA")>
    Public Const FATT_CORR_POMPA_CALORE_UNITA_ONOFF As Double = 0.25
    <Obsolete("usare FATT_CORR_POMPA_CALORE_SORG_CALDA_ACQUA")>
    Public Const FATT_CORR_POMPA_CALORE_UNITA_MODULANTI As Double = 0.9
    ''' <summary>
    ''' These four limits fix the map grid at one cell per whole degree: 45 − (−25) + 1 = 71
    ''' cold-source rows and 80 − 15 + 1 = 66 hot-source columns. Every temperature-to-index
    ''' conversion in the module subtracts the matching minimum and checks the result against these
    ''' counts before touching the array.
    ''' </summary>
    Public Const POMPA_CAL_TEMP_MIN_SORG_FREDDA As Integer = -25
    Public Const POMPA_CAL_TEMP_MAX_SORG_FREDDA As Integer = 45
    Public Const POMPA_CAL_TEMP_MIN_SORG_CALDA As Integer = 15
    Public Const POMPA_CAL_TEMP_MAX_SORG_CALDA As Integer = 80
    ''' <summary>
    ''' Third-dimension slots of the map: 0 holds COP/GUE, 1 holds useful power, and 2 holds the
    ''' third value, which only calcolaCopGuePuAnalitico_endotermico fills, with absorbed power.
    ''' POMPA_CAL_PU_ALTRI_IDX also serves as the upper bound when the array is redimensioned.
    ''' </summary>
    Public Const POMPA_CAL_COP_GUE_IDX As Integer = 0
    Public Const POMPA_CAL_PU_IDX As Integer = 1
    Public Const POMPA_CAL_PU_ALTRI_IDX As Integer = 2
    Public Const FATT_MIN_MOD_POMPA_CALORE_ELETTRICA As Double = 0.5
    Public Const FATT_MIN_MOD_POMPA_CALORE_AD_ASSORBIMENTO As Double = 0.7


    Enum eModFunzPompaCalore11300
        UnitaOnOff
        UnitaModulanti
    End Enum

    Enum eTipoPompaCalore11300
        Elettrica
        AdAssorbimentoAFuocoDiretto
        AzionataDaMotoreEndotermico
    End Enum

    Enum eTipoSorgenteFredda11300
        AcquaFaldaMareLagoFiume
        AriaEsterna
        AriaInterna
        AriaInternaEspulsione
        TerrenoClimaPerturbato
        TerrenoNonClimaPerturbato
        AcqueRisultaLiquamiBio
        LiquamiUrbani
    End Enum

    Enum eTipoSorgenteCalda11300
        AcquaImpianto
        AcquaCaldaSanitaria
        AriaRiscAmbienti
    End Enum

    ''' <summary>
    ''' One measured reference point: useful power and COP/GUE at a cold-source and a hot-source
    ''' temperature in whole degrees. The analytic map builders match points by exactly those two
    ''' integers.
    ''' </summary>
    Public Class clsCondRif
        Public Property Pu As Double = 0
        Public Property CopeGue As Double = 0
        Public Property EditPotAssorbita As Boolean = False ' se true allora viene utilizzata per la definizione della matrice la potenza assorbita definita 
        Private mdblPotAssorbita As Double = 0
        ''' <summary>
        ''' Unless EditPotAssorbita is set, every read recomputes absorbed power as Pu / CopeGue and
        ''' caches it, so a value given to the setter is overwritten on the next read whenever
        ''' CopeGue is non-zero. Example: Pu = 10 and CopeGue = 4 read as 2.5. With CopeGue = 0 the
        ''' last stored value is returned.
        ''' </summary>
        Public Property PotAssorbita As Double
            Get
                If Not EditPotAssorbita AndAlso CopeGue <> 0 Then
                    mdblPotAssorbita = Pu / CopeGue
                End If
                Return mdblPotAssorbita
            End Get
            Set(value As Double)
                mdblPotAssorbita = value
            End Set
        End Property
        Public Property TempSorgFredda As Integer = 0
        Public Property TempSorgCalda As Integer = 0
    End Class

    ''' <summary>
    ''' Selects which column of factors CalcPrestEER applies.
    ''' </summary>
    Enum eTipoSorgenteEsternaInterna
        Acqua
        Aria
    End Enum

    ' punto b.2 UNI TS 11300-4 appendice D seconda parte
    <Obsolete("Utilizzare il metodo CalcCd, per il calcolo del fattore correttivo Cd valido per la pompa di calore ad assorbimento")>
    Public Function CalcFattCd(ByVal veTipoPompa As eTipoPompaCalore11300, _
                                     ByVal veModFunz As eModFunzPompaCalore11300, _
                                     ByVal vdblFattCorr As Double, _
                                     ByVal vintIdxCr As Integer, _
                                     ByVal vdblFmin As Double) As Double
        ' Only absorption units get a value; for electric and engine-driven pumps dblCd stays 0.
        ' vintIdxCr indexes the ten-entry tables directly, so it must lie in 0…9, otherwise the
        ' lookup throws IndexOutOfRangeException.
        Dim dblCd As Double = 0
        ' The first table serves on/off units; the second serves modulating units whose minimum
        ' factor lies above the threshold. Both rise to 1 at the higher indices. Entries are
        ' Single, so a value such as 0.97 widens to a Double close to, but not exactly, 0.97.
        Dim sngCd_FattMin05(9) As Single
        Dim sngCd_FattMin07(9) As Single

        sngCd_FattMin05(0) = 0.68
        sngCd_FattMin05(1) = 0.77
        sngCd_FattMin05(2) = 0.84
        sngCd_FattMin05(3) = 0.89
        sngCd_FattMin05(4) = 0.92
        sngCd_FattMin05(5) = 0.95
        sngCd_FattMin05(6) = 0.97
        sngCd_FattMin05(7) = 0.99
        sngCd_FattMin05(8) = 1
        sngCd_FattMin05(9) = 1

        sngCd_FattMin07(0) = 0.72
        sngCd_FattMin07(1) = 0.81
        sngCd_FattMin07(2) = 0.88
        sngCd_FattMin07(3) = 0.93
        sngCd_FattMin07(4) = 0.97
        sngCd_FattMin07(5) = 0.99
        sngCd_FattMin07(6) = 1
        sngCd_FattMin07(7) = 1
        sngCd_FattMin07(8) = 1
        sngCd_FattMin07(9) = 1

        Select Case veTipoPompa
            Case eTipoPompaCalore11300.AdAssorbimentoAFuocoDiretto
                Select Case veModFunz
                    Case eModFunzPompaCalore11300.UnitaOnOff
                        dblCd = sngCd_FattMin05(vintIdxCr)
                    Case eModFunzPompaCalore11300.UnitaModulanti
                        ' formula 44 punto b.2 UNI TS 11300-4 appendice D seconda parte
                        Dim dblFmin As Double = FATT_CORR_POMPA_CALORE_SORG_CALDA_ACQUA + FATT_CORR_POMPA_CALORE_SORG_CALDA_ACQUA * vintIdxCr
                        ' The threshold is 0.1 + 0.1 × vintIdxCr. For index 4 it is 0.5: a unit
                        ' with vdblFmin 0.5 gets Cd = 1, while one with 0.7 takes the table value
                        ' 0.97.
                        If vdblFmin <= dblFmin Then
                            dblCd = 1
                        Else
                            dblCd = sngCd_FattMin07(vintIdxCr)
                        End If
                End Select
            Case eTipoPompaCalore11300.Elettrica
                ' non sono definite nella UNI TS 11300-4 appendice D seconda parte
                ' pag 97 UNI TS 11300-4
            Case eTipoPompaCalore11300.AzionataDaMotoreEndotermico
                ' non sono definite nella UNI TS 11300-4 appendice D seconda parte
                ' pag 97 della UNI TS 11300-4
        End Select

        Return dblCd
    End Function


    ''' <summary>
    ''' Resizes the caller's array to 71 × 66 × 3 (cold index 0…70, hot index 0…65, slots 0…2) and
    ''' sets every cell to zero. The fillers take their loop bounds from this array, and the
    ''' analytic ones read crossings they may not have written, so this must run before any of them.
    ''' </summary>
    Public Sub initMatriceCopGuePu(ByRef radblCopGuePu(,,) As Double)
        Dim i As Integer
        Dim j As Integer
        Dim intNumCol As Integer
        Dim intNumRig As Integer

        ' This count of 71 is named as columns but sizes the first dimension, which every other
        ' method indexes by cold-source temperature.
        intNumCol = POMPA_CAL_TEMP_MAX_SORG_FREDDA - POMPA_CAL_TEMP_MIN_SORG_FREDDA + 1
        intNumRig = POMPA_CAL_TEMP_MAX_SORG_CALDA - POMPA_CAL_TEMP_MIN_SORG_CALDA + 1

        ReDim radblCopGuePu(intNumCol - 1, intNumRig - 1, POMPA_CAL_PU_ALTRI_IDX)
        For i = 0 To radblCopGuePu.GetUpperBound(0)
            For j = 0 To radblCopGuePu.GetUpperBound(1)
                radblCopGuePu(i, j, POMPA_CAL_COP_GUE_IDX) = 0
                radblCopGuePu(i, j, POMPA_CAL_PU_IDX) = 0
                radblCopGuePu(i, j, POMPA_CAL_PU_ALTRI_IDX) = 0
            Next
        Next
    End Sub

    ''' <summary>
    ''' Fills the whole map from one reference point by holding the second-law ratio η = COP_ref /
    ''' COPmax(ref) constant, so each cell gets COPmax(Tf, Tc) × η and useful power scales with that
    ''' COP. The array must already be sized by initMatriceCopGuePu. For an engine-driven pump
    ''' COPmax is 0, so every COP and every non-reference Pu becomes 0.
    ''' </summary>
    Public Sub calcolaCopGuePuSemplificato(ByVal veTipoPompa As eTipoPompaCalore11300, _
                                           ByVal vobjCondRif As clsCondRif, _
                                           ByVal vdblTempGen As Double, _
                                           ByRef radblCopGuePu(,,) As Double)
        Dim dblEtaII As Double
        Dim i As Integer
        Dim j As Integer
        Dim intTc As Integer
        Dim intTf As Integer
        Dim dblCopGueMax As Double
        Dim dblPuPerCalcolo As Double
        Dim dblCopGue As Double
        Dim dblRap As Double

        ' η is computed once, at the reference temperatures; if COPmax is 0 there, η is 0 and
        ' every COP in the map is 0.
        dblEtaII = η_ii(veTipoPompa, vobjCondRif.TempSorgFredda, vobjCondRif.TempSorgCalda, vdblTempGen, vobjCondRif.CopeGue)

        ' vale la (153) per i rendimenti rispetto a Th modificata per generalizzare rispetto al riscaldamento e/o ACS
        For j = 0 To radblCopGuePu.GetUpperBound(1)
            intTc = POMPA_CAL_TEMP_MIN_SORG_CALDA + j
            ' For each hot temperature, dblRap is Pu divided by the COP the model predicts at the
            ' reference cold temperature, so Pu(Tf) = COP(Tf) × dblRap gives back the reference Pu
            ' at Tf = TempSorgFredda. Example (electric, reference 7/35 °C, COP 4, Pu 10): COPmax
            ' = 308.15/28 ≈ 11.01 and η ≈ 0.363, so dblRap = 10/4 = 2.5. At Tf = −7, COPmax =
            ' 308.15/42 ≈ 7.34, COP ≈ 2.67 and Pu ≈ 6.67.
            dblCopGueMax = calcoloCopGueMax(veTipoPompa, vobjCondRif.TempSorgFredda, intTc, vdblTempGen)
            dblPuPerCalcolo = dblCopGueMax * dblEtaII
            ' dblRap stays 0 when the predicted reference COP is 0, and then every row except the
            ' reference one gets Pu 0.
            dblRap = 0
            If dblPuPerCalcolo <> 0 Then
                dblRap = vobjCondRif.Pu / dblPuPerCalcolo
            End If
            For i = 0 To radblCopGuePu.GetUpperBound(0)
                intTf = POMPA_CAL_TEMP_MIN_SORG_FREDDA + i
                dblCopGue = calcoloCopGueMax(veTipoPompa, intTf, intTc, vdblTempGen)
                radblCopGuePu(i, j, POMPA_CAL_COP_GUE_IDX) = dblCopGue * dblEtaII
                ' The reference cold row takes the reference Pu unchanged at every hot
                ' temperature, not only the reference one. IIf evaluates both branches before
                ' choosing one.
                radblCopGuePu(i, j, POMPA_CAL_PU_IDX) = IIf(intTf = vobjCondRif.TempSorgFredda, vobjCondRif.Pu, _
                                                            radblCopGuePu(i, j, POMPA_CAL_COP_GUE_IDX) * dblRap)
            Next
        Next j
    End Sub

    ''' <summary>
    ''' Builds the map from several reference points in three passes: copy the measured crossings,
    ''' spread each measured hot column along the cold axis, then spread along the hot axis.
    ''' Interpolation works on the second-law ratio η kept in adblEta, and COP is recomputed as
    ''' COPmax × η, so the ideal model shapes the curve between and beyond the points. At least two
    ''' distinct cold temperatures and one hot temperature are needed; otherwise nothing is written.
    ''' </summary>
    Public Sub calcolaCopGuePuAnalitico(ByVal veTipoPompa As eTipoPompaCalore11300, _
                                        ByVal vlstCondRif As EcBindingList(Of clsCondRif), _
                                        ByVal vdblTempGen As Double, _
                                        ByRef radblCopGuePu(,,) As Double)
        ' These lists receive the sorted, distinct reference temperatures from getTempRiferimento;
        ' index 0 is the lowest.
        Dim aintθc As New List(Of Integer)
        Dim aintθf As New List(Of Integer)
        Dim intRig As Integer
        Dim intCol As Integer
        Dim intTh As Integer
        Dim intTf As Integer
        Dim adblEta(,) As Double ' rendimento di primo principio
        Dim objCondRif As clsCondRif
        Dim dblCopGueMax As Double
        Dim intTm As Integer
        Dim intTfMin As Integer
        Dim intTfMax As Integer
        Dim intθf_l As Integer
        Dim intθf_h As Integer
        Dim adblEtaf_l As Double
        Dim adblEtaf_h As Double

        ' ricavo gli incroci dei cop gue
        getTempRiferimento(vlstCondRif, aintθc, aintθf)

        ' se c'è almeno due curve si possono interpolare
        If aintθf.Count > 1 AndAlso aintθc.Count > 0 Then
            ' con i dati NOTI vado per incroci determinati
            intRig = POMPA_CAL_TEMP_MAX_SORG_FREDDA - POMPA_CAL_TEMP_MIN_SORG_FREDDA + 1
            intCol = POMPA_CAL_TEMP_MAX_SORG_CALDA - POMPA_CAL_TEMP_MIN_SORG_CALDA + 1
            ' adblEta mirrors the first two dimensions of the map (71 × 66) and starts at zero, so
            ' a crossing without a matching reference point reads η = 0 in later passes.
            ReDim adblEta(intRig - 1, intCol - 1)
            For intRig = 0 To adblEta.GetUpperBound(0)
                For intCol = 0 To adblEta.GetUpperBound(1)
                    adblEta(intRig, intCol) = 0
                Next
            Next

            ' ho solo gli incroci delle temperature delle condizioni di riferimento all'interno delle tabelle
            ' non ho estrapolazione dei coeff
            For Each intTh In aintθc
                ' Pass 1: every on-grid crossing of a reference hot and cold temperature takes
                ' COP/GUE and Pu straight from the matching point, and η from η_ii. A crossing
                ' with no point at that exact pair keeps whatever the array held, which is zero
                ' after initMatriceCopGuePu, and that value then feeds the interpolations.
                intCol = intTh - POMPA_CAL_TEMP_MIN_SORG_CALDA
                If 0 <= intCol AndAlso intCol < POMPA_CAL_TEMP_MAX_SORG_CALDA - POMPA_CAL_TEMP_MIN_SORG_CALDA + 1 Then
                    For Each intTf In aintθf
                        intRig = intTf - POMPA_CAL_TEMP_MIN_SORG_FREDDA
                        If 0 <= intRig AndAlso intRig < POMPA_CAL_TEMP_MAX_SORG_FREDDA - POMPA_CAL_TEMP_MIN_SORG_FREDDA + 1 Then
                            ' determino la condizione rif h,k da cui poter estrapolare tutti gli altri parametri
                            objCondRif = GetCondizioneRif(vlstCondRif, intTf, intTh)
                            If Not objCondRif Is Nothing Then
                                radblCopGuePu(intRig, intCol, POMPA_CAL_COP_GUE_IDX) = objCondRif.CopeGue
                                radblCopGuePu(intRig, intCol, POMPA_CAL_PU_IDX) = objCondRif.Pu

                                ' NON SI RIESCE A DETERMINARE IL FATTORE CORRETTIVO ETA
                                ' SI CONSIDERA QUELLO CORRISPONDENTE ALLA PRIMA DATA TEMPERATURA
                                adblEta(intRig, intCol) = η_ii(veTipoPompa, intTf, intTh, vdblTempGen, objCondRif.CopeGue)
                            End If
                        End If
                    Next
                End If
            Next

            ' estrapolazione lungo θf
            For Each intTh In aintθc
                ' sono all'interno del campo delle temp di mandata
                intCol = intTh - POMPA_CAL_TEMP_MIN_SORG_CALDA
                ' Pass 2: for each on-grid reference hot column, every cold row is filled. A row
                ' exactly at a reference cold temperature fails both the outside test and the
                ' strict bracket test, so it keeps its pass-1 values.
                If 0 <= intCol AndAlso intCol < POMPA_CAL_TEMP_MAX_SORG_CALDA - POMPA_CAL_TEMP_MIN_SORG_CALDA + 1 Then
                    ' estrapolazione lungo un fissato θh
                    For intRig = 0 To radblCopGuePu.GetUpperBound(0)
                        ' Row index back to temperature: row 0 is −25 °C and row 70 is 45 °C.
                        intTf = intRig + POMPA_CAL_TEMP_MIN_SORG_FREDDA
                        ' verifico che non sia all'interno di un range di temperature
                        If intTf < aintθf(0) OrElse aintθf(aintθf.Count - 1) < intTf Then
                            ' estrapolazione
                            intTm = 0
                            ' Below the lowest or above the highest reference cold temperature, η
                            ' is copied from that nearest reference row and COP follows COPmax at
                            ' the actual Tf. Pu is then COP times the absorbed power of the
                            ' nearest point, so absorbed power is held constant. Example: a
                            ' nearest point with Pu 10 and COP 4 gives 2.5, so a new COP of 3
                            ' yields Pu = 7.5.
                            If intTf < aintθf(0) Then
                                intTm = aintθf(0)
                            Else
                                intTm = aintθf(aintθf.Count - 1)
                            End If

                            intθf_l = intTm - POMPA_CAL_TEMP_MIN_SORG_FREDDA
                            If (0 <= intθf_l AndAlso intθf_l < POMPA_CAL_TEMP_MAX_SORG_FREDDA - POMPA_CAL_TEMP_MIN_SORG_FREDDA + 1) Then
                                adblEta(intRig, intCol) = adblEta(intθf_l, intCol)

                                ' si estrapola il cop gue alla cond rif più vicina
                                dblCopGueMax = calcoloCopGueMax(veTipoPompa, intTf, intTh, vdblTempGen)
                                radblCopGuePu(intRig, intCol, POMPA_CAL_COP_GUE_IDX) = dblCopGueMax * adblEta(intRig, intCol)

                                ' P.U. è quello della riga ad una temperatura interna
                                objCondRif = GetCondizioneRif(vlstCondRif, intTm, intTh)
                                If Not objCondRif Is Nothing Then
                                    radblCopGuePu(intRig, intCol, POMPA_CAL_PU_IDX) = radblCopGuePu(intRig, intCol, POMPA_CAL_COP_GUE_IDX) * _
                                                                                     objCondRif.PotAssorbita
                                End If
                            End If

                        Else
                            ' interpolazione
                            '                          Θf
                            '
                            '       Θfmin                    Θfmax
                            ' a----o------------x------------o----
                            '    l           i   j            h
                            intTfMin = aintθf(0)
                            ' The bracket search starts from the first two temperatures and takes
                            ' the first reference temperature greater than Tf, together with its
                            ' predecessor. Example with references −7, 2, 7, 12 and Tf = 4: the
                            ' bracket is 2…7 and the weight is (4 − 2)/5 = 0.4, so η = η(2) + 0.4
                            ' × (η(7) − η(2)). Pu is interpolated with the same weight.
                            intTfMax = aintθf(1)
                            For intteta = 1 To aintθf.Count - 1
                                If intTf < aintθf(intteta) Then
                                    intTfMin = aintθf(intteta - 1)
                                    intTfMax = aintθf(intteta)
                                    Exit For
                                End If
                            Next
                            If intTfMin < intTf AndAlso intTf < intTfMax Then
                                If intTfMax - intTfMin <> 0 Then
                                    ' interpolazione
                                    intθf_l = intTfMin - POMPA_CAL_TEMP_MIN_SORG_FREDDA
                                    intθf_h = intTfMax - POMPA_CAL_TEMP_MIN_SORG_FREDDA
                                    If (0 <= intθf_l AndAlso intθf_l < POMPA_CAL_TEMP_MAX_SORG_FREDDA - POMPA_CAL_TEMP_MIN_SORG_FREDDA + 1) AndAlso _
                                       (0 <= intθf_h AndAlso intθf_h < POMPA_CAL_TEMP_MAX_SORG_FREDDA - POMPA_CAL_TEMP_MIN_SORG_FREDDA + 1) Then
                                        adblEtaf_l = adblEta(intθf_l, intCol)
                                        adblEtaf_h = adblEta(intθf_h, intCol)

                                        ' Interpolazione 
                                        adblEta(intRig, intCol) = adblEtaf_l + (adblEtaf_h - adblEtaf_l) * (intTf - intTfMin) / (intTfMax - intTfMin)

                                        ' COP is not interpolated directly: the interpolated η is
                                        ' multiplied by COPmax at the actual Tf, so COP follows
                                        ' the ideal-cycle curve between the two reference rows.
                                        dblCopGueMax = calcoloCopGueMax(veTipoPompa, intTf, intTh, vdblTempGen)
                                        radblCopGuePu(intRig, intCol, POMPA_CAL_COP_GUE_IDX) = dblCopGueMax * adblEta(intRig, intCol)

                                        ' Interpolazione lineare del P.U. corrispondente alla temp alla minore ed alla maggiore temp
                                        radblCopGuePu(intRig, intCol, POMPA_CAL_PU_IDX) = radblCopGuePu(intθf_l, intCol, POMPA_CAL_PU_IDX) + _
                                                                                          (radblCopGuePu(intθf_h, intCol, POMPA_CAL_PU_IDX) - _
                                                                                           radblCopGuePu(intθf_l, intCol, POMPA_CAL_PU_IDX)) * _
                                                                                         (intTf - intTfMin) / (intTfMax - intTfMin)
                                    End If
                                End If
                            End If
                        End If ' interpolazione
                    Next ' lungo Θf
                End If ' lungo Θh
            Next

            ' STO AI L'ETA' può cambiare col variare della portata lato freddo 
            ' ammetto che non vari con θh

            ' estrapolazione lungo θh per ottenere il rendimento di primo principio
            For intCol = 0 To radblCopGuePu.GetUpperBound(1)
                intTh = intCol + POMPA_CAL_TEMP_MIN_SORG_CALDA
                ' controllo se sono all'interno o all'esterno
                ' estrapolazione lungo un fissato θactf
                ' verifico che non sia all'interno di un range di temperature
                If intTh < aintθc(0) OrElse aintθc(aintθc.Count - 1) < intTh Then
                    ' Estrapolazione
                    intTm = 0
                    ' Outside the reference hot range, η and Pu are copied row by row from the
                    ' nearest reference column, so Pu stays flat, while COP is recomputed with
                    ' COPmax at the new Tc. Here intθf_l holds a hot-side column index.
                    If intTh < aintθc(0) Then
                        intTm = aintθc(0)
                    Else
                        intTm = aintθc(aintθc.Count - 1)
                    End If

                    intθf_l = intTm - POMPA_CAL_TEMP_MIN_SORG_CALDA
                    If (0 <= intθf_l AndAlso intθf_l < POMPA_CAL_TEMP_MAX_SORG_CALDA - POMPA_CAL_TEMP_MIN_SORG_CALDA + 1) Then

                        For intRig = 0 To radblCopGuePu.GetUpperBound(0)
                            adblEta(intRig, intCol) = adblEta(intRig, intθf_l)

                            ' COP GUE corrispondente alla cond termica rif nella condizione di tf fredda corrente
                            intTf = POMPA_CAL_TEMP_MIN_SORG_FREDDA + intRig
                            dblCopGueMax = calcoloCopGueMax(veTipoPompa, intTf, intTh, vdblTempGen)
                            radblCopGuePu(intRig, intCol, POMPA_CAL_COP_GUE_IDX) = dblCopGueMax * adblEta(intRig, intCol)

                            ' Il Pu sempre quello corrispondente alla cond nella tabella dei PU noti di temperature rif
                            ' = accade se spingo troppo le tempratura di ritorno è che mi aumenta la potenza assorbita non la PU mi resta fissa
                            ' non posso dire cosa accade e quindi non bisogna andare in questo range di temperatura inferiori minori 
                            ' le condizioni di riferimento
                            radblCopGuePu(intRig, intCol, POMPA_CAL_PU_IDX) = radblCopGuePu(intRig, intθf_l, POMPA_CAL_PU_IDX)
                        Next
                    End If

                ElseIf aintθc.Count > 1 Then
                    ' Interpolazione
                    '                          Θh
                    '
                    '       Θcmin                    Θcmax
                    ' a----o------------x------------o----
                    '    l           i   j            h
                    intTfMin = aintθc(0)
                    ' Between two reference hot temperatures the same bracket search runs on
                    ' aintθc, and η and Pu are interpolated per row with weight (Th − low)/(high −
                    ' low). Example: references 35, 45, 55 and Th = 50 give the bracket 45…55 with
                    ' weight 0.5. With a single hot reference only the copy branch above can
                    ' apply.
                    intTfMax = aintθc(1)
                    For intteta = 1 To aintθc.Count - 1
                        If intTh < aintθc(intteta) Then
                            intTfMin = aintθc(intteta - 1)
                            intTfMax = aintθc(intteta)
                            Exit For
                        End If
                    Next
                    If intTfMin < intTh AndAlso intTh < intTfMax Then
                        If intTfMax - intTfMin <> 0 Then
                            ' interpolazione
                            intθf_l = intTfMin - POMPA_CAL_TEMP_MIN_SORG_CALDA
                            intθf_h = intTfMax - POMPA_CAL_TEMP_MIN_SORG_CALDA
                            If (0 <= intθf_l AndAlso intθf_l < POMPA_CAL_TEMP_MAX_SORG_CALDA - POMPA_CAL_TEMP_MIN_SORG_CALDA + 1) AndAlso _
                               (0 <= intθf_h AndAlso intθf_h < POMPA_CAL_TEMP_MAX_SORG_CALDA - POMPA_CAL_TEMP_MIN_SORG_CALDA + 1) Then

                                For intRig = 0 To radblCopGuePu.GetUpperBound(0)
                                    adblEtaf_l = adblEta(intRig, intθf_l)
                                    adblEtaf_h = adblEta(intRig, intθf_h)

                                    ' Interpolazione 
                                    adblEta(intRig, intCol) = adblEtaf_l + (adblEtaf_h - adblEtaf_l) * (intTh - intTfMin) / (intTfMax - intTfMin)

                                    intTf = POMPA_CAL_TEMP_MIN_SORG_FREDDA + intRig
                                    dblCopGueMax = calcoloCopGueMax(veTipoPompa, intTf, intTh, vdblTempGen)
                                    radblCopGuePu(intRig, intCol, POMPA_CAL_COP_GUE_IDX) = dblCopGueMax * adblEta(intRig, intCol)

                                    ' Pu sempre cmq di riferimento
                                    radblCopGuePu(intRig, intCol, POMPA_CAL_PU_IDX) = radblCopGuePu(intRig, intθf_l, POMPA_CAL_PU_IDX) + _
                                                                                     (radblCopGuePu(intRig, intθf_h, POMPA_CAL_PU_IDX) - _
                                                                                      radblCopGuePu(intRig, intθf_l, POMPA_CAL_PU_IDX)) * _
                                                                                     (intTh - intTfMin) / (intTfMax - intTfMin)
                                Next
                            End If
                        End If
                    End If
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' Map builder for engine-driven pumps, for which calcoloCopGueMax gives no ideal limit.
    ''' COP/GUE, Pu and absorbed power (slot 2) are interpolated or extrapolated linearly straight
    ''' from the reference points, with no η step. Preconditions and the order of passes match
    ''' calcolaCopGuePuAnalitico: crossings first, then the cold axis within each reference hot
    ''' column, then the hot axis.
    ''' </summary>
    Public Sub calcolaCopGuePuAnalitico_endotermico(ByVal vlstCondRif As EcBindingList(Of clsCondRif), _
                                                    ByRef radblCopGuePu(,,) As Double)
        Dim aintθc As New List(Of Integer)
        Dim aintθf As New List(Of Integer)
        Dim intRig As Integer
        Dim intCol As Integer
        Dim intTh As Integer
        Dim intTf As Integer
        Dim objCondRif As clsCondRif
        Dim intTm1 As Integer
        Dim intTm2 As Integer

        ' ricavo gli incroci dei cop gue
        getTempRiferimento(vlstCondRif, aintθc, aintθf)

        ' se c'è almeno due curve si possono interpolare
        If aintθf.Count > 1 AndAlso aintθc.Count > 0 Then
            ' con i dati NOTI vado per incroci determinati
            intRig = POMPA_CAL_TEMP_MAX_SORG_FREDDA - POMPA_CAL_TEMP_MIN_SORG_FREDDA + 1
            intCol = POMPA_CAL_TEMP_MAX_SORG_CALDA - POMPA_CAL_TEMP_MIN_SORG_CALDA + 1
            ' ho solo gli incroci delle temperature delle condizioni di riferimento all'interno delle tabelle
            ' non ho estrapolazione dei coeff
            For Each intTh In aintθc
                intCol = intTh - POMPA_CAL_TEMP_MIN_SORG_CALDA
                If 0 <= intCol AndAlso intCol < POMPA_CAL_TEMP_MAX_SORG_CALDA - POMPA_CAL_TEMP_MIN_SORG_CALDA + 1 Then
                    For Each intTf In aintθf
                        intRig = intTf - POMPA_CAL_TEMP_MIN_SORG_FREDDA
                        If 0 <= intRig AndAlso intRig < POMPA_CAL_TEMP_MAX_SORG_FREDDA - POMPA_CAL_TEMP_MIN_SORG_FREDDA + 1 Then
                            ' determino la condizione rif h,k da cui poter estrapolare tutti gli altri parametri
                            objCondRif = GetCondizioneRif(vlstCondRif, intTf, intTh)
                            If Not objCondRif Is Nothing Then
                                radblCopGuePu(intRig, intCol, POMPA_CAL_COP_GUE_IDX) = objCondRif.CopeGue
                                radblCopGuePu(intRig, intCol, POMPA_CAL_PU_IDX) = objCondRif.Pu
                                ' Slot 2 receives the absorbed power, which is Pu / CopeGue unless
                                ' the point has EditPotAssorbita set.
                                radblCopGuePu(intRig, intCol, POMPA_CAL_PU_ALTRI_IDX) = objCondRif.PotAssorbita
                            End If
                        End If
                    Next
                End If
            Next

            ' estrapolazione lungo θf
            For Each intTh In aintθc
                ' sono all'interno del campo delle temp di mandata
                intCol = intTh - POMPA_CAL_TEMP_MIN_SORG_CALDA
                If 0 <= intCol AndAlso intCol < POMPA_CAL_TEMP_MAX_SORG_CALDA - POMPA_CAL_TEMP_MIN_SORG_CALDA + 1 Then
                    ' estrapolazione lungo un fissato θh
                    For intRig = 0 To radblCopGuePu.GetUpperBound(0)
                        intTf = intRig + POMPA_CAL_TEMP_MIN_SORG_FREDDA
                        ' verifico che non sia all'interno di un range di temperature
                        If intTf < aintθf(0) OrElse aintθf(aintθf.Count - 1) < intTf Then
                            ' estrapolazione
                            intTm1 = 0
                            intTm2 = 0
                            ' Outside the cold reference range, the line through the two end
                            ' references is extended, so the weight falls outside 0…1. Example
                            ' with −7, 2, 7, 12: Tf = 20 uses 7 and 12 with weight (20 − 7)/5 =
                            ' 2.6, and Tf = −10 uses −7 and 2 with weight −3/9 ≈ −0.33. The entry
                            ' test guarantees at least two cold references, so index 1 and Count −
                            ' 2 exist.
                            If intTf < aintθf(0) Then
                                intTm1 = aintθf(0)
                                intTm2 = aintθf(1)
                            Else
                                intTm1 = aintθf(aintθf.Count - 2)
                                intTm2 = aintθf(aintθf.Count - 1)
                            End If

                            If intTm2 - intTm1 <> 0 Then
                                Dim intTf1_I As Integer = intTm1 - POMPA_CAL_TEMP_MIN_SORG_FREDDA
                                Dim intTf2_I As Integer = intTm2 - POMPA_CAL_TEMP_MIN_SORG_FREDDA
                                If (0 <= intTf1_I AndAlso intTf1_I < POMPA_CAL_TEMP_MAX_SORG_FREDDA - POMPA_CAL_TEMP_MIN_SORG_FREDDA + 1) AndAlso _
                                   (0 <= intTf2_I AndAlso intTf2_I < POMPA_CAL_TEMP_MAX_SORG_FREDDA - POMPA_CAL_TEMP_MIN_SORG_FREDDA + 1) Then
                                    Dim dblRap As Double = (intTf - intTm1) / (intTm2 - intTm1)
                                    Dim dblEffFrig1 As Double = radblCopGuePu(intTf1_I, intCol, POMPA_CAL_COP_GUE_IDX)
                                    Dim dblEffFrig2 As Double = radblCopGuePu(intTf2_I, intCol, POMPA_CAL_COP_GUE_IDX)

                                    radblCopGuePu(intRig, intCol, POMPA_CAL_COP_GUE_IDX) = dblEffFrig1 + (dblEffFrig2 - dblEffFrig1) * dblRap

                                    Dim dblPuFrig1 As Double = radblCopGuePu(intTf1_I, intCol, POMPA_CAL_PU_IDX)
                                    Dim dblPuFrig2 As Double = radblCopGuePu(intTf2_I, intCol, POMPA_CAL_PU_IDX)

                                    radblCopGuePu(intRig, intCol, POMPA_CAL_PU_IDX) = dblPuFrig1 + (dblPuFrig2 - dblPuFrig1) * dblRap

                                    ' Pu sempre cmq di riferimento
                                    Dim dblPu_ALtriFrig1 As Double = radblCopGuePu(intTf1_I, intCol, POMPA_CAL_PU_ALTRI_IDX)
                                    Dim dblPu_ALtriFrig2 As Double = radblCopGuePu(intTf2_I, intCol, POMPA_CAL_PU_ALTRI_IDX)

                                    radblCopGuePu(intRig, intCol, POMPA_CAL_PU_ALTRI_IDX) = dblPu_ALtriFrig1 + (dblPu_ALtriFrig2 - dblPu_ALtriFrig1) * dblRap
                                End If
                            End If

                        Else
                            ' interpolazione
                            '                          Θf
                            '
                            '       Θfmin                    Θfmax
                            ' a----o------------x------------o----
                            '    l           i   j            h
                            intTm1 = aintθf(0)
                            ' Inside the range the bracket search picks the surrounding pair, and
                            ' COP, Pu and slot 2 all share the same weight dblRap.
                            intTm2 = aintθf(1)
                            For intteta = 1 To aintθf.Count - 1
                                If intTf < aintθf(intteta) Then
                                    intTm1 = aintθf(intteta - 1)
                                    intTm2 = aintθf(intteta)
                                    Exit For
                                End If
                            Next
                            If intTm1 < intTf AndAlso intTf < intTm2 Then
                                If intTm2 - intTm1 <> 0 Then
                                    ' interpolazione
                                    Dim intTf1_I As Integer = intTm1 - POMPA_CAL_TEMP_MIN_SORG_FREDDA
                                    Dim intTf2_I As Integer = intTm2 - POMPA_CAL_TEMP_MIN_SORG_FREDDA
                                    If (0 <= intTf1_I AndAlso intTf1_I < POMPA_CAL_TEMP_MAX_SORG_FREDDA - POMPA_CAL_TEMP_MIN_SORG_FREDDA + 1) AndAlso _
                                       (0 <= intTf2_I AndAlso intTf2_I < POMPA_CAL_TEMP_MAX_SORG_FREDDA - POMPA_CAL_TEMP_MIN_SORG_FREDDA + 1) Then
                                        Dim dblRap As Double = (intTf - intTm1) / (intTm2 - intTm1)
                                        Dim dblEffFrig1 As Double = radblCopGuePu(intTf1_I, intCol, POMPA_CAL_COP_GUE_IDX)
                                        Dim dblEffFrig2 As Double = radblCopGuePu(intTf2_I, intCol, POMPA_CAL_COP_GUE_IDX)

                                        radblCopGuePu(intRig, intCol, POMPA_CAL_COP_GUE_IDX) = dblEffFrig1 + (dblEffFrig2 - dblEffFrig1) * dblRap

                                        Dim dblPuFrig1 As Double = radblCopGuePu(intTf1_I, intCol, POMPA_CAL_PU_IDX)
                                        Dim dblPuFrig2 As Double = radblCopGuePu(intTf2_I, intCol, POMPA_CAL_PU_IDX)

                                        radblCopGuePu(intRig, intCol, POMPA_CAL_PU_IDX) = dblPuFrig1 + (dblPuFrig2 - dblPuFrig1) * dblRap

                                        ' Pu sempre cmq di riferimento
                                        Dim dblPu_ALtriFrig1 As Double = radblCopGuePu(intTf1_I, intCol, POMPA_CAL_PU_ALTRI_IDX)
                                        Dim dblPu_ALtriFrig2 As Double = radblCopGuePu(intTf2_I, intCol, POMPA_CAL_PU_ALTRI_IDX)

                                        radblCopGuePu(intRig, intCol, POMPA_CAL_PU_ALTRI_IDX) = dblPu_ALtriFrig1 + (dblPu_ALtriFrig2 - dblPu_ALtriFrig1) * dblRap

                                    End If
                                End If
                            End If
                        End If ' interpolazione
                    Next ' lungo Θf
                End If ' lungo Θh
            Next

            ' Pass 3 along the hot axis, again reading the reference columns completed by the
            ' cold-axis pass.
            For intCol = 0 To radblCopGuePu.GetUpperBound(1)
                intTh = intCol + POMPA_CAL_TEMP_MIN_SORG_CALDA
                ' controllo se sono all'interno o all'esterno
                ' estrapolazione lungo un fissato θactf
                ' verifico che non sia all'interno di un range di temperature
                If intTh < aintθc(0) OrElse aintθc(aintθc.Count - 1) < intTh Then
                    ' With only one reference hot temperature there is no slope, so that column is
                    ' copied unchanged into every other column.
                    If aintθc.Count = 1 Then
                        Dim intTh_I As Integer = aintθc(0) - POMPA_CAL_TEMP_MIN_SORG_CALDA
                        If (0 <= intTh_I AndAlso intTh_I < POMPA_CAL_TEMP_MAX_SORG_CALDA - POMPA_CAL_TEMP_MIN_SORG_CALDA + 1) Then
                            For intRig = 0 To radblCopGuePu.GetUpperBound(0)
                                ' eta
                                Dim dblCop_Gue_Th_k As Double = radblCopGuePu(intRig, intTh_I, POMPA_CAL_COP_GUE_IDX)
                                radblCopGuePu(intRig, intCol, POMPA_CAL_COP_GUE_IDX) = dblCop_Gue_Th_k

                                ' Pu
                                Dim dblPu_Th_k As Double = radblCopGuePu(intRig, intTh_I, POMPA_CAL_PU_IDX)
                                radblCopGuePu(intRig, intCol, POMPA_CAL_PU_IDX) = dblPu_Th_k

                                ' Pu_Altri
                                Dim dblPu_Altri_Th_k As Double = radblCopGuePu(intRig, intTh_I, POMPA_CAL_PU_ALTRI_IDX)
                                radblCopGuePu(intRig, intCol, POMPA_CAL_PU_ALTRI_IDX) = dblPu_Altri_Th_k
                            Next
                        End If
                    Else
                        ' Estrapolazione
                        ' Individuo le due temp piu vicine a quella calcolata
                        intTm1 = 0
                        intTm2 = 0
                        ' With two or more hot references, the end pair is extended linearly as on
                        ' the cold axis. Example: references 35, 45, 55 and Th = 65 use 45 and 55
                        ' with weight (65 − 45)/10 = 2.
                        If intTh < aintθc(0) Then
                            intTm1 = aintθc(0)
                            intTm2 = aintθc(1)
                        Else
                            intTm1 = aintθc(aintθc.Count - 2)
                            intTm2 = aintθc(aintθc.Count - 1)
                        End If

                        If intTm2 - intTm1 <> 0 Then
                            Dim intTh1_I As Integer = intTm1 - POMPA_CAL_TEMP_MIN_SORG_CALDA
                            Dim intTh2_I As Integer = intTm2 - POMPA_CAL_TEMP_MIN_SORG_CALDA
                            If (0 <= intTh1_I AndAlso intTh1_I < POMPA_CAL_TEMP_MAX_SORG_CALDA - POMPA_CAL_TEMP_MIN_SORG_CALDA + 1) AndAlso _
                               (0 <= intTh2_I AndAlso intTh2_I < POMPA_CAL_TEMP_MAX_SORG_CALDA - POMPA_CAL_TEMP_MIN_SORG_CALDA + 1) Then
                                Dim dblRap As Double = (intTh - intTm1) / (intTm2 - intTm1)
                                For intRig = 0 To radblCopGuePu.GetUpperBound(0)
                                    ' eta
                                    Dim dblEta_Th1 As Double = radblCopGuePu(intRig, intTh1_I, POMPA_CAL_COP_GUE_IDX)
                                    Dim dblEta_Th2 As Double = radblCopGuePu(intRig, intTh2_I, POMPA_CAL_COP_GUE_IDX)

                                    radblCopGuePu(intRig, intCol, POMPA_CAL_COP_GUE_IDX) = dblEta_Th1 + (dblEta_Th2 - dblEta_Th1) * dblRap

                                    ' Pu
                                    Dim dblPu_Th1 As Double = radblCopGuePu(intRig, intTh1_I, POMPA_CAL_PU_IDX)
                                    Dim dblPu_Th2 As Double = radblCopGuePu(intRig, intTh2_I, POMPA_CAL_PU_IDX)

                                    radblCopGuePu(intRig, intCol, POMPA_CAL_PU_IDX) = dblPu_Th1 + (dblPu_Th2 - dblPu_Th1) * dblRap

                                    ' Pu_ALtri
                                    Dim dblPu_Alri_Th1 As Double = radblCopGuePu(intRig, intTh1_I, POMPA_CAL_PU_ALTRI_IDX)
                                    Dim dblPu_Alri_Th2 As Double = radblCopGuePu(intRig, intTh2_I, POMPA_CAL_PU_ALTRI_IDX)

                                    radblCopGuePu(intRig, intCol, POMPA_CAL_PU_ALTRI_IDX) = dblPu_Alri_Th1 + (dblPu_Alri_Th2 - dblPu_Alri_Th1) * dblRap
                                Next
                            End If
                        End If

                    End If

                ElseIf aintθc.Count > 1 Then
                    ' Interpolazione
                    '                          Θh
                    '
                    '       Θcmin                    Θcmax
                    ' a----o------------x------------o----
                    '    l           i   j            h
                    intTm1 = aintθc(0)
                    ' Columns strictly between two reference hot temperatures are interpolated
                    ' from the bracketing pair; the reference columns themselves fail the strict
                    ' test and are kept.
                    intTm2 = aintθc(1)
                    For intteta = 1 To aintθc.Count - 1
                        If intTh < aintθc(intteta) Then
                            intTm1 = aintθc(intteta - 1)
                            intTm2 = aintθc(intteta)
                            Exit For
                        End If
                    Next
                    If intTm1 < intTh AndAlso intTh < intTm2 Then
                        If intTm2 - intTm1 <> 0 Then
                            ' interpolazione
                            Dim intTh1_I As Integer = intTm1 - POMPA_CAL_TEMP_MIN_SORG_CALDA
                            Dim intTh2_I As Integer = intTm2 - POMPA_CAL_TEMP_MIN_SORG_CALDA
                            If (0 <= intTh1_I AndAlso intTh1_I < POMPA_CAL_TEMP_MAX_SORG_CALDA - POMPA_CAL_TEMP_MIN_SORG_CALDA + 1) AndAlso _
                               (0 <= intTh2_I AndAlso intTh2_I < POMPA_CAL_TEMP_MAX_SORG_CALDA - POMPA_CAL_TEMP_MIN_SORG_CALDA + 1) Then
                                Dim dblRap As Double = (intTh - intTm1) / (intTm2 - intTm1)
                                For intRig = 0 To radblCopGuePu.GetUpperBound(0)
                                    ' eta
                                    ' Interpolazione 
                                    Dim dblEta_Th1 As Double = radblCopGuePu(intRig, intTh1_I, POMPA_CAL_COP_GUE_IDX)
                                    Dim dblEta_Th2 As Double = radblCopGuePu(intRig, intTh2_I, POMPA_CAL_COP_GUE_IDX)

                                    radblCopGuePu(intRig, intCol, POMPA_CAL_COP_GUE_IDX) = dblEta_Th1 + (dblEta_Th2 - dblEta_Th1) * dblRap

                                    ' Pu
                                    Dim dgblPu_Th1 As Double = radblCopGuePu(intRig, intTh1_I, POMPA_CAL_PU_IDX)
                                    Dim dgblPu_Th2 As Double = radblCopGuePu(intRig, intTh2_I, POMPA_CAL_PU_IDX)

                                    radblCopGuePu(intRig, intCol, POMPA_CAL_PU_IDX) = dgblPu_Th1 + (dgblPu_Th2 - dgblPu_Th1) * dblRap

                                    ' Pu_Altri
                                    Dim dgblPu_Altri_Th1 As Double = radblCopGuePu(intRig, intTh1_I, POMPA_CAL_PU_ALTRI_IDX)
                                    Dim dgblPu_Altri_Th2 As Double = radblCopGuePu(intRig, intTh2_I, POMPA_CAL_PU_ALTRI_IDX)

                                    radblCopGuePu(intRig, intCol, POMPA_CAL_PU_ALTRI_IDX) = dgblPu_Altri_Th1 + (dgblPu_Altri_Th2 - dgblPu_Altri_Th1) * dblRap
                                Next
                            End If
                        End If
                    End If
                End If
            Next

        End If
    End Sub


    ''' <summary>
    ''' Second-law ratio: the given COP/GUE divided by the ideal value from calcoloCopGueMax at the
    ''' same temperatures. It returns 0 when the ideal value is 0, as for engine-driven pumps.
    ''' Example: an electric COP of 4 at 7/35 °C gives 4 / 11.005 ≈ 0.363.
    ''' </summary>
    Private Function η_ii(ByVal veTipoPompaCalore As eTipoPompaCalore11300, _
                          ByVal vintθf As Integer, _
                          ByVal vintθc As Integer, _
                          ByVal vdθgen As Double, _
                          ByVal vdCopGue As Double) As Double
        Dim dblResult As Double = 0
        Dim dblηmax As Double

        dblηmax = calcoloCopGueMax(veTipoPompaCalore, vintθf, vintθc, vdθgen)
        If dblηmax <> 0 Then
            dblResult = vdCopGue / dblηmax
        End If

        Return dblResult
    End Function

    ''' <summary>
    ''' Ideal COP/GUE with temperatures converted to kelvin by adding 273.15. The lift θc − θf is
    ''' floored at 4 K, so a smaller or negative lift uses 4. Electric: (θc + 273.15)/Δθ.
    ''' Absorption: (θc + 273.15)/(θgen + 273.15) × (θgen − θf)/Δθ. Engine-driven pumps return 0.
    ''' </summary>
    Private Function calcoloCopGueMax(ByVal veTipoPompaCalore As eTipoPompaCalore11300, ByVal vintθf As Integer, _
                                 ByVal vintθc As Integer, ByVal vdθgen As Double) As Double
        Dim dblCopGueMax As Double = 0
        Dim dblΔθh_F As Double
        Dim dblΔθhmin_F As Double = 4

        ' Formule (166) e (167) della UNI TS 11300-4 appendici D
        ' l'equazione 166 è stata modificata in modo da accettare anche dei delta negativi
        dblΔθh_F = System.Math.Max((vintθc - vintθf), dblΔθhmin_F) ' NOTARE differenze di temperature
        ' Examples: electric at θf = 7 and θc = 35 gives 308.15/28 ≈ 11.01. At θf = 20 and θc = 15
        ' the lift is floored to 4, giving 288.15/4 ≈ 72.04. Absorption with θgen = 180 at 7/35
        ' gives 308.15/453.15 × 173/28 ≈ 4.20.
        Select Case veTipoPompaCalore
            Case eTipoPompaCalore11300.Elettrica
                If dblΔθh_F <> 0 Then
                    dblCopGueMax = (vintθc + 273.15) / dblΔθh_F
                End If

            Case eTipoPompaCalore11300.AdAssorbimentoAFuocoDiretto
                Dim dblruoh As Double = (vdθgen + 273.15) ' NOTARE sommare i 273,15 per portare in kyvin
                If dblΔθh_F <> 0 AndAlso dblruoh <> 0 Then
                    dblCopGueMax = _
                        (vintθc + 273.15) / dblruoh * ((vdθgen - vintθf) / dblΔθh_F) ' NOTARE sempre gradi kelvin
                End If
            Case eTipoPompaCalore11300.AzionataDaMotoreEndotermico
                ' non sono definite nella UNI TS 11300-4 appendice D seconda parte
                ' pag 97 della UNI TS 11300-4
        End Select

        Return dblCopGueMax
    End Function

    ''' <summary>
    ''' Appends each distinct TempSorgCalda and TempSorgFredda of the reference points to the two
    ''' lists the caller passed in, then sorts each ascending. The lists are expected to start
    ''' empty, because entries already present also count as duplicates. An empty reference list
    ''' leaves both lists empty, and the callers then skip all computation.
    ''' </summary>
    Private Sub getTempRiferimento(ByVal vlstCondRif As EcBindingList(Of clsCondRif), _
                                   ByVal vlstθc As List(Of Integer), _
                                   ByVal vlstθf As List(Of Integer))
        Dim intθc As Integer
        Dim intθf As Integer
        Dim blnScambiato As Boolean

        For Each objCondRif As clsCondRif In vlstCondRif
            intθc = objCondRif.TempSorgCalda
            ' Contains keeps each temperature once, so three points at 35 °C hot contribute a
            ' single 35.
            If Not vlstθc.Contains(intθc) Then
                vlstθc.Add(intθc)
            End If
            intθf = objCondRif.TempSorgFredda
            If Not vlstθf.Contains(intθf) Then
                vlstθf.Add(intθf)
            End If
        Next

        ' ordino θc in modo crescente
        If vlstθc.Count > 1 Then
            ' Bubble sort: passes repeat until one makes no swap. Example: 12, −7, 2 becomes −7,
            ' 12, 2, then −7, 2, 12 in the first pass, and the second pass swaps nothing and ends
            ' the loop.
            blnScambiato = True
            While blnScambiato
                blnScambiato = False
                For l_σ As Integer = 0 To vlstθc.Count - 2
                    Dim intTmp_θc1 As Integer = vlstθc(l_σ)
                    Dim intTmp_θc2 As Integer = vlstθc(l_σ + 1)
                    If intTmp_θc1 > intTmp_θc2 Then
                        vlstθc(l_σ) = intTmp_θc2
                        vlstθc(l_σ + 1) = intTmp_θc1
                        blnScambiato = True
                    End If
                Next
            End While
        End If
        ' ordino θf in modo crescente
        If vlstθf.Count > 1 Then
            blnScambiato = True
            While blnScambiato
                blnScambiato = False
                For l_io As Integer = 0 To vlstθf.Count - 2
                    Dim intTmp_θf1 As Integer = vlstθf(l_io)
                    Dim intTmp_θf2 As Integer = vlstθf(l_io + 1)
                    If intTmp_θf1 > intTmp_θf2 Then
                        vlstθf(l_io) = intTmp_θf2
                        vlstθf(l_io + 1) = intTmp_θf1
                        blnScambiato = True
                    End If
                Next

            End While

        End If

    End Sub

    ''' <summary>
    ''' Linear search that returns the first reference point whose two temperatures equal the given
    ''' pair, or Nothing when none matches. With duplicate pairs, the earlier entry wins.
    ''' </summary>
    Private Function GetCondizioneRif(ByVal vlstCondRif As EcBindingList(Of clsCondRif), _
                                      ByVal vintθf_rif As Integer, _
                                      ByVal vintθc_rif As Integer) As clsCondRif
        GetCondizioneRif = Nothing
        For Each objCondRif As clsCondRif In vlstCondRif
            If objCondRif.TempSorgCalda = vintθc_rif AndAlso objCondRif.TempSorgFredda = vintθf_rif Then
                Return objCondRif
            End If
        Next
    End Function

    ''' <summary>
    ''' Fills the two arrays with standard reference temperatures for the given source types and
    ''' service, and returns True on every path. Both arrays are reset to empty first, so any
    ''' combination not listed comes back as an empty array. A mask equal to SERVIZIO_ACS alone
    ''' selects the hot-water table; any other mask with the heating bit selects the heating table;
    ''' a mask with neither bit leaves both arrays empty.
    ''' </summary>
    Public Function GetTempFreddeCaldeCalcoloAnaliticoCOP_GUE( _
                            ByVal veTipoSorgFredda As eTipoSorgenteFredda11300, _
                            ByVal veTipoSorgCalda As eTipoSorgenteCalda11300, _
                            ByVal vintServizi As UInt32, _
                            ByRef raintθf() As Integer, _
                            ByRef raintθc() As Integer) As Boolean
        ' restituisce False se i dati non sono validi
        raintθf = New Integer() {}
        raintθc = New Integer() {}

        ' individuazione delle temperature delle sorgenti fredde
        If vintServizi = SERVIZIO_ACS Then
            ' temp sorg fredde per la produzione solo di A.C.S.
            Select Case veTipoSorgFredda
                ' Water-type cold sources use 5, 10 and 15 °C, the last taken from
                ' POMPA_CAL_TEMP_MIN_SORG_CALDA (15). The heating branch repeats the same list.
                Case eTipoSorgenteFredda11300.AcquaFaldaMareLagoFiume, _
                     eTipoSorgenteFredda11300.AcqueRisultaLiquamiBio, _
                     eTipoSorgenteFredda11300.LiquamiUrbani
                    ReDim raintθf(2)
                    raintθf(0) = 5
                    raintθf(1) = 10
                    raintθf(2) = POMPA_CAL_TEMP_MIN_SORG_CALDA
                ' Air sources for hot water use 7, 15, 20 and 35 °C. Ground sources use −5, 0, 5
                ' and 10 °C in both services.
                Case eTipoSorgenteFredda11300.AriaEsterna, _
                     eTipoSorgenteFredda11300.AriaInterna, _
                     eTipoSorgenteFredda11300.AriaInternaEspulsione
                    ReDim raintθf(3)
                    raintθf(0) = 7
                    raintθf(1) = POMPA_CAL_TEMP_MIN_SORG_CALDA
                    raintθf(2) = 20
                    raintθf(3) = 35
                Case eTipoSorgenteFredda11300.TerrenoClimaPerturbato, _
                     eTipoSorgenteFredda11300.TerrenoNonClimaPerturbato
                    ReDim raintθf(3)
                    raintθf(0) = -5
                    raintθf(1) = 0
                    raintθf(2) = 5
                    raintθf(3) = 10
            End Select

            ' individuazione delle temperature delle sorgenti calde
            Select Case veTipoSorgCalda
                ' In hot-water-only mode only AcquaCaldaSanitaria gets a hot temperature (55 °C);
                ' every other hot-source type leaves raintθc empty.
                Case eTipoSorgenteCalda11300.AcquaCaldaSanitaria
                    ReDim raintθc(0)
                    raintθc(0) = 55
            End Select

        ElseIf (vintServizi And SERVIZIO_RISCALDAMENTO) <> 0 Then
            ' The bitwise And tests only the heating bit, so masks 1 and 3 both land here.
            Select Case veTipoSorgFredda
                Case eTipoSorgenteFredda11300.AcquaFaldaMareLagoFiume, _
                     eTipoSorgenteFredda11300.AcqueRisultaLiquamiBio, _
                     eTipoSorgenteFredda11300.LiquamiUrbani
                    ReDim raintθf(2)
                    raintθf(0) = 5
                    raintθf(1) = 10
                    raintθf(2) = POMPA_CAL_TEMP_MIN_SORG_CALDA
                Case eTipoSorgenteFredda11300.AriaEsterna, _
                     eTipoSorgenteFredda11300.AriaInterna, _
                     eTipoSorgenteFredda11300.AriaInternaEspulsione
                    ' For heating, air sources use −7, 2, 7 and 12 °C instead of the hot-water
                    ' list.
                    ReDim raintθf(3)
                    raintθf(0) = -7
                    raintθf(1) = 2
                    raintθf(2) = 7
                    raintθf(3) = 12
                Case eTipoSorgenteFredda11300.TerrenoClimaPerturbato, _
                     eTipoSorgenteFredda11300.TerrenoNonClimaPerturbato
                    ReDim raintθf(3)
                    raintθf(0) = -5
                    raintθf(1) = 0
                    raintθf(2) = 5
                    raintθf(3) = 10
            End Select

            ' individuazione delle temperature delle sorgenti calde
            Select Case veTipoSorgCalda
                ' Water-side hot sources get 35, 45 and 55 °C, with the middle value taken from
                ' POMPA_CAL_TEMP_MAX_SORG_FREDDA (45). Room-air heating gets 20 °C alone.
                Case eTipoSorgenteCalda11300.AcquaImpianto, eTipoSorgenteCalda11300.AcquaCaldaSanitaria
                    ReDim raintθc(2)
                    raintθc(0) = 35
                    raintθc(1) = POMPA_CAL_TEMP_MAX_SORG_FREDDA
                    raintθc(2) = 55
                Case eTipoSorgenteCalda11300.AriaRiscAmbienti
                    ReDim raintθc(0)
                    raintθc(0) = 20
                Case Else
                    ' troppi casi non previsti
            End Select
        Else
            ' la funzione viene chiamata dopo averne determinato I SERVIZI
            ' non ci saranno casi in cui il servizio non è ammissibile e quindi
            ' non ci saranno valori restituiti. Nella formula α=κσ staremo sempre 
            ' all'interno dei casi gestiti
        End If

        ' Because True is returned even when the arrays stay empty, only the array lengths show
        ' whether a combination was handled.
        Return True
    End Function

    ''' <summary>
    ''' Part-load correction ratio built from the nominal minimum 0.1 × vintIdxCr and the unit's
    ''' minimum modulation vdblFmin, with vdblFattCorr weighting the loss. Air heating sources use a
    ''' linear form and water sources the ratio form of (172). A modulating unit whose vdblFmin is
    ''' at or below the nominal minimum gets 1. Any path that sets nothing returns 0.
    ''' </summary>
    Public Function CalcFcorr(ByVal veTipoSorgenteCalda As eTipoSorgenteCalda11300, _
                              ByVal veModFunz As eModFunzPompaCalore11300, _
                              ByVal vdblFattCorr As Double, _
                              ByVal vintIdxCr As Integer, _
                              ByVal vdblFmin As Double) As Double
        Dim dblRapEffettCorr As Double = 0
        Dim dblFminNom As Double

        dblFminNom = FATT_CORR_POMPA_CALORE_SORG_CALDA_ACQUA * vintIdxCr

        Select Case veTipoSorgenteCalda
            Case eTipoSorgenteCalda11300.AriaRiscAmbienti

                Select Case veModFunz
                    Case eModFunzPompaCalore11300.UnitaOnOff
                        ' Example: index 3 gives a nominal minimum of 0.3, so with vdblFattCorr
                        ' 0.25 an on/off unit gets 1 − 0.25 × 0.7 = 0.825.
                        dblRapEffettCorr = 1 - vdblFattCorr * (1 - dblFminNom)
                    Case eModFunzPompaCalore11300.UnitaModulanti
                        If vdblFmin <= dblFminNom Then
                            dblRapEffettCorr = 1
                        ElseIf vdblFmin <> 0 Then
                            ' Example: index 3, vdblFmin 0.5 and vdblFattCorr 0.25 give 0.3/0.5 =
                            ' 0.6, and the result is 1 − 0.25 × 0.4 = 0.9.
                            dblRapEffettCorr = 1 - vdblFattCorr * (1 - (dblFminNom / vdblFmin))
                        End If
                End Select
            Case eTipoSorgenteCalda11300.AcquaImpianto, eTipoSorgenteCalda11300.AcquaCaldaSanitaria
                Select Case veModFunz
                    Case eModFunzPompaCalore11300.UnitaOnOff
                        ' (172)
                        Dim dblFmin As Double = (1 - vdblFattCorr) * dblFminNom + vdblFattCorr
                        If dblFmin <> 0 Then
                            dblRapEffettCorr = dblFminNom / dblFmin
                        End If
                    Case eModFunzPompaCalore11300.UnitaModulanti
                        If vdblFmin <= dblFminNom Then
                            dblRapEffettCorr = 1
                        ElseIf vdblFmin <> 0 Then
                            ' The modulating water case applies the same form to the ratio
                            ' dblFminNom / vdblFmin. Example: index 3, vdblFmin 0.5 and
                            ' vdblFattCorr 0.1 give 0.6, then 0.9 × 0.6 + 0.1 = 0.64, and the
                            ' result is 0.6/0.64 = 0.9375.
                            Dim dblTmp As Double = dblFminNom / vdblFmin
                            Dim dblFmin1 As Double = (1 - vdblFattCorr) * dblTmp + vdblFattCorr
                            If dblFmin1 <> 0 Then
                                dblRapEffettCorr = dblTmp / dblFmin1
                            End If
                        End If
                End Select
        End Select


        Return dblRapEffettCorr
    End Function

    ''' <summary>
    ''' Uses the same Cd tables and threshold as CalcFattCd but without the pump-type switch, so it
    ''' returns a table value for any pump. vintIdxCr must be 0…9 to index the tables. An on/off
    ''' unit always reads the first table; a modulating unit gets 1 at or below the threshold 0.1 +
    ''' 0.1 × vintIdxCr and the second table above it.
    ''' </summary>
    Public Function CalcCd(ByVal veModFunz As eModFunzPompaCalore11300, _
                                     ByVal vintIdxCr As Integer, _
                                     ByVal vdblFmin As Double) As Double
        Dim dblCd As Double = 0
        Dim sngCd_FattMin05(9) As Single
        Dim sngCd_FattMin07(9) As Single
        Dim dblFmin As Double

        sngCd_FattMin05(0) = 0.68
        sngCd_FattMin05(1) = 0.77
        sngCd_FattMin05(2) = 0.84
        sngCd_FattMin05(3) = 0.89
        sngCd_FattMin05(4) = 0.92
        sngCd_FattMin05(5) = 0.95
        sngCd_FattMin05(6) = 0.97
        sngCd_FattMin05(7) = 0.99
        sngCd_FattMin05(8) = 1
        sngCd_FattMin05(9) = 1

        sngCd_FattMin07(0) = 0.72
        sngCd_FattMin07(1) = 0.81
        sngCd_FattMin07(2) = 0.88
        sngCd_FattMin07(3) = 0.93
        sngCd_FattMin07(4) = 0.97
        sngCd_FattMin07(5) = 0.99
        sngCd_FattMin07(6) = 1
        sngCd_FattMin07(7) = 1
        sngCd_FattMin07(8) = 1
        sngCd_FattMin07(9) = 1

        Select Case veModFunz
            Case eModFunzPompaCalore11300.UnitaOnOff
                dblCd = sngCd_FattMin05(vintIdxCr)
            Case eModFunzPompaCalore11300.UnitaModulanti
                ' Example: index 2 gives a threshold of about 0.3, so vdblFmin 0.2 returns 1 and
                ' vdblFmin 0.5 returns about 0.88, a Single widened to Double.
                dblFmin = FATT_CORR_POMPA_CALORE_SORG_CALDA_ACQUA + FATT_CORR_POMPA_CALORE_SORG_CALDA_ACQUA * vintIdxCr
                If vdblFmin <= dblFmin Then ' formula 180 UNI TS 11300-4
                    dblCd = 1
                Else
                    dblCd = sngCd_FattMin07(vintIdxCr)
                End If
        End Select

        Return dblCd
    End Function

    ''' <summary>
    ''' Scales the given 25/25 performance by a fixed factor per index, with separate columns for
    ''' water-side and air-side condensers. Only indices 4…9 are handled; any other index, or an
    ''' unmatched source type, returns 0. Example: index 7 with 3.0 gives 3.0 × 0.71 = 2.13 on the
    ''' water side and 3.0 × 0.5 = 1.5 on the air side.
    ''' </summary>
    Public Function CalcPrestEER(ByVal vintIdx As Integer, _
                                 ByVal vdblPrest25 As Double, _
                                 ByVal veTipoSorgInt As eTipoSorgenteEsternaInterna) As Double
        ' Tab 4.38
        ' NOTA: vdblPrest25 DEVE essere la prestazione al carico 25/25 nominale per lo specifico valore di EER

        Dim dblCop_MN As Double = 0
        If vintIdx >= 4 AndAlso vintIdx <= 9 Then
            Select Case veTipoSorgInt
                Case eTipoSorgenteEsternaInterna.Acqua ' Temperatura del condensatore (lato acqua) costante 26°C
                    Select Case vintIdx
                        Case 4 : dblCop_MN = vdblPrest25 * 0.95
                        Case 5 : dblCop_MN = vdblPrest25 * 0.94
                        Case 6 : dblCop_MN = vdblPrest25 * 0.87
                        Case 7 : dblCop_MN = vdblPrest25 * 0.71
                        Case 8 : dblCop_MN = vdblPrest25 * 0.46
                        Case 9 : dblCop_MN = vdblPrest25 * 0.29
                    End Select
                Case eTipoSorgenteEsternaInterna.Aria ' Temperatura del condensatore (lato aria) variabile
                    Select Case vintIdx
                        Case 4 : dblCop_MN = vdblPrest25 * 0.94
                        Case 5 : dblCop_MN = vdblPrest25 * 0.85
                        Case 6 : dblCop_MN = vdblPrest25 * 0.73
                        Case 7 : dblCop_MN = vdblPrest25 * 0.5
                        Case 8 : dblCop_MN = vdblPrest25 * 0.26
                        Case 9 : dblCop_MN = vdblPrest25 * 0.14
                    End Select
            End Select
        End If

        Return dblCop_MN
    End Function
End Module
