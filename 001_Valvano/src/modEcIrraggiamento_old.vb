' Computes, for each of the twelve months, the solar irradiation reaching a tilted surface with a
' given orientation. It works from the monthly horizontal daily irradiation, the site latitude,
' the tilt, the orientation and the ground reflectance. Callers set the inputs through the
' write-only properties, supply declinations through FDm or Calc_Declinazione, then call
' calcola_TUV, which starts a fixed chain of private subs. Each sub fills one set of
' twelve-element arrays and calls the next, ending with the monthly totals in IrradMens. All
' intermediate values are class fields shared by the steps, so each step relies on the fields
' written before it.
Imports System.Math

Module modEcIrraggiamento_old
#Region " Membri di ValvaNo "

	''' <summary>
	''' Stores every input, intermediate and result as an array indexed 0 to 11 with January first,
	''' so an instance keeps the state of its last calculation.
	''' </summary>
	Private Class Calc_Irr

		' agg 20/02/01

		'********************************************************************************************************************
		'All Variables
		'********************************************************************************************************************
		Dim sngThm(11) As Single
		Dim sngUhm(11) As Single
		Dim sngOmsm(11) As Single
		Dim sngOmcm(11) As Single
		Dim sngOmscm(11) As Single
		Dim sngRapporto(11) As Single
		Dim sngKTM(11) As Single
		Dim sngRbm(11) As Single
		Dim sngRm(11) As Single
		Dim sngHbhgm(11) As Single
		Dim sngHh0gm(11) As Single
		Dim sngHbgm(11) As Single
		Dim sngHgm(11) As Single

		Dim sngTm(11) As Single
		Dim sngUm(11) As Single
		Dim sngVm(11) As Single
		Dim Dm(11) As Single
		Dim Hhgm(11) As Single
		Dim exc As Exception
		''' <summary>
		''' February is fixed at 28 days, and calcola_Hm uses these counts to turn a daily mean into
		''' a monthly total.
		''' </summary>
		Dim ggMese() As Integer = {31, 28, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}
		''' <summary>
		''' Gives one day of the year per month, which feeds both the declination and the distance
		''' correction in calcola_Hh0gm.
		''' </summary>
		Public ggAnno() As Integer = {17, 47, 75, 105, 135, 162, 198, 228, 258, 288, 318, 344}

		Dim G0 As Double = 1.353
		''' <summary>
		''' Holds the last month index, not a count, so loops written as 0 To NMESI cover twelve
		''' months.
		''' </summary>
		Dim NMESI As Integer = 11

		Dim sngrifl_s(11) As Single
		Dim sngInclinazione As Single
		Dim sngOrientamento As Single
		''' <summary>
		''' Holds latitude degrees and minutes, always combined as comune(0)+comune(1)/60, so 45 and
		''' 30 give 45.5 degrees.
		''' </summary>
		Dim comune(1) As Single
		Dim sngHm(11) As Single

		'********************************************************************************************************************
		'Proprietà PROVVISORIE richieste dal calcolatore
		'********************************************************************************************************************
		Public WriteOnly Property FDm() As Single()
			Set(ByVal value() As Single)
				Dim i As Integer
				' Copies only the first twelve values, and an array shorter than that throws here.
				For i = 0 To Me.NMESI
					Dm(i) = value(i)
				Next
			End Set
		End Property
		Public WriteOnly Property FHhgm() As Single()
			Set(ByVal value() As Single)
				Dim i As Integer
				For i = 0 To Me.NMESI
					Hhgm(i) = value(i)
				Next
			End Set
		End Property
		Public WriteOnly Property InsComune() As Single()
			Set(ByVal value() As Single)
				comune(0) = value(0)
				comune(1) = value(1)
			End Set
		End Property
		Public WriteOnly Property Orientamento() As Single
			Set(ByVal Value As Single)
				sngOrientamento = Value
			End Set
		End Property

		Public WriteOnly Property Riflettanza_s() As Single
			Set(ByVal value As Single)
				Dim i As Integer
				' Sets one reflectance for every month, while Riflettanza writes a separate value
				' per month into the same array.
				For i = 0 To Me.NMESI
					sngrifl_s(i) = value
				Next
			End Set
		End Property

		Public WriteOnly Property Riflettanza() As Single()
			Set(ByVal value() As Single)
				Dim i As Integer
				For i = 0 To Me.NMESI
					sngrifl_s(i) = value(i)
				Next
			End Set
		End Property
		Public WriteOnly Property Inclinazione() As Single
			Set(ByVal Value As Single)
				sngInclinazione = Value
			End Set
		End Property
		Public ReadOnly Property ex() As Exception
			Get
				Return exc
			End Get
		End Property
		Public ReadOnly Property IrradMens() As Single()
			Get
				Return sngHm
			End Get
		End Property
		'********************************************************************************************************************
		'********************************************************************************************************************

		Public Function DegtoRad(ByVal sngGradi As Single) As Single
			Return CSng(sngGradi * EcBase.PiGreco() / 180)
		End Function

		'********************************************************************************************************************
		'All Sub and Functions
		'********************************************************************************************************************
		Public Function RadtoDeg(ByVal sngRad As Single) As Single
			Return CSng(sngRad * 180 / EcBase.PiGreco)
		End Function

		''' <summary>
		''' Overwrites Dm in place with 23.45·sin(360·(284+n)/365) degrees and returns that same
		''' array. For January, n=17 gives 296.88 degrees, a sine of -0.892 and a declination of
		''' about -20.92.
		''' </summary>
		Public Function Calc_Declinazione() As Single()
			Dim i As Integer
			For i = 0 To 11
				Dm(i) = CSng(23.45 * Sin(DegtoRad(CSng(360 * (284 + ggAnno(i)) / 365))))
			Next
			Return Dm
		End Function

		''' <summary>
		''' Computes T, U and V so that the incidence cosine on the surface is T+U·cos ω+V·sin ω,
		''' which needs Dm, comune, tilt and orientation set first. An exception anywhere in the
		''' chain is kept in ex and gives False. A Single division by zero or an Acos argument
		''' outside -1..1 gives Infinity or NaN rather than an exception, so such cases still return
		''' True.
		''' </summary>
		Public Function calcola_TUV() As Boolean
			Dim mese As Integer
			Try
				For mese = 0 To Me.NMESI
					sngTm(mese) = CSng(Sin(DegtoRad(Dm(mese))) * (Sin(DegtoRad(comune(0) + (comune(1) / 60))) * Cos(DegtoRad(sngInclinazione)) - Cos(DegtoRad(comune(0) + (comune(1) / 60))) _
						* Sin(DegtoRad(sngInclinazione)) * Cos(DegtoRad(sngOrientamento))))

					sngUm(mese) = CSng(Cos(DegtoRad(Dm(mese))) * (Cos(DegtoRad(comune(0) + (comune(1) / 60))) * Cos(DegtoRad(sngInclinazione)) + Sin(DegtoRad(comune(0) + (comune(1) / 60))) _
						* Sin(DegtoRad(sngInclinazione)) * Cos(DegtoRad(sngOrientamento))))

					sngVm(mese) = CSng(Cos(DegtoRad(Dm(mese))) * Sin(DegtoRad(sngInclinazione)) * Sin(DegtoRad(sngOrientamento)))
				Next
				calcola_Intermedie()
				Return True
			Catch excCalc As Exception
				exc = excCalc
				Return False

			End Try
		End Function

		''' <summary>
		''' Applies a 1+0.033·cos distance correction to the extraterrestrial horizontal
		''' irradiation, and 2π·ωs/360 converts the sunset hour angle from degrees to radians.
		''' </summary>
		Private Sub calcola_Hh0gm() ' KJ/h*m^2
			Dim i As Integer
			For i = 0 To Me.NMESI
				sngHh0gm(i) = CSng((1 / EcBase.PiGreco()) * G0 * (1 + 0.033 * Cos(DegtoRad(CSng((360 * ggAnno(i)) / 365)))) * (sngThm(i) * (2 * EcBase.PiGreco() * sngOmsm(i) / 360) + sngUhm(i) * Sin(DegtoRad(sngOmsm(i)))) * 24)
			Next
			calcola_KTM()
		End Sub

		''' <summary>
		''' Makes the diffuse fraction linear in KTM, so KTM 0.5 gives 0.881-0.486 = 0.395.
		''' </summary>
		Private Sub calcola_RAPPORTO()
			Dim i As Integer
			For i = 0 To Me.NMESI
				sngRapporto(i) = CSng(0.881 - 0.972 * sngKTM(i))
			Next
			calcola_Omegasc()
		End Sub

		''' <summary>
		''' Divides the measured horizontal irradiation by the extraterrestrial value, and a zero
		''' divisor yields Infinity or NaN.
		''' </summary>
		Private Sub calcola_KTM()
			Dim i As Integer
			For i = 0 To Me.NMESI
				sngKTM(i) = Hhgm(i) / sngHh0gm(i)
			Next
			calcola_RAPPORTO()
		End Sub

		''' <summary>
		''' Integrates the horizontal beam term from -ωs to +ωs, hence the factor 2, and only its
		''' ratio with sngHbgm is used later.
		''' </summary>
		Private Sub calcola_Hbhgm() ' KJ/m^2
			Dim i As Integer
			For i = 0 To Me.NMESI
				sngHbhgm(i) = CSng(2 * G0 * (sngThm(i) * (EcBase.PiGreco() / 180) * sngOmsm(i) + sngUhm(i) * Sin(DegtoRad(sngOmsm(i)))))
			Next
			calcola_Hh0gm()
		End Sub

		''' <summary>
		''' Takes the sunset hour angle as acos(-tan φ·tan δ), so latitude 45 and declination -20.92
		''' give acos(0.382), about 67.5 degrees, and an argument outside -1..1 gives NaN.
		''' </summary>
		Private Sub calcola_Intermedie()
			Dim i As Integer
			For i = 0 To Me.NMESI
				sngOmsm(i) = RadtoDeg(CSng(Acos(CSng(-Tan(DegtoRad(comune(0) + (comune(1) / 60))) * Tan(DegtoRad(Dm(i)))))))
				sngThm(i) = CSng(Sin(DegtoRad(Dm(i))) * Sin(DegtoRad(comune(0) + (comune(1) / 60))))
				sngUhm(i) = CSng(Cos(DegtoRad(Dm(i))) * Cos(DegtoRad(comune(0) + (comune(1) / 60))))
			Next
			calcola_Hbhgm()
		End Sub

		''' <summary>
		''' Finds the hour angles at which direct sun starts (sngOmcm) and stops (sngOmscm) reaching
		''' the tilted surface.
		''' </summary>
		Private Sub calcola_Omegasc()
			Dim i As Integer
			Dim Omc As Single()
			Dim Ome As Single()
			Dim Omau As Single()
			Dim Omas As Single()

			ReDim Omc(11)
			ReDim Ome(11)

			ReDim Omau(11)
			ReDim Omas(11)
			For i = 0 To Me.NMESI
				' With no real root, the incidence cosine keeps one sign all day, so the surface
				' sees the sun from -ωs to ωs or not at all.
				If Me.sngUm(i) ^ 2 + Me.sngVm(i) ^ 2 - Me.sngTm(i) ^ 2 <= 0 Then
					If Me.sngTm(i) - Me.sngUm(i) > 0 Then
						Me.sngOmcm(i) = -Me.sngOmsm(i)
						Me.sngOmscm(i) = Me.sngOmsm(i)
					Else
						Me.sngOmcm(i) = 0
						Me.sngOmscm(i) = 0
					End If
				Else
					Dim stemp1 As Single
					Dim stemp2 As Single
					Dim stemp3 As Single
					Dim stemp4 As Single
					Dim stemp5 As Single

					stemp1 = -Me.sngVm(i)
					stemp2 = CSng(Me.sngUm(i) ^ 2)
					stemp3 = CSng(Me.sngVm(i) ^ 2)
					stemp4 = CSng(Me.sngTm(i) ^ 2)
					stemp5 = Me.sngTm(i) - Me.sngUm(i)

					' Substituting t=tan(ω/2) turns the zero-incidence condition into
					' (T-U)t²+2Vt+(T+U)=0, whose two roots are these angles, and T equal to U
					' makes an angle ±180.
					Omc(i) = 2 * RadtoDeg(CSng(Atan(CSng((stemp1 + Math.Sqrt(stemp2 + stemp3 - stemp4)) / stemp5))))
					Ome(i) = 2 * RadtoDeg(CSng(Atan(CSng((stemp1 - Math.Sqrt(stemp2 + stemp3 - stemp4)) / stemp5))))

					' A positive V·cos ω-U·sin ω, the derivative of the incidence cosine, marks
					' the root where sunshine begins. Rounding to three decimals treats near-zero
					' cases as an end.
					If Math.Round(Me.sngVm(i) * Cos(Me.DegtoRad(Omc(i))), 3) > Math.Round(Me.sngUm(i) * Sin(Me.DegtoRad(Omc(i))), 3) Then
						Omau(i) = Omc(i)
						Omas(i) = Ome(i)
					Else
						Omau(i) = Ome(i)
						Omas(i) = Omc(i)
					End If


					If stemp2 + stemp3 - stemp4 <= 0 Then
						If Me.sngTm(i) + Me.sngUm(i) > 0 Then
							Me.sngOmcm(i) = -1 * Me.sngOmsm(i)
						Else
							Me.sngOmcm(i) = 90
						End If
					Else
						' Replaces a start earlier than sunrise with -ωs, which keeps the interval
						' inside the horizontal day.
						If Math.Abs(Omau(i)) < Math.Abs(Me.sngOmsm(i)) Then
							Me.sngOmcm(i) = Omau(i)
						Else
							Me.sngOmcm(i) = -1 * Me.sngOmsm(i)
						End If
					End If
					If stemp2 + stemp3 - stemp4 <= 0 Then
						If Me.sngTm(i) + Me.sngUm(i) > 0 Then
							Me.sngOmscm(i) = Me.sngOmsm(i)
						Else
							Me.sngOmscm(i) = 90
						End If
					Else
						If Math.Abs(Omas(i)) < Math.Abs(Me.sngOmsm(i)) Then
							Me.sngOmscm(i) = Omas(i)
						Else
							Me.sngOmscm(i) = Me.sngOmsm(i)
						End If
					End If
				End If
			Next
			calcola_Hbgm()
		End Sub

		Private Sub calcola_Hbgm()
			Dim i As Integer
			For i = 0 To Me.NMESI
				' Uses the same form as sngHbhgm, so the ratio in calcola_Rbm compares two
				' integrals of matching shape.
				Me.sngHbgm(i) = CSng(G0 * (Me.sngTm(i) * (EcBase.PiGreco() / 180) * (Me.sngOmscm(i) - Me.sngOmcm(i)) + Me.sngUm(i) * (Math.Sin(Me.DegtoRad(Me.sngOmscm(i))) - Math.Sin(Me.DegtoRad(Me.sngOmcm(i)))) - Me.sngVm(i) * (Math.Cos(Me.DegtoRad(Me.sngOmscm(i))) - Math.Cos(Me.DegtoRad(Me.sngOmcm(i))))))
			Next
			calcola_Rbm()
		End Sub

		Private Sub calcola_Rbm()
			Dim i As Integer
			For i = 0 To Me.NMESI
				Me.sngRbm(i) = Me.sngHbgm(i) / Me.sngHbhgm(i)
			Next
			calcola_Rm()
		End Sub

		Private Sub calcola_Rm()
			Dim i As Integer
			For i = 0 To Me.NMESI
				' Scales beam by Rbm, diffuse by the sky view (1+cos β)/2 and ground reflection by
				' (1-cos β)/2, so a flat surface with Rbm 1 gives Rm 1.
				Me.sngRm(i) = CSng(Me.sngRbm(i) * (1 - Me.sngRapporto(i)) + Me.sngRapporto(i) * ((1 + Math.Cos(Me.DegtoRad(Me.sngInclinazione))) / 2) + Me.sngrifl_s(i) * ((1 - Math.Cos(Me.DegtoRad(Me.sngInclinazione))) / 2))
			Next
			calcola_Hgm()
		End Sub

		Private Sub calcola_Hgm()
			Dim i As Integer
			For i = 0 To Me.NMESI
				Me.sngHgm(i) = Me.sngRm(i) * Me.Hhgm(i)
			Next
			calcola_Hm()
		End Sub

		Private Sub calcola_Hm()
			Dim i As Integer
			For i = 0 To Me.NMESI
				' Multiplies the daily mean by the days in the month to give the totals returned
				' by IrradMens.
				Me.sngHm(i) = Me.sngHgm(i) * Me.ggMese(i)
			Next
		End Sub

	End Class
#End Region
End Module
