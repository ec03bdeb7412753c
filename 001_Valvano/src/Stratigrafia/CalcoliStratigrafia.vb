' Computes thermal and hygrometric figures of a layered building element held as a list of Strato
' layers: thickness, areal mass, vapour permeance, thermal resistance and transmittance, surface
' resistances, and transmittances for elements with a radiant pipe panel or a ventilated cavity.
' Layer lists are walked from the first item, or from the last for eSof elements. Every sum that
' includes vdRs_i adds it at the starting end of that walk, so this convention decides which side
' counts as inner in every split. TrasmittanzaStruttura inverts the resistance from
' ResTermSupStruttura, which chooses between ResStrOpaca and the ventilation-weighted
' ResStrOpacaInterDV. All series sums take conductivity from CalcLambda, which reads the
' module-wide AbilCorrCondMagg and correction percentages, so those must be set before
' calculating; non-ventilated cavities are interpolated in RsInterNV, and the per-layer Calcola*
' functions return -1 where a figure does not apply.
Imports System.Math

Namespace Stratigrafia

	''' <summary>
	''' Gestisce i calcoli relativi alla Stratigrafia secondo la normativa UNI/Ts 11300
	''' </summary>
	Public Module CalcoliStratigrafia


		''' <summary>
		''' Module-wide switch shared by every caller: when True, CalcLambda passes each layer
		''' conductivity through calcCondMaggCorr, but only in eEnergia calculations; ePotenza and
		''' eVTI are unaffected.
		''' </summary>
		Private _AbilCorrCondMagg As Boolean = False
        Public Property AbilCorrCondMagg As Boolean
            Get
                Return _AbilCorrCondMagg
            End Get
            Set(ByVal value As Boolean)
                _AbilCorrCondMagg = value
            End Set
        End Property

        ''' <summary>
        ''' Percentage of a material's declared conductivity increase that calcCondMaggCorr keeps
        ''' when the increased conductivity is 0.3 or less; the default 100 keeps the whole
        ''' increase, so the corrected value equals the declared one.
        ''' </summary>
        Private _PercCorrMaggIsol As Int32 = 100
		Public Property PercCorrMaggIsol As Int32
			Get
				Return _PercCorrMaggIsol
			End Get
			Set(ByVal value As Int32)
				_PercCorrMaggIsol = value
			End Set
		End Property

        ''' <summary>
        ''' Counterpart of PercCorrMaggIsol for increased conductivities above 0.3; also
        ''' module-wide, and read only when AbilCorrCondMagg is True in eEnergia mode.
        ''' </summary>
        Private _PercCorrMaggNoIsol As Int32 = 100
		Public Property PercCorrMaggNoIsol As Int32
			Get
				Return _PercCorrMaggNoIsol
			End Get
			Set(ByVal value As Int32)
				_PercCorrMaggNoIsol = value
			End Set
		End Property


#Region "CALCOLO PARAMETRI STRATIGRAFIA"

        ''' <summary>
        ''' Definizione tipo di elemento
        ''' </summary>
        Public Enum eTipoElem
			''' <summary>
			''' Only eSof changes behaviour in this module: it reverses the direction in which layer
			''' lists are walked, while every other value walks from the first list item.
			''' </summary>
			eNone = 0
			eMuro = 1
			ePav = 2
			eSof = 3
			ePt = 4
			eMod = 5
		End Enum

		''' <summary>
		''' Definizione tipo di calcolo della trasmittanza
		''' </summary>
		Public Enum eCalcTrasm
			''' <summary>
			''' eEnergia is the only mode in which CalcLambda may apply the conductivity increase
			''' correction; eVTI makes ResTermSupStruttura treat weakly ventilated cavities as
			''' strongly ventilated instead of blending.
			''' </summary>
			ePotenza = 0
			eEnergia = 1
			eVTI = 2
		End Enum

		''' <summary>
		''' Tipi di intercapedine
		''' </summary>
		Public Enum eTipoInterc
			''' <summary>
			''' The numeric values are used in arithmetic: codes 600 to 1400 mark weakly ventilated
			''' cavities and act as weights in ResStrOpacaInterDV, where 500 would give full weight
			''' to the non-ventilated result and 1500 full weight to the strongly ventilated one.
			''' None adds no resistance in any sum.
			''' </summary>
			None = 0
			NonVent = 500
			DebV0600 = 600
			DebV0700 = 700
			DebV0800 = 800
			DebV0900 = 900
			DebV1000 = 1000
			DebV1100 = 1100
			DebV1200 = 1200
			DebV1300 = 1300
			DebV1400 = 1400
			ForteV = 1500
		End Enum

		''' <summary>
		''' Definizione tipo di resistenza termica liminare
		''' </summary>
		Public Enum eResLiminare
			''' <summary>
			''' Selects which face's surface resistance ResLim6946_strOp and ResLim6946_strTrasp
			''' return.
			''' </summary>
			Int = 0
			Est = 1
		End Enum

        ''' <summary>
		''' Definizione del tipo di trasmittanza secondo la UNI/TS 11300-1
		''' </summary>
        Public Enum eTipoTrasm
            ''' <summary>
            ''' Read only by the surface resistance functions; eT and eTu are the only values that
            ''' can reach the wind and temperature dependent Rse, and eNone matches no case there,
            ''' giving 0.
            ''' </summary>
            eNone = 0
            eT
            eG
            eN
            eU
            eA
            eTu
            eGu
            eD
        End Enum

		''' <summary>
		''' Opzioni per l'utilizzo delle intercapedini debolmente ventilate nei calcoli
		''' </summary>
		Public Enum eUsoInterDebV
			''' <summary>
			''' Tells ResStrOpaca what to do with a weakly ventilated cavity: skip it, end the sum
			''' there as if strongly ventilated, or add it as a non-ventilated cavity.
			''' </summary>
			eIgnora = 0
			eUsaNonV = 1
			eUsaForV = 2
		End Enum

		''' <summary>
		''' Direzione di avanzamento del flusso termico
		''' </summary>
		Public Enum eHeatFlow
			''' <summary>
			''' Upwards, Horizontal and Downwards have the values 1, 2 and 3, which ResIntercNonV
			''' uses directly as column indices into RsInterNV; None has no column and makes that
			''' lookup return 0.
			''' </summary>
			None
			Upwards				'dal basso verso l'alto
			Horizontal			'orizzontale
			Downwards			'dall'alto verso il basso
		End Enum


		''' <summary>
		''' Chooses whether MassaSuperficialeStruttura counts plaster (eIntonaci) layers.
		''' </summary>
		Public Enum eTpMassa
			Areica			'Massa areica
			AreicaNoIntonaci 'Massa areica senza intonaci
		End Enum


#End Region


#Region "PARAMETRI DI CALCOLO"


		'Costanti per il calcolo della resistenza termica delle stratigrafie
		'Per le resistenze termiche liminari delle intercapedini non ventilate 
		' e debolmente ventilate
		Public Enum eMatFamiglie
			''' <summary>
			''' Most calculations single out only eIntercapedine, whose handling then depends on
			''' TipoIntercapedine, and ePannelloTubo, which adds no resistance, mass or vapour
			''' resistance; other families count as solid layers, apart from eIntonaci in the areal
			''' mass and eIsolanti in IdxStratoIsolante.
			''' </summary>
			eNone = 0
			eIsolanti = 1
			eCalcestruzzi = 2
			eLaterizi = 3
			eSolette = 4
			eIntonaci = 5
			eBarriereVapore = 6
			eVari = 7
			ePannelloTubo = 8
			eIntercapedine = 9
		End Enum

		'Tabella 7 della EN ISO 6946
		'Resistenze termiche liminari delle intercapedini non ventilate
		Private RsInterNV(,) As Double = { _
		 {0, 0.0, 0.0, 0.0}, _
		 {5, 0.11, 0.11, 0.11}, _
		 {7, 0.13, 0.13, 0.13}, _
		 {10, 0.15, 0.15, 0.15}, _
		 {15, 0.16, 0.17, 0.17}, _
		 {25, 0.16, 0.18, 0.19}, _
		 {50, 0.16, 0.18, 0.21}, _
		 {100, 0.16, 0.18, 0.22}, _
		 {300, 0.16, 0.18, 0.23}}


#End Region


#Region "Spessore"


		''' <summary>
		''' Calcola lo spessore totale della struttura attraverso N stati
		''' </summary>
		''' <param name="vlstStrati">Lista stati della struttura</param>
		''' <returns>Somma degli spessori degli strati</returns>
		Public Function SpessoreStruttura(ByVal vlstStrati As EcBindingList(Of Strato)) As Single

			' Sums Spessore over all layers, cavities and panels included, in Spessore's own unit
			' (the other methods divide it by 1000 to get metres); a Nothing or empty list gives
			' 0.
			Dim sngRes As Single = 0

			If Not (vlstStrati Is Nothing) Then

				For Each objStrato As Strato In vlstStrati
					sngRes += objStrato.Spessore
				Next

			End If

			Return sngRes

		End Function


#End Region


#Region "Massa superficiale"


		''' <summary>
		''' Calcola la massa superficiale della parete attraverso N stati
		''' </summary>
		''' <param name="eTpCalc">Definizione della massa areica</param>
		''' <param name="vlstStrati">Lista stati della struttura</param>
		''' <returns>Massa superficiale della parete considerando anche la presenza dell'inversione termica</returns>
		Public Function MassaSuperficialeStruttura(ByVal eTpCalc As eTpMassa, ByVal vlstStrati As EcBindingList(Of Strato)) As Single

			' Adds density times thickness in metres for each layer; cavities and radiant panels
			' add nothing and plaster counts only in Areica mode. Example: a 250 mm layer with
			' MassaVol 800 adds 800 * 0.25 = 200. A Nothing list gives 0.
			Dim sngRes As Single = 0

			If Not (vlstStrati Is Nothing) Then

                For Each objStrato As Strato In vlstStrati


                    ' Materiale is read without a Nothing check, so every layer is expected to
                    ' carry a material here.
                    Select Case objStrato.Materiale.Famiglia

						Case eMatFamiglie.eIntonaci
                            If (eTpCalc = eTpMassa.Areica) Then
                                sngRes += objStrato.Materiale.MassaVol * (objStrato.Spessore / 1000)
                            End If

                        ' Listing these two families with an empty body keeps them out of the Case
                        ' Else sum.
                        Case eMatFamiglie.ePannelloTubo, eMatFamiglie.eIntercapedine

                        Case Else
                            sngRes += objStrato.Materiale.MassaVol * (objStrato.Spessore / 1000)

                    End Select

                Next

            End If

			Return sngRes

		End Function


#End Region

#Region "Valori e parametri d'ingresso"


		''' <summary>
		''' Permeanza dello strato d'aria convenzionale di 10 cm basso
		''' </summary>
		Private PermVaporeAria As Double = 2 * Math.Pow(10, -10)													'[kg/mq s Pa]


#End Region


#Region "Permeanza"


		''' <summary>
		''' Calcola il valore della permeanza della struttura attraverso N stati
		''' </summary>
		''' <param name="veTipoElem">Tipo di elemento (Verticale od Orizzontale)</param>
		''' <param name="vlstStrati">Lista stati da calcolare</param>
		''' <returns>Permeanza della struttura descritta nella lista stati ed espressa come [10^-12]</returns>
		''' <remarks>I pannelli radianti (ePannelloTubo) non influenzano il calcolo della permeanza; il calcolo si ferma alla prima intercapedine ventilata</remarks>
		Public Function PermeanzaStruttura(ByVal veTipoElem As eTipoElem, ByVal vlstStrati As EcBindingList(Of Strato)) As Double

			' Accumulates a vapour resistance as thickness in metres times Perm50 per layer, then
			' returns PermVaporeAria divided by that total, scaled to units of 10^-12.
			Dim dblResVapore As Double = 0
			Dim dblResVapStrato As Double
			Dim dblRes As Double = 0

			If (vlstStrati Is Nothing) Then Return 0

			Dim intStartArr As Int32 = 0
			Dim intEndArr As Int32 = vlstStrati.Count - 1
			Dim intStep As Int32 = 1

			' For eSof the walk starts from the last layer; the order matters because the sum
			' stops at the first ventilated cavity met, so it decides which layers are counted.
			If (veTipoElem = eTipoElem.eSof) Then
				Dim intTmp As Int32 = intStartArr
				intStartArr = intEndArr
				intEndArr = intTmp
				intStep = -intStep
			End If

			For i As Int32 = intStartArr To intEndArr Step intStep

				dblResVapStrato = 0

				Select Case vlstStrati(i).Materiale.Famiglia

					' A non-ventilated cavity adds a fixed 0.01 whatever its thickness; a None
					' cavity adds nothing.
					Case eMatFamiglie.eIntercapedine
						Select Case vlstStrati(i).Materiale.TipoIntercapedine
							Case eTipoInterc.None
							Case eTipoInterc.NonVent
								dblResVapStrato = 1 / 100
							' Any other cavity code, weakly or strongly ventilated, ends the sum:
							' layers beyond it in walk order are not counted.
							Case Else
								Exit For
						End Select

					' Radiant panel layers add no vapour resistance.
					Case eMatFamiglie.ePannelloTubo
					Case Else
						dblResVapStrato = vlstStrati(i).Spessore / 1000 * vlstStrati(i).Materiale.Perm50
				End Select

				dblResVapore += dblResVapStrato

			Next

			' With nothing gathered (empty list, only panels, or a ventilated cavity first in walk
			' order) the result stays 0 instead of dividing by zero.
			If (dblResVapore <> 0) Then
				' PermVaporeAria is 2e-10; the quotient passes through Single before scaling, so
				' the result carries Single precision. Example: one 200 mm layer with Perm50 50
				' gives 0.2 * 50 = 10, then 2e-10 / 10 = 2e-11, returned as 20.
				Dim dblMuTot As Single = CSng(PermVaporeAria / dblResVapore)
				dblRes = dblMuTot / (Math.Pow(10, -12))
			End If

			Return dblRes

		End Function

#End Region

#Region "Trasmittanza"

		'''<summary> 
		''' Calcola la trasmittanza termica della struttura attraverso N stati
		''' </summary>
		''' <param name="veTpCalc">Definisce la tipologia di calcolo</param>
		''' <param name="vlstStrati">Lista stati da calcolare</param>
		''' <param name="veTipoElem">Tipologia elemento</param>
		''' <param name="vdRs_i">Resistenza termica liminare</param>
		''' <param name="vdRs_e">Resistenza termica liminare</param>
		''' <returns>Trasmittanza termica della struttura descritta dalla lista di stati</returns>
		<Obsolete("Lasciata solo per retrocompatibilità. Utilizzare la nuova TrasmittanzaStruttura con parametro vblnUseCoeffCorrCond")>
		Public Function TrasmittanzaStruttura(ByVal veTpCalc As eCalcTrasm, ByVal vlstStrati As EcBindingList(Of Strato), ByVal veTipoElem As eTipoElem, ByVal veHeatFlow As eHeatFlow, ByVal vdRs_i As Double, ByVal vdRs_e As Double) As Double

            ' Behaves as the overload below with vblnUseCoeffCorrCond False.
            Dim dblRes As Double = 0
            Dim dblResTermicaSup As Double = ResTermSupStruttura(veTpCalc, vlstStrati, veTipoElem, veHeatFlow, vdRs_i, vdRs_e, False)

            If (dblResTermicaSup <> 0) Then dblRes = 1 / dblResTermicaSup

            Return dblRes

        End Function

        'Nuovo parametro vblnUseCoeffCorrCond
        Public Function TrasmittanzaStruttura(ByVal veTpCalc As eCalcTrasm, ByVal vlstStrati As EcBindingList(Of Strato), ByVal veTipoElem As eTipoElem, ByVal veHeatFlow As eHeatFlow, ByVal vdRs_i As Double, ByVal vdRs_e As Double, ByVal vblnUseCoeffCorrCond As Boolean) As Double

            Dim dblRes As Double = 0
            ' Transmittance is 1/R of the total resistance from ResTermSupStruttura, both surface
            ' resistances included, or 0 when R is 0, which is what an empty list yields. Example:
            ' R 2.5 gives 0.4.
            Dim dblResTermicaSup As Double = ResTermSupStruttura(veTpCalc, vlstStrati, veTipoElem, veHeatFlow, vdRs_i, vdRs_e, vblnUseCoeffCorrCond)

            If (dblResTermicaSup <> 0) Then dblRes = 1 / dblResTermicaSup

            Return dblRes

        End Function

		''' <summary>
		''' Calcola la resistenza termica superficiale della struttura attraverso N stati
		''' </summary>
		''' <param name="veTpCalc">Definisce la tipologia di calcolo</param>
		''' <param name="vlstStrati">Lista stati da utilizzare nel calcolo</param>
		''' <param name="veTipoElem">Tipologia elemento</param>
		''' <param name="vdRs_i">Resistenza termica liminare</param>
		''' <param name="vdRs_e">Resistenza termica liminare</param>
		''' <returns>Resistenza termica superficiale della struttura descritta dalla lista di stati</returns>
		<Obsolete("Lasciata solo per retrocompatibilità. Utilizzare la nuova ResTermSupStruttura con parametro vblnUseCoeffCorrCond")>
		Public Function ResTermSupStruttura(ByVal veTpCalc As eCalcTrasm, ByVal vlstStrati As EcBindingList(Of Strato), ByVal veTipoElem As eTipoElem, ByVal veHeatFlow As eHeatFlow, ByVal vdRs_i As Double, ByVal vdRs_e As Double) As Double

            ' Behaves as the overload below with the layer correction coefficient switched off.
            Dim dblRes As Double = 0

            If (vlstStrati.Count > 0) Then

                Select Case veTpCalc

                    Case eCalcTrasm.ePotenza, eCalcTrasm.eEnergia

                        Dim intAv As Int32 = 0
                        Dim intIdx As Int32
                        If IntercDVpresenti(vlstStrati, veTipoElem, intIdx, intAv) Then
                            dblRes = ResStrOpacaInterDV(veTpCalc, vdRs_i, vdRs_e, vlstStrati, veTipoElem, veHeatFlow, intIdx, False)
                        Else
                            dblRes = ResStrOpaca(veTpCalc, vdRs_i, vdRs_e, vlstStrati, veTipoElem, veHeatFlow, eUsoInterDebV.eIgnora, False)
                        End If


                    Case eCalcTrasm.eVTI
                        dblRes = ResStrOpaca(veTpCalc, vdRs_i, vdRs_e, vlstStrati, veTipoElem, veHeatFlow, eUsoInterDebV.eUsaForV, False)

                End Select

            End If

            Return dblRes

        End Function

        'Nuovo parametro vblnUseCoeffCorrCond 
        Public Function ResTermSupStruttura(ByVal veTpCalc As eCalcTrasm, ByVal vlstStrati As EcBindingList(Of Strato), ByVal veTipoElem As eTipoElem, ByVal veHeatFlow As eHeatFlow, ByVal vdRs_i As Double, ByVal vdRs_e As Double, ByVal vblnUseCoeffCorrCond As Boolean) As Double

            Dim dblRes As Double = 0

            ' An empty list returns 0; Count is read before any Nothing check, so vlstStrati must
            ' be a list.
            If (vlstStrati.Count > 0) Then

                Select Case veTpCalc

                    Case eCalcTrasm.ePotenza, eCalcTrasm.eEnergia

                        Dim intAv As Int32 = 0
                        Dim intIdx As Int32
                        ' Arguments bind by position: intIdx receives rintAv, the highest weak
                        ' ventilation code (600 to 1400), and that code becomes the vintAv weight
                        ' of ResStrOpacaInterDV; intAv receives the cavity's 1-based position.
                        If IntercDVpresenti(vlstStrati, veTipoElem, intIdx, intAv) Then
                            dblRes = ResStrOpacaInterDV(veTpCalc, vdRs_i, vdRs_e, vlstStrati, veTipoElem, veHeatFlow, intIdx, vblnUseCoeffCorrCond)
                        Else
                            ' Reached when no weakly ventilated cavity comes before the first
                            ' strongly ventilated one in walk order; ResStrOpaca then ends at that
                            ' strong cavity, if there is one.
                            dblRes = ResStrOpaca(veTpCalc, vdRs_i, vdRs_e, vlstStrati, veTipoElem, veHeatFlow, eUsoInterDebV.eIgnora, vblnUseCoeffCorrCond)
                        End If


                    Case eCalcTrasm.eVTI
                        ' eVTI never blends: the first weakly or strongly ventilated cavity ends
                        ' the sum, and vdRs_i closes it in place of vdRs_e.
                        dblRes = ResStrOpaca(veTpCalc, vdRs_i, vdRs_e, vlstStrati, veTipoElem, veHeatFlow, eUsoInterDebV.eUsaForV, vblnUseCoeffCorrCond)

                End Select

            End If

            Return dblRes

        End Function


		''' <summary>
		''' Calcolo della resistenza dell'intercapedine a bassa emissività in funzione dello spessore sulla base della tabella 7 della EN ISO 6946
		''' </summary>
		''' <param name="vdS">Spessore intercapedine [mm]</param>
		''' <param name="veHeatFlow">Direzione in cui avanza il flusso termico</param>
		''' <returns>Resistenza termica della intercapedine non ventilata</returns>
		Public Function ResIntercNonV(ByVal vdS As Double, ByVal veHeatFlow As eHeatFlow) As Double

			' Linear interpolation in RsInterNV: column 0 holds cavity thickness in mm, columns 1
			' to 3 the resistances for upward, horizontal and downward flow, picked by the
			' eHeatFlow value.
			Dim sngRes, sngMin, sngMax, sngMinY, sngMaxY As Double

			sngRes = 0
			' The -1 bounds make sngMax - sngMin zero, so an eHeatFlow.None request matches
			' neither case and returns 0.
			sngMin = -1 : sngMax = -1
			sngMinY = 0 : sngMaxY = 0

			Select Case veHeatFlow

				'Direzione di avanzamento del calore verso il basso
				Case eHeatFlow.Downwards

					' Preloading the last two rows means a thickness above 300 mm, which no row
					' pair brackets, is extrapolated from the 100 and 300 mm rows: Downwards at
					' 400 mm gives 0.22 + (300/200) * 0.01 = 0.235, while Horizontal and Upwards
					' stay flat at 0.18 and 0.16.
					sngMinY = RsInterNV(RsInterNV.GetUpperBound(0) - 1, veHeatFlow)
					sngMaxY = RsInterNV(RsInterNV.GetUpperBound(0), veHeatFlow)

					' Scans consecutive row pairs and stops at the first that brackets vdS, so a
					' thickness equal to a row value uses the lower pair: 10 mm uses the 7 and 10
					' mm rows and returns 0.15 exactly, and 0 mm returns 0.
					For i As Int32 = 0 To RsInterNV.GetUpperBound(0) - 1
						sngMin = RsInterNV(i, 0)
						sngMax = RsInterNV(i + 1, 0)
						If (sngMin <= vdS AndAlso vdS <= sngMax) Then
							sngMinY = RsInterNV(i, veHeatFlow)
							sngMaxY = RsInterNV(i + 1, veHeatFlow)
							Exit For
						End If
					Next

				Case eHeatFlow.Horizontal, eHeatFlow.Upwards

					sngMinY = RsInterNV(RsInterNV.GetUpperBound(0) - 1, veHeatFlow)
					sngMaxY = RsInterNV(RsInterNV.GetUpperBound(0), veHeatFlow)

					'Esecuzione interpolazione con la formula
					'y = y0 + (x - x0) * (y1 - y0) / (x1 - x0)
					For i As Int32 = 0 To RsInterNV.GetUpperBound(0) - 1
						' Example, Horizontal at 20 mm: the 15 and 25 mm rows bracket it, giving
						' 0.17 + (5/10) * (0.18 - 0.17) = 0.175; Upwards at 20 mm gives 0.16.
						sngMin = RsInterNV(i, 0)
						sngMax = RsInterNV(i + 1, 0)
						If (sngMin <= vdS AndAlso vdS <= sngMax) Then
							sngMinY = RsInterNV(i, veHeatFlow)
							sngMaxY = RsInterNV(i + 1, veHeatFlow)
							Exit For
						End If
					Next

			End Select

			If (sngMax - sngMin <> 0) Then
				sngRes = sngMinY + (vdS - sngMin) / (sngMax - sngMin) * (sngMaxY - sngMinY)
			End If


			Return sngRes

		End Function

		''' <summary>
		''' Calcola la resistenza termica della struttura attraverso N stati
		''' </summary>
		''' <param name="veTpCalc">Definisce la tipologia di calcolo</param>
		''' <param name="vdRs_i">Resistenza termica liminare interna</param>
		''' <param name="vdRs_e">Resistenza termica liminare esterna</param>
		''' <param name="vlstStrati">Lista stati da calcolare</param>
		''' <param name="veTipoElem">Tipo di elemento (Verticale od Orizzontale)</param>
		''' <param name="veUsoInterDV">Enum che definisce l'utilizzo delle intercapedini debolmente ventilate</param>
		''' <returns>Resistenza termica della struttura descritta nella lista stati</returns>
		Private Function ResStrOpaca(ByVal veTpCalc As eCalcTrasm, ByVal vdRs_i As Double, ByVal vdRs_e As Double, ByVal vlstStrati As EcBindingList(Of Strato), ByVal veTipoElem As eTipoElem, ByVal veHeatFlow As eHeatFlow, ByVal veUsoInterDV As eUsoInterDebV, ByVal vblnUseCoeffCorrCond As Boolean) As Double

            ' Series sum of resistances: vdRs_i, then each layer in walk order, then a closing
            ' surface resistance. ResTermSupStruttura calls it once, and ResStrOpacaInterDV twice
            ' with different cavity handling.
            Dim dblRes As Double = 0
            If (vlstStrati Is Nothing) Then Return 0

            Dim intStartArr As Int32 = 0
            Dim intEndArr As Int32 = vlstStrati.Count - 1
            Dim intStep As Int32 = 1

            ' eSof lists are walked from the last item, so vdRs_i sits next to that end of the
            ' list.
            If (veTipoElem = eTipoElem.eSof) Then
                intStartArr = intEndArr
                intEndArr = 0
                intStep = -intStep
            End If

            dblRes = vdRs_i

			Dim dblResInterc As Double = 0

			Dim bForteVent As Boolean = False

			For i As Int32 = intStartArr To intEndArr Step intStep

				Select Case vlstStrati(i).Materiale.Famiglia

					' Radiant panel layers add no resistance.
					Case eMatFamiglie.ePannelloTubo

					Case eMatFamiglie.eIntercapedine
						Select Case vlstStrati(i).Materiale.TipoIntercapedine
							Case eTipoInterc.None

							Case eTipoInterc.NonVent
								' Spessore is passed in mm, the unit of the thickness column in
								' RsInterNV.
								dblResInterc = ResIntercNonV(EcBase.Sng2Dbl(vlstStrati(i).Spessore), veHeatFlow)
								dblRes += dblResInterc

							' A strongly ventilated cavity ends the sum, whatever veUsoInterDV
							' says: layers beyond it are dropped.
							Case eTipoInterc.ForteV
								bForteVent = True
								Exit For

							Case Else

								' Any cavity code left here is a weakly ventilated one, 600 to
								' 1400.
								Select Case veUsoInterDV

									'Ignora l'intercapedine debolmente ventilata
									Case eUsoInterDebV.eIgnora

									'Considera che la intercapedine debolmente ventilata verrà utilizzata come forte ventilazione
									Case eUsoInterDebV.eUsaForV
										bForteVent = True
										Exit For

									'Considera che l'intercapedine debolmente ventilata verrà utilizzata come non ventilata
									Case eUsoInterDebV.eUsaNonV
										dblResInterc = ResIntercNonV(EcBase.Sng2Dbl(vlstStrati(i).Spessore), veHeatFlow)
										dblRes += dblResInterc

								End Select
						End Select

					Case Else
						Dim dblS As Double = EcBase.Sng2Dbl(vlstStrati(i).Spessore / 1000)
						' CalcLambda may change the declared conductivity; a zero conductivity
						' makes the layer add nothing instead of dividing by zero. Example: 300 mm
						' at lambda 0.6 adds 0.3 / 0.6 = 0.5.
						Dim dblLambda As Double = CalcLambda(vlstStrati(i), veTpCalc, vblnUseCoeffCorrCond)
						If (dblLambda <> 0) Then dblRes += dblS / dblLambda

				End Select

			Next

			' When a ventilated cavity ended the sum, vdRs_i is added a second time instead of
			' vdRs_e. Example: vdRs_i 0.13, vdRs_e 0.04 and layers totalling 1.0 give 1.17
			' normally and 1.26 when the cavity comes after all of them.
			If (Not bForteVent) Then
                dblRes += vdRs_e
            Else
                dblRes += vdRs_i
            End If

			Return dblRes

		End Function


        ''' <summary>
        ''' Treats vdCondMagg as a conductivity already raised by vintPercMaggCond percent, removes
        ''' that raise and reapplies only the chosen share of it. Example: 0.044 with a 10% raise
        ''' and a 50% share: base 0.044 / 1.1 = 0.04, alfa = 10 * 50 / 100 = 5, result 0.04 * 1.05 =
        ''' 0.042. A 100% share returns the input unchanged.
        ''' </summary>
        Private Function calcCondMaggCorr(ByVal vdCondMagg As Double, ByVal vintPercMaggCond As Int32, ByVal vintPercCorrIsol As Int32, ByVal vintPercCorrNoIsol As Int32) As Double

            Dim dblRes As Double

            ' A zero or negative raise returns the conductivity as given.
            If (vintPercMaggCond > 0) Then

                Dim dblCondNoMagg As Double = vdCondMagg / (1 + vintPercMaggCond / 100)

                ' The 0.3 threshold is tested on the raised value; above it the non-insulant share
                ' applies. IIf returns Object, converted to Int32 on assignment.
                Dim dblPercCorr As Int32 = IIf(vdCondMagg > 0.3, vintPercCorrNoIsol, vintPercCorrIsol)
                Dim dblAlfa As Double = (vintPercMaggCond * dblPercCorr) / 100

                dblRes = dblCondNoMagg * (1 + dblAlfa / 100)

            Else

                dblRes = vdCondMagg

            End If

            Return dblRes

        End Function


		''' <summary>
		''' Conductivity of one layer: the declared value, corrected through calcCondMaggCorr only
		''' in eEnergia mode with AbilCorrCondMagg on, then multiplied by the layer's CoeffCorrCond
		''' when requested. The multiplication comes after the correction, so the 0.3 threshold is
		''' judged on the material's value without that coefficient.
		''' </summary>
		Public Function CalcLambda(ByVal vobjStrato As Strato, ByVal veTpCalc As eCalcTrasm, ByVal vblnUseCoeffCorrCond As Boolean) As Double

			Dim dblLambda As Double = EcBase.Sng2Dbl(vobjStrato.Materiale.Conduttivita)

			Select Case veTpCalc

				Case eCalcTrasm.eEnergia

					If (AbilCorrCondMagg) Then
                        dblLambda = calcCondMaggCorr(dblLambda, vobjStrato.Materiale.PercMaggCond, PercCorrMaggIsol, PercCorrMaggNoIsol)
					End If

			End Select

            If (vblnUseCoeffCorrCond) Then
                dblLambda *= EcBase.Sng2Dbl(vobjStrato.CoeffCorrCond)
            End If

			Return dblLambda

		End Function


        ''' <summary>
        ''' Indica se nella struttura ci sono intercapedini debolmente ventilate e restituisce il valor medio della ventilazione e l'array dell'intercapedine a partire da quella che ha ventilazione maggiore
        ''' </summary>
        ''' <param name="vlstStrati">Lista di strati da considerare</param>
        ''' <param name="veTipoElem">Tipologia elemento</param>
        ''' <param name="rintAv">Valore medio della ventilazione dell'intercapedine che inizia a partire da quella che ha ventilazione maggiore</param>
        ''' <param name="rintIdx">Indice dell'array della prima intercapedine debolmente ventilata</param>
        ''' <returns>Vero quando ci sono debolmente ventilate e falso in tutti gli altri casi</returns>
        ''' <remarks>Se ci sono sia intercapedini debolmente ventilate che forti ventilazioni viene dato risalto alle forti ventilazioni</remarks>
        Public Function IntercDVpresenti(ByVal vlstStrati As EcBindingList(Of Strato), ByVal veTipoElem As eTipoElem, ByRef rintAv As Int32, ByRef rintIdx As Int32) As Boolean

            ' rintAv starts at -1 so "no weak cavity yet" can be told apart from any real code;
            ' rintIdx 0 means no ventilated cavity has been met.
            rintAv = -1
            rintIdx = 0

            If (vlstStrati Is Nothing) Then Return False

            Dim intStartArr As Int32 = 0
            Dim intEndArr As Int32 = vlstStrati.Count - 1
            Dim intStep As Int32 = 1

            If (veTipoElem = eTipoElem.eSof) Then
                intStartArr = intEndArr
                intEndArr = 0
                intStep = -intStep
            End If

            ' Walk order matches the other methods, reversed for eSof, and decides which cavity
            ' counts as first.
            For i As Int32 = intStartArr To intEndArr Step intStep

                With vlstStrati(i)

                    Select Case .Materiale.Famiglia

                        Case eMatFamiglie.eIntercapedine

                            Select Case .Materiale.TipoIntercapedine
                                ' None and non-ventilated cavities play no part in this test.
                                Case eTipoInterc.None, eTipoInterc.NonVent
                                Case eTipoInterc.ForteV
                                    ' rintIdx stores the list index plus one of the first weakly
                                    ' or strongly ventilated cavity met, whatever the walk
                                    ' direction.
                                    If (rintIdx = 0) Then rintIdx = i + 1
                                    ' A strong cavity met before any weak one ends the scan, and
                                    ' the function returns False; one met after weak cavities does
                                    ' not stop it, so weak cavities beyond it still raise rintAv.
                                    If (rintAv = -1) Then Exit For
                                Case Else
                                    If (rintIdx = 0) Then rintIdx = i + 1
                                    ' Keeps the highest ventilation code seen, using the enum's
                                    ' numeric value. Example: codes 700 and 1100 give 1100.
                                    rintAv = Math.Max(.Materiale.TipoIntercapedine, rintAv)
                            End Select

                    End Select

                End With

            Next

            ' True exactly when at least one weak cavity was met before the scan could stop at a
            ' strong one.
            Return (rintAv <> -1)

        End Function


		''' <summary>
        ''' Calcola la resistenza termica della struttura attraverso N stati in cui sono presenti una o più intercapedini debolmente ventilate
        ''' </summary>
        ''' <param name="veTpCalc">Definisce la tipologia di calcolo</param>
        ''' <param name="vdRs_i">Resistenza termica liminare interna</param>
        ''' <param name="vdRs_e">Resistenza termica liminare esterna</param>
        ''' <param name="vlstStrati">Lista stati da calcolare</param>
        ''' <param name="veTipoElem">Tipo di elemento (Verticale od Orizzontale)</param>
        ''' <param name="vintAv">Valore medio della ventilazione dell'intercapedine che inizia a partire da quella che ha ventilazione maggiore</param>
        ''' <returns>Resistenza termica della struttura descritta nella lista stati con le intercapedini debolmente ventilate</returns>
        ''' <remarks>Applicazione delle direttive della normativa in attesa di specifici chiarimenti che dovrebbero arrivare a breve</remarks>
        Private Function ResStrOpacaInterDV(ByVal veTpCalc As eCalcTrasm, ByVal vdRs_i As Double, ByVal vdRs_e As Double, ByVal vlstStrati As EcBindingList(Of Strato), ByVal veTipoElem As eTipoElem, ByVal veHeatFlow As eHeatFlow, ByVal vintAv As Int32, ByVal vblnUseCoeffCorrCond As Boolean) As Double

            ' Blends two series sums by the ventilation code: Caso1 counts weak cavities as
            ' non-ventilated, Caso2 stops at the first as if strongly ventilated. The weights
            ' (1500 - Av)/1000 and (Av - 500)/1000 always add to 1. Example: Av 800 with Caso1 2.0
            ' and Caso2 1.0 gives 0.7 * 2.0 + 0.3 * 1.0 = 1.7.
            Dim dblRes As Double = 0
            Dim dblCaso1 As Double = 0
            Dim dblCaso2 As Double = 0

            dblCaso1 = ResStrOpaca(veTpCalc, vdRs_i, vdRs_e, vlstStrati, veTipoElem, veHeatFlow, eUsoInterDebV.eUsaNonV, vblnUseCoeffCorrCond)
            dblCaso2 = ResStrOpaca(veTpCalc, vdRs_i, vdRs_e, vlstStrati, veTipoElem, veHeatFlow, eUsoInterDebV.eUsaForV, vblnUseCoeffCorrCond)

            dblRes = (1500 - vintAv) / 1000 * dblCaso1 + (vintAv - 500) / 1000 * dblCaso2

            Return dblRes

        End Function


		''' <summary>
		''' Calcola la resistenza superficiale liminare esterna o interna descritta nella EN ISO 6946
		''' </summary>
		''' <param name="veTpRes">Tipo di resistenza termica liminare: esterna o interna</param>
		''' <param name="veTpCalc">Tipo di calcolo (Potenza o energia)</param>
		''' <param name="veTipoTrasm">metodo di calcolo della trasmissione specificato nella UNI/TS 11300-1</param>
		''' <param name="vblnRsFisse">Indica se la resistenza e.d. esterna è calcolabile oppure no</param>
		''' <param name="vdVVmedia">Velocità media del vento, unicamente nel caso di resistenza e.d. esterna calcolabile (utilizzata solo per il calcolo della potenza)</param>
		''' <param name="vdTmed_e">Temperatura media dell'aria esterna, utilizzata solo per il calcolo della potenza o dell'energia</param>
		''' <returns>La resistenza liminare</returns>
		''' <remarks>IL CALCOLO DELLE RSi è STATO IMPLEMENTATO SECONDO QUANTO RIPORTATO DALLA UNI/TS 11300-1</remarks>
        Public Function ResLim6946_strOp(ByVal veTpRes As eResLiminare, ByVal veTpCalc As eCalcTrasm, ByVal veHeatFlow As eHeatFlow, ByVal veTipoTrasm As eTipoTrasm, _
                                          Optional ByVal vblnRsFisse As Boolean = True, Optional ByVal vdVVmedia As Double = 0, Optional ByVal vdTmed_e As Double = 0) As Double
            ' Interior values are fixed by flow direction: 0.17 downward, 0.13 horizontal, 0.10
            ' upward. Exterior: eT and eTu use 0.04, or Rse when vblnRsFisse is False and the mode
            ' is eEnergia; eG and eGu use 0.04; eN, eU, eA and eD repeat the interior value. Any
            ' other combination returns 0.
            Dim dblRes As Double = 0
            Select Case veHeatFlow
                Case eHeatFlow.Downwards
                    Select Case veTpRes
                        Case eResLiminare.Int
                            dblRes = 0.17
                        Case eResLiminare.Est
                            Select Case veTipoTrasm
                                Case eTipoTrasm.eT, eTipoTrasm.eTu
                                    ' With vblnRsFisse False the mode decides: eVTI matches
                                    ' neither case and leaves 0.
                                    If (vblnRsFisse = False) Then
                                        Select Case veTpCalc
                                            Case eCalcTrasm.ePotenza
                                                dblRes = 0.04
                                            Case eCalcTrasm.eEnergia
                                                dblRes = Rse(vdTmed_e, vdVVmedia)
                                        End Select
                                    Else
                                        dblRes = 0.04
                                    End If
                                Case eTipoTrasm.eG, eTipoTrasm.eGu
                                    dblRes = 0.04
                                Case eTipoTrasm.eN, eTipoTrasm.eU, eTipoTrasm.eA, eTipoTrasm.eD
                                    dblRes = 0.17
                            End Select
                    End Select
                Case eHeatFlow.Horizontal
                    Select Case veTpRes
                        Case eResLiminare.Int
                            dblRes = 0.13
                        Case eResLiminare.Est
                            Select Case veTipoTrasm
                                Case eTipoTrasm.eT, eTipoTrasm.eTu
                                    If (vblnRsFisse = False) Then
                                        Select Case veTpCalc
                                            Case eCalcTrasm.ePotenza
                                                dblRes = 0.04
                                            Case eCalcTrasm.eEnergia
                                                dblRes = Rse(vdTmed_e, vdVVmedia)
                                        End Select
                                    Else
                                        dblRes = 0.04
                                    End If
                                Case eTipoTrasm.eG, eTipoTrasm.eGu
                                    dblRes = 0.04
                                Case eTipoTrasm.eN, eTipoTrasm.eU, eTipoTrasm.eA, eTipoTrasm.eD
                                    dblRes = 0.13
                            End Select
                    End Select
                ' The upward case has no eG or eGu branch, so those types get 0 for upward flow.
                Case eHeatFlow.Upwards
                    Select Case veTpRes
                        Case eResLiminare.Int
                            dblRes = 0.1
                        Case eResLiminare.Est
                            Select Case veTipoTrasm
                                Case eTipoTrasm.eT, eTipoTrasm.eTu
                                    If (vblnRsFisse = False) Then
                                        Select Case veTpCalc
                                            Case eCalcTrasm.ePotenza
                                                dblRes = 0.04
                                            Case eCalcTrasm.eEnergia
                                                dblRes = Rse(vdTmed_e, vdVVmedia)
                                        End Select
                                    Else
                                        dblRes = 0.04
                                    End If
                                Case eTipoTrasm.eN, eTipoTrasm.eU, eTipoTrasm.eA, eTipoTrasm.eD
                                    dblRes = 0.1
                            End Select
                    End Select
            End Select
            Return dblRes
        End Function

        ''' <summary>
        ''' Calcola la resistenza superficiale liminare esterna o interna descritta nella EN ISO 6946 per elementi trasparenti
        ''' </summary>
        ''' <param name="veTpRes">Tipo di resistenza termica liminare: esterna o interna</param>
        ''' <param name="veTpCalc">Tipo di calcolo (Potenza o energia)</param>
        ''' <param name="veTipoTrasm">metodo di calcolo della trasmissione specificato nella UNI/TS 11300-1</param>
        ''' <param name="vblnRsFisse">Indica se la resistenza e.d. esterna è calcolabile oppure no</param>
        ''' <param name="vdVVmedia">Velocità media del vento, unicamente nel caso di resistenza e.d. esterna calcolabile (utilizzata solo per il calcolo della potenza)</param>
        ''' <param name="vdTmed_e">Temperatura media dell'aria esterna, utilizzata solo per il calcolo della potenza o dell'energia</param>
        ''' <returns>La resistenza liminare</returns>
        ''' <remarks>IL CALCOLO DELLE RSi è STATO IMPLEMENTATO SECONDO QUANTO RIPORTATO DALLA UNI/TS 11300-1</remarks>
		Public Function ResLim6946_strTrasp(ByVal veTpRes As eResLiminare, ByVal veTpCalc As eCalcTrasm, ByVal veHeatFlow As eHeatFlow, ByVal veTipoTrasm As eTipoTrasm, _
                                            Optional ByVal vblnRsFisse As Boolean = True, Optional ByVal vdVVmedia As Double = 0, Optional ByVal vdTmed_e As Double = 0) As Double
            ' Same values as ResLim6946_strOp, but only upward and horizontal flow are handled;
            ' downward flow, eNone, eG, eGu and eD all return 0.
            Dim dblRes As Double = 0
            Select Case veHeatFlow
                Case eHeatFlow.Upwards
                    Select Case veTpRes
                        Case eResLiminare.Int
                            dblRes = 0.1
                        Case eResLiminare.Est
                            Select Case veTipoTrasm
                                Case eTipoTrasm.eT, eTipoTrasm.eTu
                                    If (vblnRsFisse = False) Then
                                        Select Case veTpCalc
                                            Case eCalcTrasm.ePotenza
                                                dblRes = 0.04
                                            Case eCalcTrasm.eEnergia
                                                dblRes = Rse(vdTmed_e, vdVVmedia)
                                        End Select
                                    Else
                                        dblRes = 0.04
                                    End If
                                Case eTipoTrasm.eN, eTipoTrasm.eU, eTipoTrasm.eA
                                    dblRes = 0.1
                            End Select
                    End Select

                Case eHeatFlow.Horizontal
                    Select Case veTpRes
                        Case eResLiminare.Int
                            dblRes = 0.13
                        Case eResLiminare.Est
                            Select Case veTipoTrasm
                                Case eTipoTrasm.eT, eTipoTrasm.eTu
                                    If (vblnRsFisse = False) Then
                                        Select Case veTpCalc
                                            Case eCalcTrasm.ePotenza
                                                dblRes = 0.04
                                            Case eCalcTrasm.eEnergia
                                                dblRes = Rse(vdTmed_e, vdVVmedia)
                                        End Select
                                    Else
                                        dblRes = 0.04
                                    End If
                                Case eTipoTrasm.eN, eTipoTrasm.eU, eTipoTrasm.eA
                                    dblRes = 0.13
                            End Select
                    End Select
            End Select
            Return dblRes

        End Function

		''' <summary>
		''' Calcola la resisteza superficiale esterna per le pareti opache verticali verso l'esterno
		''' </summary>
		''' <param name="vdTmed">Temperatura media mensile</param>
		''' <param name="vdVVmed">Velocità media mensile del ventodi riferimento</param>
		''' <returns>La resistenza liminare</returns>
		Private Function Rse(ByVal vdTmed As Double, ByVal vdVVmed As Double) As Double

			' Exterior surface resistance as 1 / (emissivity * 4 * sigma * T^3 + 4 + 4 * v), with
			' T as vdTmed plus 273. Example: vdTmed 0 and wind 1 give 4 * 5.67e-8 * 273^3 ≈ 4.615,
			' times 0.9 ≈ 4.153, plus 8, so Rse ≈ 1 / 12.15 ≈ 0.082.
			Dim dblCoeffEss As Double = 0.9
			Dim dblSigma As Double = 5.67 * Pow(10, -8)
			Dim dblTs As Double = vdTmed + 273

			Dim dbl4hEps As Double = 0
			' A temperature below -273 would give a negative T; the radiative term then stays 0.
			If (dblTs >= 0) Then dbl4hEps = 4 * dblSigma * Math.Pow(dblTs, 3)

			Dim dblDen_1 As Double = dblCoeffEss * dbl4hEps
			Dim dblDen_2 As Double = 4 + 4 * vdVVmed

			If (dblDen_1 + dblDen_2 <> 0) Then
				Return 1 / (dblDen_1 + dblDen_2)
			Else
				Return 0
			End If

		End Function

#End Region

#Region "Strutture con pannelli radianti"

		''' <summary>
		''' Calcola la trasmittanza termica equivalente della parete
		''' </summary>
		''' <param name="veTpCalc">Definisce la tipologia di calcolo</param>
		''' <param name="vlstStrati">Lista stati da calcolare</param>
		''' <param name="veTipoElem">Tipo elemento</param>
		''' <param name="vdRs_i">Resistenza termica liminare interna</param>
		''' <param name="vdRs_e">Resistenza termica liminare esterna</param>
		''' <returns>Trasmittanza termica equivalente dell'involucro descritta dalla lista di stati</returns>
		''' <remarks>Verifica degli strati che hanno intercapedini e non ha ancora colcolato la trasmittanza 
		''' senza pannello radiante </remarks>
		<Obsolete("Lasciata solo per retrocompatibilità. Utilizzare la nuova TrasmittanzaStrutturaEquivalente con parametro vblnUseCoeffCorrCond")>
        Public Function TrasmittanzaStrutturaEquivalente(ByVal veTpCalc As eCalcTrasm, ByVal vlstStrati As EcBindingList(Of Strato), ByVal veTipoElem As eTipoElem, ByVal veHeatFlow As eHeatFlow, ByVal vdRs_i As Double, ByVal vdRs_e As Double) As Double

            ' Behaves as the overload below with vblnUseCoeffCorrCond False.
            Dim dblRes As Double = 0

            If (vlstStrati.Count > 0) Then

                Dim bnlFV As Boolean = False
                Dim intAv As Int32 = -1

                Dim intIdxPrinc As Int32 = intercapedinePrincipale(vlstStrati, veTipoElem, bnlFV, intAv)

                If (intIdxPrinc <> -1) Then

                    Dim dblTuc_0 As Double = trasmittanzaUc_0(veTpCalc, vlstStrati, veTipoElem, veHeatFlow, vdRs_i, vdRs_e, False)
                    Dim dblTuc_e As Double = trasmittanzaUc_e(veTpCalc, vlstStrati, veTipoElem, veHeatFlow, intIdxPrinc, vdRs_e, False)
                    Dim dblTuc_i As Double = trasmittanzaUc_i(veTpCalc, vlstStrati, veTipoElem, veHeatFlow, intIdxPrinc, vdRs_i, False)

                    Dim dblZ As Double = 0
                    Dim dblSum As Double = dblTuc_e + dblTuc_i + 15

                    If (dblSum > 0) Then dblZ = dblTuc_e * dblTuc_i / dblSum

                    Dim dbl_Y As Double = 0.2
                    If Not (bnlFV) Then
                        Select Case intAv
                            Case Is <= 500
                                dbl_Y = 0.8
                            Case Is <= 1000
                                dbl_Y = 0.5
                        End Select
                    End If

                    dblRes = dbl_Y * dblTuc_0 + (1 - dbl_Y) * dblZ

                Else

                    dblRes = TrasmittanzaStruttura(veTpCalc, vlstStrati, veTipoElem, veHeatFlow, vdRs_i, vdRs_e, False)

                End If

            End If

            Return dblRes

        End Function

        'Nuovo parametro vblnUseCoeffCorrCond
        Public Function TrasmittanzaStrutturaEquivalente(ByVal veTpCalc As eCalcTrasm, ByVal vlstStrati As EcBindingList(Of Strato), ByVal veTipoElem As eTipoElem, ByVal veHeatFlow As eHeatFlow, ByVal vdRs_i As Double, ByVal vdRs_e As Double, ByVal vblnUseCoeffCorrCond As Boolean) As Double

            ' Equivalent transmittance for an element with a ventilated cavity: Y * Uc_0 + (1 - Y)
            ' * Z. Uc_0 counts every cavity as non-ventilated; Z combines the parts on either side
            ' of the thickest ventilated cavity. An empty list gives 0, and the list must not be
            ' Nothing.
            Dim dblRes As Double = 0

            If (vlstStrati.Count > 0) Then

                Dim bnlFV As Boolean = False
                Dim intAv As Int32 = -1

                ' bnlFV and intAv describe the cavity chosen as principal.
                Dim intIdxPrinc As Int32 = intercapedinePrincipale(vlstStrati, veTipoElem, bnlFV, intAv)

                ' Without any weakly or strongly ventilated cavity, the ordinary transmittance is
                ' returned.
                If (intIdxPrinc <> -1) Then

                    Dim dblTuc_0 As Double = trasmittanzaUc_0(veTpCalc, vlstStrati, veTipoElem, veHeatFlow, vdRs_i, vdRs_e, vblnUseCoeffCorrCond)
                    ' Uc_e and Uc_i each leave out the principal cavity itself and carry only one
                    ' surface resistance.
                    Dim dblTuc_e As Double = trasmittanzaUc_e(veTpCalc, vlstStrati, veTipoElem, veHeatFlow, intIdxPrinc, vdRs_e, vblnUseCoeffCorrCond)
                    Dim dblTuc_i As Double = trasmittanzaUc_i(veTpCalc, vlstStrati, veTipoElem, veHeatFlow, intIdxPrinc, vdRs_i, vblnUseCoeffCorrCond)

                    Dim dblZ As Double = 0
                    Dim dblSum As Double = dblTuc_e + dblTuc_i + 15

                    ' Z = Ue * Ui / (Ue + Ui + 15). Example: Ue 2 and Ui 1 give 2 / 18 ≈ 0.111.
                    If (dblSum > 0) Then dblZ = dblTuc_e * dblTuc_i / dblSum

                    ' Y is 0.2 for a strongly ventilated principal cavity; otherwise 0.8 for codes
                    ' up to 500, 0.5 up to 1000, else 0.2. Example: Uc_0 0.5, Z 0.111 and code 800
                    ' give 0.5 * 0.5 + 0.5 * 0.111 ≈ 0.306.
                    Dim dbl_Y As Double = 0.2
                    If Not (bnlFV) Then
                        Select Case intAv
                            Case Is <= 500
                                dbl_Y = 0.8
                            Case Is <= 1000
                                dbl_Y = 0.5
                        End Select
                    End If

                    dblRes = dbl_Y * dblTuc_0 + (1 - dbl_Y) * dblZ

                Else

                    dblRes = TrasmittanzaStruttura(veTpCalc, vlstStrati, veTipoElem, veHeatFlow, vdRs_i, vdRs_e, vblnUseCoeffCorrCond)

                End If

            End If

            Return dblRes

        End Function


		''' <summary>
		''' Returns the 0-based index of the thickest weakly or strongly ventilated cavity, or -1.
		''' The strict comparison keeps the first of equal thicknesses in walk order (the later list
		''' item for eSof), and a zero-thickness cavity is never chosen.
		''' </summary>
		Private Function intercapedinePrincipale(ByVal vlstStrati As EcBindingList(Of Strato), ByVal veTipoElem As eTipoElem, ByRef rblnFV As Boolean, ByRef rintAv As Int32) As Int32

			intercapedinePrincipale = -1

			If (vlstStrati Is Nothing) Then Exit Function

			Dim intStartArr As Int32 = 0
			Dim intEndArr As Int32 = vlstStrati.Count - 1
			Dim intStep As Int32 = 1

			If (veTipoElem = eTipoElem.eSof) Then
				intStartArr = intEndArr
				intEndArr = 0
				intStep = -intStep
			End If


			Dim dblMaxS As Double = 0

			For i As Int32 = intStartArr To intEndArr Step intStep

				Select Case vlstStrati(i).Materiale.Famiglia

					Case eMatFamiglie.eIntercapedine

						Select Case vlstStrati(i).Materiale.TipoIntercapedine
							Case eTipoInterc.None, eTipoInterc.NonVent
							Case Else

								If (vlstStrati(i).Spessore > dblMaxS) Then
									dblMaxS = vlstStrati(i).Spessore
									intercapedinePrincipale = i
									' rblnFV follows whichever cavity is currently chosen, while
									' rintAv changes only when a weak cavity becomes the choice.
									rblnFV = vlstStrati(i).Materiale.TipoIntercapedine = eTipoInterc.ForteV
									If Not (rblnFV) Then rintAv = vlstStrati(i).Materiale.TipoIntercapedine
								End If

						End Select

				End Select

			Next

		End Function

        ''' <summary>
        ''' Transmittance of the whole element with every cavity other than None counted as
        ''' non-ventilated through RsInterNV, panels skipped and both surface resistances added.
        ''' Unlike ResStrOpaca nothing ends the sum early; a zero total gives 0.
        ''' </summary>
        Private Function trasmittanzaUc_0(ByVal veTpCalc As eCalcTrasm, ByVal vlstStrati As EcBindingList(Of Strato), ByVal veTipoElem As eTipoElem, ByVal veHeatFlow As eHeatFlow, ByVal vdRs_i As Double, ByVal vdRs_e As Double, ByVal vblnUseCoeffCorrCond As Boolean) As Double

            Dim dblRes As Double = 0
            Dim dblResTerm As Double = 0
            If (vlstStrati Is Nothing) Then Return 0

            Dim intStartArr As Int32 = 0
            Dim intEndArr As Int32 = vlstStrati.Count - 1
            Dim intStep As Int32 = 1

            If (veTipoElem = eTipoElem.eSof) Then
                intStartArr = intEndArr
                intEndArr = 0
                intStep = -intStep
            End If

            dblResTerm = vdRs_i

            Dim dblResInterc As Double = 0

            For i As Int32 = intStartArr To intEndArr Step intStep

                Select Case vlstStrati(i).Materiale.Famiglia

                    Case eMatFamiglie.ePannelloTubo

                    Case eMatFamiglie.eIntercapedine

                        Select Case vlstStrati(i).Materiale.TipoIntercapedine
                            Case eTipoInterc.None
                                'nulla
                            Case eTipoInterc.NonVent
                                dblResInterc = ResIntercNonV(EcBase.Sng2Dbl(vlstStrati(i).Spessore), veHeatFlow)
                                dblResTerm += dblResInterc

                            Case Else
                                dblResInterc = ResIntercNonV(EcBase.Sng2Dbl(vlstStrati(i).Spessore), veHeatFlow)
                                dblResTerm += dblResInterc
                        End Select

                    Case Else
                        Dim dblS As Double = EcBase.Sng2Dbl(vlstStrati(i).Spessore / 1000)
                        Dim dblLambda As Double = CalcLambda(vlstStrati(i), veTpCalc, vblnUseCoeffCorrCond)
                        If (dblLambda <> 0) Then dblResTerm += dblS / dblLambda

                End Select

            Next

            dblResTerm += vdRs_e

            If (dblResTerm <> 0) Then
                Return 1 / dblResTerm
            Else
                Return 0
            End If

        End Function

        ''' <summary>
        ''' Transmittance of the layers on the far side of the principal cavity, walked from the
        ''' outer end toward it, with only vdRs_e added. For non-eSof lists these are the indices
        ''' after vintIdxInterPrinc, for eSof the indices before it.
        ''' </summary>
        Private Function trasmittanzaUc_e(ByVal veTpCalc As eCalcTrasm, ByVal vlstStrati As EcBindingList(Of Strato), ByVal veTipoElem As eTipoElem, ByVal veHeatFlow As eHeatFlow, ByVal vintIdxInterPrinc As Int32, ByVal vdRs_e As Double, ByVal vblnUseCoeffCorrCond As Boolean) As Double

            Dim dblRes As Double = 0
            Dim dblResTerm As Double = 0
            If (vlstStrati Is Nothing) Then Return 0

            Dim intStartArr As Int32 = vlstStrati.Count - 1
            ' If the cavity is the last list item (non-eSof), the loop runs zero times and the
            ' result is 1 / vdRs_e: 0.04 gives 25.
            Dim intEndArr As Int32 = vintIdxInterPrinc + 1
            Dim intStep As Int32 = -1

            If (veTipoElem = eTipoElem.eSof) Then
                intStartArr = 0
                intEndArr = vintIdxInterPrinc - 1
                intStep = -intStep
            End If

            For i As Int32 = intStartArr To intEndArr Step intStep

                Select Case vlstStrati(i).Materiale.Famiglia

                    Case eMatFamiglie.ePannelloTubo

                    Case eMatFamiglie.eIntercapedine

                        Select Case vlstStrati(i).Materiale.TipoIntercapedine
                            Case eTipoInterc.None
                                'Nulla
                            Case eTipoInterc.NonVent
                                dblResTerm += ResIntercNonV(EcBase.Sng2Dbl(vlstStrati(i).Spessore), veHeatFlow)
                            Case Else
                                dblResTerm += ResIntercNonV(EcBase.Sng2Dbl(vlstStrati(i).Spessore), veHeatFlow)
                        End Select

                    Case Else
                        Dim dblS As Double = EcBase.Sng2Dbl(vlstStrati(i).Spessore / 1000)
                        Dim dblLambda As Double = CalcLambda(vlstStrati(i), veTpCalc, vblnUseCoeffCorrCond)
                        If (dblLambda <> 0) Then dblResTerm += dblS / dblLambda

                End Select

            Next

            dblResTerm += vdRs_e

            If (dblResTerm <> 0) Then
                Return 1 / dblResTerm
            Else
                Return 0
            End If

        End Function

        ''' <summary>
        ''' Near-side counterpart of trasmittanzaUc_e: layers between vdRs_i and the principal
        ''' cavity, with no exterior resistance. A cavity at the first walked position leaves only
        ''' vdRs_i, so 0.13 gives about 7.69.
        ''' </summary>
        Private Function trasmittanzaUc_i(ByVal veTpCalc As eCalcTrasm, ByVal vlstStrati As EcBindingList(Of Strato), ByVal veTipoElem As eTipoElem, ByVal veHeatFlow As eHeatFlow, ByVal vintIdxInterPrinc As Int32, ByVal vdRs_i As Double, ByVal vblnUseCoeffCorrCond As Boolean) As Double

            Dim dblRes As Double = 0
            Dim dblResTerm As Double = 0
            If (vlstStrati Is Nothing) Then Return 0

            Dim intStartArr As Int32 = 0
            Dim intEndArr As Int32 = vintIdxInterPrinc - 1
            Dim intStep As Int32 = 1

            If (veTipoElem = eTipoElem.eSof) Then
                intStartArr = vlstStrati.Count - 1
                intEndArr = vintIdxInterPrinc + 1
                intStep = -intStep
            End If

            dblResTerm = vdRs_i

            For i As Int32 = intStartArr To intEndArr Step intStep

                Select Case vlstStrati(i).Materiale.Famiglia

                    Case eMatFamiglie.ePannelloTubo

                    Case eMatFamiglie.eIntercapedine

                        Select Case vlstStrati(i).Materiale.TipoIntercapedine
                            Case eTipoInterc.None
                                'Nulla
                            Case eTipoInterc.NonVent
                                dblResTerm += ResIntercNonV(EcBase.Sng2Dbl(vlstStrati(i).Spessore), veHeatFlow)
                            Case Else
                                dblResTerm += ResIntercNonV(EcBase.Sng2Dbl(vlstStrati(i).Spessore), veHeatFlow)
                        End Select

                    Case Else
                        Dim dblS As Double = EcBase.Sng2Dbl(vlstStrati(i).Spessore / 1000)
                        Dim dblLambda As Double = CalcLambda(vlstStrati(i), veTpCalc, vblnUseCoeffCorrCond)
                        If (dblLambda <> 0) Then dblResTerm += dblS / dblLambda

                End Select

            Next

            If (dblResTerm <> 0) Then
                Return 1 / dblResTerm
            Else
                Return 0
            End If

        End Function

        ''' <summary>
        ''' Calcola indice dello strato isolante
        ''' </summary>
        ''' <param name="veTipoElem">Tipo di elemento</param>
		''' <param name="vlstStrati">Elenco degli strati</param>
		''' <returns>Indice dello strato isolante nell'array, -1 se inesistente</returns>
		''' <remarks>A partire dalla parte esterna della struttura per quella interna</remarks>
		Public Function IdxStratoIsolante(ByVal veTipoElem As eTipoElem, ByVal vlstStrati As EcBindingList(Of Strato)) As Int32

            ' Returns the 0-based index of the first insulating layer in walk order, reversed for
            ' eSof, skipping layers without a material; -1 for none or an empty list.
            Dim intRes As Int32 = -1

            If (vlstStrati.Count > 0) Then

                Dim intStartArr As Int32 = 0
                Dim intEndArr As Int32 = vlstStrati.Count - 1
                Dim intStep As Int32 = 1

                If (veTipoElem = eTipoElem.eSof) Then
                    intStartArr = intEndArr
                    intEndArr = 0
                    intStep = -intStep
                End If

                For i As Int32 = intStartArr To intEndArr Step intStep

                    If Not (vlstStrati(i).Materiale Is Nothing) Then

                        Select Case vlstStrati(i).Materiale.Famiglia
                            Case eMatFamiglie.eIsolanti
                                intRes = i
                                Exit For
                        End Select

                    End If

                Next

            End If

            Return intRes

        End Function

		''' <summary>
		''' Same search as IdxStratoIsolante for the first ePannelloTubo layer;
		''' TrasmittanzeStrutturaConPannello uses it to split the list.
		''' </summary>
		Public Function IdxStratoPannello(ByVal veTipoElem As eTipoElem, ByVal vlstStrati As EcBindingList(Of Strato)) As Int32

			Dim intRes As Int32 = -1

			If (vlstStrati.Count > 0) Then

				Dim intStartArr As Int32 = 0
				Dim intEndArr As Int32 = vlstStrati.Count - 1
				Dim intStep As Int32 = 1

				If (veTipoElem = eTipoElem.eSof) Then
					intStartArr = intEndArr
					intEndArr = 0
					intStep = -intStep
				End If

				For i As Int32 = intStartArr To intEndArr Step intStep

					If Not (vlstStrati(i).Materiale Is Nothing) Then

						Select Case vlstStrati(i).Materiale.Famiglia
							Case eMatFamiglie.ePannelloTubo
								intRes = i
								Exit For
						End Select

					End If

				Next

			End If

			Return intRes

		End Function

        ''' <summary>
        ''' Funzione per il calcolo della trasmittanza
        ''' </summary>
        ''' <param name="veTpCalc">Tipo di consumo da considerare: combustibile o energia elettrica</param>
        ''' <param name="vlstStrati">Lista degli strati presenti</param>
        ''' <param name="veTipoElem">Determina il tipo di elemento dell'involucro da calcolare</param>
        ''' <param name="vdRs_i">Resistenza termica superficiale interna</param>
        ''' <param name="vdRs_e">Resistenza termica superficiale esterna</param>
        ''' <param name="rdUint">Trasmittanza interna da calcolare</param>
        ''' <param name="rdUest">Trasmittanza esterna da calcolare</param>
        ''' <param name="vintIdx">Indice dello stato del pannello radiante. Se maggiore o uguale a zero il pannello sarà considerato questo specifico, in caso contrario viene cercato nella stratigrafia</param>
        <Obsolete("Lasciata solo per retrocompatibilità. Utilizzare la nuova TrasmittanzeStrutturaConPannello con parametro vblnUseCoeffCorrCond")>
        Public Sub TrasmittanzeStrutturaConPannello(ByVal veTpCalc As eCalcTrasm, ByVal vlstStrati As EcBindingList(Of Strato), ByVal veTipoElem As eTipoElem, ByVal veHeatFlow As eHeatFlow, ByVal vdRs_i As Double, ByVal vdRs_e As Double, ByRef rdUint As Double, ByRef rdUest As Double, Optional ByVal vintIdx As Int32 = -1)

            ' Behaves as the overload below with vblnUseCoeffCorrCond False.
            rdUint = 0
            rdUest = 0

            If (vlstStrati.Count > 0) Then

                Dim intIdxPannello As Int32 = -1

                If (vintIdx < 0 OrElse vintIdx >= vlstStrati.Count) Then
                    intIdxPannello = IdxStratoPannello(veTipoElem, vlstStrati)
                Else
                    intIdxPannello = vintIdx
                End If

                If (0 <= intIdxPannello AndAlso intIdxPannello < vlstStrati.Count) Then

                    Dim lstInternAPannello As New EcBindingList(Of Strato)
                    Dim lstPannELloAesterno As New EcBindingList(Of Strato)

                    For i As Int32 = 0 To vlstStrati.Count - 1

                        If (i < intIdxPannello) Then
                            lstInternAPannello.Add(vlstStrati(i))
                        Else
                            lstPannELloAesterno.Add(vlstStrati(i))
                        End If

                    Next


                    Dim dblTransTrov_1 As Double = TrasmittanzaStruttura(eCalcTrasm.eEnergia, lstInternAPannello, veTipoElem, veHeatFlow, IIf(veTipoElem = eTipoElem.eSof, 0.0, vdRs_i), IIf(veTipoElem = eTipoElem.eSof, vdRs_e, 0.0), False)
                    Dim dblTransTrov_2 As Double = TrasmittanzaStruttura(eCalcTrasm.eEnergia, lstPannELloAesterno, veTipoElem, veHeatFlow, IIf(veTipoElem = eTipoElem.eSof, vdRs_i, 0.0), IIf(veTipoElem = eTipoElem.eSof, 0.0, vdRs_e), False)

                    rdUint = IIf(veTipoElem = eTipoElem.eSof, dblTransTrov_2, dblTransTrov_1)
                    rdUest = IIf(veTipoElem = eTipoElem.eSof, dblTransTrov_1, dblTransTrov_2)

                    lstInternAPannello.Clear()
                    lstPannELloAesterno.Clear()
                    lstInternAPannello = Nothing
                    lstPannELloAesterno = Nothing

                End If

            End If

        End Sub


        'Nuovo parametro vblnUseCoeffCorrCond
        Public Sub TrasmittanzeStrutturaConPannello(ByVal veTpCalc As eCalcTrasm, ByVal vlstStrati As EcBindingList(Of Strato), ByVal veTipoElem As eTipoElem, ByVal veHeatFlow As eHeatFlow, ByVal vdRs_i As Double, ByVal vdRs_e As Double, ByRef rdUint As Double, ByRef rdUest As Double, ByVal vblnUseCoeffCorrCond As Boolean, Optional ByVal vintIdx As Int32 = -1)

            ' Both outputs start at 0 and stay 0 when the list is empty or no valid panel index is
            ' found.
            rdUint = 0
            rdUest = 0

            If (vlstStrati.Count > 0) Then

                Dim intIdxPannello As Int32 = -1

                ' An explicit vintIdx is used only when it is a valid index; otherwise the first
                ' panel in walk order is searched.
                If (vintIdx < 0 OrElse vintIdx >= vlstStrati.Count) Then
                    intIdxPannello = IdxStratoPannello(veTipoElem, vlstStrati)
                Else
                    intIdxPannello = vintIdx
                End If

                If (0 <= intIdxPannello AndAlso intIdxPannello < vlstStrati.Count) Then

                    Dim lstInternAPannello As New EcBindingList(Of Strato)
                    Dim lstPannELloAesterno As New EcBindingList(Of Strato)

                    ' Splits by list position, not walk order: items before the panel go to the
                    ' first list, the panel and everything after it to the second. ResStrOpaca
                    ' adds nothing for the panel, so its place only marks the split.
                    For i As Int32 = 0 To vlstStrati.Count - 1

                        If (i < intIdxPannello) Then
                            lstInternAPannello.Add(vlstStrati(i))
                        Else
                            lstPannELloAesterno.Add(vlstStrati(i))
                        End If

                    Next


                    ' Each part gets one surface resistance on its outer face and 0 on the panel
                    ' side; for eSof the list start faces vdRs_e, so the roles swap. The mode is
                    ' always eEnergia whatever veTpCalc is, and each part still goes through
                    ' ResTermSupStruttura, so a weak cavity in a part triggers the blended sum. An
                    ' empty part has transmittance 0.
                    Dim dblTransTrov_1 As Double = TrasmittanzaStruttura(eCalcTrasm.eEnergia, lstInternAPannello, veTipoElem, veHeatFlow, IIf(veTipoElem = eTipoElem.eSof, 0.0, vdRs_i), IIf(veTipoElem = eTipoElem.eSof, vdRs_e, 0.0), vblnUseCoeffCorrCond)
                    Dim dblTransTrov_2 As Double = TrasmittanzaStruttura(eCalcTrasm.eEnergia, lstPannELloAesterno, veTipoElem, veHeatFlow, IIf(veTipoElem = eTipoElem.eSof, vdRs_i, 0.0), IIf(veTipoElem = eTipoElem.eSof, 0.0, vdRs_e), vblnUseCoeffCorrCond)

                    ' rdUint is the part facing vdRs_i. Example: a wall with the panel at index 2
                    ' gets rdUint from items 0 and 1 with vdRs_i, and rdUest from items 2 onward
                    ' with vdRs_e.
                    rdUint = IIf(veTipoElem = eTipoElem.eSof, dblTransTrov_2, dblTransTrov_1)
                    rdUest = IIf(veTipoElem = eTipoElem.eSof, dblTransTrov_1, dblTransTrov_2)

                    lstInternAPannello.Clear()
                    lstPannELloAesterno.Clear()
                    lstInternAPannello = Nothing
                    lstPannELloAesterno = Nothing

                End If

            End If

        End Sub

#End Region


		''' <summary>
		''' Per-layer conductivity, with -1 meaning not applicable: panels and every cavity except
		''' non-ventilated ones. A non-ventilated cavity gets an equivalent value, thickness in
		''' metres over its interpolated resistance. Example: 20 mm with horizontal flow gives 0.02
		''' / 0.175 ≈ 0.114.
		''' </summary>
		Public Function CalcolaConduttivitaMateriale(ByVal vobjStrato As Strato, ByVal veHeatFlow As eHeatFlow) As Single

			Dim sngRes As Single = 0

			With vobjStrato.Materiale

				Select Case .Famiglia

					Case eMatFamiglie.eIntercapedine
						Select Case .TipoIntercapedine
							Case eTipoInterc.NonVent
								Dim dblRes As Double = ResIntercNonV(vobjStrato.Spessore, veHeatFlow)
								' A zero resistance, as with eHeatFlow.None, leaves 0.
								If (dblRes <> 0) Then sngRes = EcBase.Sng2Dbl(vobjStrato.Spessore / 1000) / dblRes
							Case eTipoInterc.None
								sngRes = -1
							Case Else
								sngRes = -1
						End Select

					Case eMatFamiglie.ePannelloTubo
						sngRes = -1

					Case Else
						sngRes = .Conduttivita
				End Select

			End With

			Return sngRes

		End Function


        ''' <summary>
        ''' Per-layer thermal resistance, -1 where it does not apply. Layers beyond ventilated
        ''' cavities are ruled out first through IntercDVpresenti; then the material decides:
        ''' non-ventilated cavities from RsInterNV, other cavities and panels -1, solid layers
        ''' thickness over conductivity.
        ''' </summary>
        Public Function CalcolaResTermicaMateriale(ByVal vlstStrati As EcBindingList(Of Strato), ByVal vobjStrato As Strato, ByVal veTipoElem As eTipoElem, ByVal veHeatFlow As eHeatFlow) As Single

            Dim sngRes As Single = 0
            Dim intIdx As Int32 = 0
            Dim intIdxAv As Int32 = 0
            Dim intIdxFrom As Int32 = 0

            ' Arguments bind by position: intIdx receives the highest weak code and intIdxAv the
            ' 1-based position of the first ventilated cavity. When no weak cavity precedes a
            ' strong one, that position moves to intIdxFrom and intIdxAv is cleared; when one
            ' does, intIdxAv stays nonzero.
            If Not (IntercDVpresenti(vlstStrati, veTipoElem, intIdx, intIdxAv)) Then
                intIdxFrom = intIdxAv
                intIdxAv = 0
            End If

            ' With a weak cavity present, every layer gets -1.
            If (intIdxAv <> 0) Then
                sngRes = -1
            ElseIf (intIdxFrom <> 0) Then
                ' Otherwise layers at or past the strong cavity's 1-based position, compared with
                ' NumStrato, get -1: at or below it for eSof, at or above it otherwise. Example: a
                ' strong cavity at list index 3 gives position 4, so for a wall NumStrato 4 and
                ' higher return -1.
                Select Case veTipoElem
                    Case eTipoElem.eSof
                        If (vobjStrato.NumStrato <= intIdxFrom) Then sngRes = -1
                    Case Else
                        If (vobjStrato.NumStrato >= intIdxFrom) Then sngRes = -1
                End Select
            End If

            If (sngRes <> -1) Then

                With vobjStrato.Materiale

                    Select Case .Famiglia

                        Case eMatFamiglie.eIntercapedine
                            Select Case .TipoIntercapedine
                                Case eTipoInterc.NonVent
                                    sngRes = ResIntercNonV(vobjStrato.Spessore, veHeatFlow)
                                Case eTipoInterc.None
                                    sngRes = -1
                                Case Else
                                    sngRes = -1
                            End Select

                        Case eMatFamiglie.ePannelloTubo
                            sngRes = -1

                        Case Else
                            ' Uses the declared Conduttivita directly, so no energy correction or
                            ' CoeffCorrCond applies as in the series sums; zero conductivity
                            ' leaves 0. Example: 250 mm at 0.5 gives 0.5.
                            Dim dblS As Double = EcBase.Sng2Dbl(vobjStrato.Spessore / 1000)
                            Dim dblRes As Double = EcBase.Sng2Dbl(.Conduttivita)
                            If (dblRes <> 0) Then sngRes = dblS / dblRes

                    End Select

                End With

            End If

            Return sngRes

        End Function

		''' <summary>
		''' Declared density of the layer's material, or -1 for any cavity and for radiant panels.
		''' </summary>
		Public Function CalcolaMassaVolMateriale(ByVal vobjStrato As Strato) As Single

			Dim sngRes As Single = 0

			With vobjStrato.Materiale

				Select Case .Famiglia

					Case eMatFamiglie.eIntercapedine
						Select Case .TipoIntercapedine
							Case eTipoInterc.NonVent
								sngRes = -1
							Case eTipoInterc.None
								sngRes = -1
							Case Else
								sngRes = -1
						End Select

					Case eMatFamiglie.ePannelloTubo
						sngRes = -1

					Case Else
						sngRes = .MassaVol

				End Select

			End With

			Return sngRes

		End Function

		''' <summary>
		''' Declared thermal capacity, with the same -1 rule for cavities and panels as
		''' CalcolaMassaVolMateriale.
		''' </summary>
		Public Function CalcolaCapTermMateriale(ByVal vobjStrato As Strato) As Single

			Dim sngRes As Single = 0

			With vobjStrato.Materiale

				Select Case .Famiglia

					Case eMatFamiglie.eIntercapedine
						Select Case .TipoIntercapedine
							Case eTipoInterc.NonVent
								sngRes = -1
							Case eTipoInterc.None
								sngRes = -1
							Case Else
								sngRes = -1
						End Select

					Case eMatFamiglie.ePannelloTubo
						sngRes = -1

					Case Else
						sngRes = .CapacitaTermica


				End Select

			End With

			Return sngRes

		End Function


        ''' <summary>
        ''' Per-layer Perm50, -1 where excluded. It uses the same IntercDVpresenti binding as
        ''' CalcolaResTermicaMateriale, but here a weak cavity rules out only the layers at or past
        ''' its position, not every layer.
        ''' </summary>
        Public Function CalcolaResVaporeCampoAsciutto(ByVal vlstStrati As EcBindingList(Of Strato), ByVal vobjStrato As Strato, ByVal veTipoElem As eTipoElem) As Single

            Dim sngRes As Single = 0
            Dim intIdx As Int32 = 0
            Dim intIdxAv As Int32 = 0
            Dim intIdxFrom As Int32 = 0

            If Not (IntercDVpresenti(vlstStrati, veTipoElem, intIdx, intIdxAv)) Then
                intIdxFrom = intIdxAv
                intIdxAv = 0
            End If


            ' First cut: layers at or past the first strong cavity, when no weak cavity precedes
            ' it.
            If (intIdxFrom <> 0) Then
                Select Case veTipoElem
                    Case eTipoElem.eSof
                        If (vobjStrato.NumStrato <= intIdxFrom) Then sngRes = -1
                    Case Else
                        If (vobjStrato.NumStrato >= intIdxFrom) Then sngRes = -1
                End Select
            End If

            If (sngRes <> -1) Then

                ' Second cut: layers at or past the first ventilated cavity when a weak one is
                ' present, with the comparison direction following the eSof rule.
                If (intIdxAv <> 0) Then
                    Select Case veTipoElem
                        Case eTipoElem.eSof
                            If (vobjStrato.NumStrato <= intIdxAv) Then sngRes = -1
                        Case Else
                            If (vobjStrato.NumStrato >= intIdxAv) Then sngRes = -1
                    End Select
                End If

                If (sngRes <> -1) Then

                    With vobjStrato.Materiale

                        Select Case .Famiglia

                            ' Cavities of every type and panels return -1; other layers return
                            ' Perm50 as stored, not multiplied by thickness as in
                            ' PermeanzaStruttura.
                            Case eMatFamiglie.eIntercapedine
                                Select Case .TipoIntercapedine
                                    Case eTipoInterc.NonVent
                                        sngRes = -1
                                    Case eTipoInterc.None
                                        sngRes = -1
                                    Case Else
                                        sngRes = -1
                                End Select

                            Case eMatFamiglie.ePannelloTubo
                                sngRes = -1

                            Case Else
                                sngRes = .Perm50

                        End Select

                    End With

                End If

            End If

            Return sngRes

        End Function

	End Module

End Namespace
