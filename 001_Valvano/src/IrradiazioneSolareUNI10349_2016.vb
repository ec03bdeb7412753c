''' <summary>
''' Computes, for each of the 12 months, the average daily total solar irradiation on a tilted
''' surface from the monthly horizontal diffuse and beam values. For each month it gets the solar
''' declination on a representative day and builds the coefficients of the incidence cosine as a
''' function of hour angle. It then finds the part of the daylight period when the sun is in front
''' of the surface, which may be two separate intervals. Rb_ integrates the beam ratio over that
''' period, and the result is combined with sky-diffuse and ground-reflected terms.
''' </summary>
Public Module IrradiazioneSolareUNI10349_2016
    ''' <summary>
    ''' Calcola l'irradiazione solare mensile su una superficie come da UNI10349-2016
    ''' </summary>
    ''' <param name="φ">latitudine</param>
    ''' <param name="γ">azimut</param>
    ''' <param name="β">inclinazione</param>
    ''' <param name="Hdh">irradiazione diffusa</param>
    ''' <param name="Hbh">irradiazione diretta</param>
    ''' <returns>irradiazione solare totale mensile su superficie in Wh/(m^2*giorno)</returns>
    Public Function H(ByVal φ As Double, ByVal γ As Double, ByVal β As Double, ByVal Hdh() As Double, ByVal Hbh() As Double) As Double()
        ' Ground reflectance factor, used only in the reflected term (1 - cos β)/2 of the tilt
        ' ratio.
        Dim rho As Double = 0.2

        ' Day of the year of each month's representative day, for example 17 is 17 January and 344
        ' is 10 December.
        Dim giorni_medi() As Integer = {17, 47, 75, 105, 135, 162, 198, 228, 258, 288, 318, 344}
        Dim Ht(11) As Double
        For i As Integer = 0 To 11
            ' Day angle in radians, for example January gives 2π·16/365 ≈ 0.275.
            Dim omega As Double = 2 * Math.PI * (giorni_medi(i) - 1) / 365
            Dim delta As Double = (180 / Math.PI) * (0.006918 - 0.399912 * Math.Cos(omega) + 0.070257 * Math.Sin(omega) - 0.006758 * Math.Cos(2 * omega) + 0.000907 * Math.Sin(2 * omega) - 0.002697 * Math.Cos(3 * omega) + 0.00148 * Math.Sin(3 * omega))

            ' Writes the incidence cosine on the surface as A + B·cos ω + C·sin ω. D and E give
            ' the horizontal one as D + E·cos ω, with ω the hour angle.
            Dim A As Double = Math.Sin(delta * Math.PI / 180) * (Math.Sin(φ * Math.PI / 180) * Math.Cos(β * Math.PI / 180) - Math.Cos(φ * Math.PI / 180) * Math.Sin(β * Math.PI / 180) * Math.Cos(γ * Math.PI / 180))
            Dim B As Double = Math.Cos(delta * Math.PI / 180) * (Math.Cos(φ * Math.PI / 180) * Math.Cos(β * Math.PI / 180) + Math.Sin(φ * Math.PI / 180) * Math.Sin(β * Math.PI / 180) * Math.Cos(γ * Math.PI / 180))
            Dim C As Double = Math.Cos(delta * Math.PI / 180) * (Math.Sin(β * Math.PI / 180) * Math.Sin(γ * Math.PI / 180))
            Dim D As Double = Math.Sin(delta * Math.PI / 180) * Math.Sin(φ * Math.PI / 180)
            Dim E As Double = Math.Cos(delta * Math.PI / 180) * Math.Cos(φ * Math.PI / 180)
            ' Sunset hour angle in degrees on the horizontal plane, so daylight spans -ω_tramonto
            ' to ω_tramonto.
            Dim ω_tramonto As Double = Math.Acos(-Math.Tan(φ * Math.PI / 180) * Math.Tan(delta * Math.PI / 180)) * 180 / Math.PI

            Dim ω_primo As Double = 0
            Dim ω_secondo As Double = 0
            Dim ω_primo1 As Double = 0
            Dim ω_secondo1 As Double = 0
            Dim DoSpezzata As Boolean = False

            ' Substituting t = tan(ω/2) turns the incidence-cosine equation into (A-B)t² + 2Ct +
            ' (A+B) = 0. A non-positive discriminant means the sign never changes, and A-B gives
            ' that sign: the surface is either lit all day or never lit. A zero-width interval
            ' makes Rb zero.
            If ((B ^ 2 + C ^ 2 - A ^ 2) <= 0) Then
                If ((A - B) > 0) Then
                    ω_primo = -ω_tramonto
                    ω_secondo = ω_tramonto
                Else
                    ω_primo = 0
                    ω_secondo = 0
                End If
            Else

                ' Both roots of the quadratic, turned back into hour angles in degrees by ω =
                ' 2·atan(t).
                Dim radice_positiva As Double = 2 * Math.Atan((-C - Math.Sqrt(B ^ 2 + C ^ 2 - A ^ 2)) / (A - B)) * 180 / Math.PI
                Dim radice_negativa As Double = 2 * Math.Atan((-C + Math.Sqrt(B ^ 2 + C ^ 2 - A ^ 2)) / (A - B)) * 180 / Math.PI

                ' C·cos ω - B·sin ω is the derivative of the incidence cosine. The swap makes
                ' radice_positiva the root where the surface starts being lit and radice_negativa
                ' the root where it stops.
                If (C * Math.Cos(radice_negativa * Math.PI / 180) > B * Math.Sin(radice_negativa * Math.PI / 180)) Then
                    Dim app As Double = radice_negativa
                    radice_negativa = radice_positiva
                    radice_positiva = app
                End If

                ' Clips the lit arc [radice_positiva, radice_negativa] to the daylight window.
                If (radice_positiva <= -ω_tramonto) Then
                    If (radice_negativa > ω_tramonto) Then
                        ω_primo = -ω_tramonto
                        ω_secondo = ω_tramonto
                    Else
                        ω_primo = -ω_tramonto
                        ω_secondo = radice_negativa
                    End If
                Else
                    If (radice_negativa > ω_tramonto) Then
                        ω_primo = radice_positiva
                        ω_secondo = ω_tramonto
                    Else
                        If (radice_positiva <= radice_negativa) Then
                            ω_primo = radice_positiva
                            ω_secondo = radice_negativa
                        Else
                            ' When radice_positiva > radice_negativa, the lit arc wraps through
                            ' ±180°.
                            If (radice_positiva <= ω_tramonto) Then
                                If (radice_negativa > -ω_tramonto) Then
                                    ' Both ends fall inside daylight, so the lit time is split
                                    ' into a morning piece ending at radice_negativa and an
                                    ' evening piece starting at radice_positiva.
                                    DoSpezzata = True

                                    ω_primo = -ω_tramonto
                                    ω_secondo = radice_negativa

                                    ω_primo1 = radice_positiva
                                    ω_secondo1 = ω_tramonto
                                Else
                                    ω_primo = radice_positiva
                                    ω_secondo = ω_tramonto
                                End If
                            Else
                                ' Lighting starts only after sunset, so only the morning piece
                                ' remains.
                                If (radice_negativa > -ω_tramonto) Then
                                    ω_primo = -ω_tramonto
                                    ω_secondo = radice_negativa
                                Else
                                    ω_primo = 0
                                    ω_secondo = 0
                                End If

                            End If
                        End If
                    End If
                End If
            End If


            Dim Rb As Double = Rb_(A, D, B, E, C, ω_tramonto, ω_primo, ω_secondo)

            ' Adds the second interval's ratio, since the integral over two pieces is the sum of
            ' their integrals.
            If DoSpezzata Then
                Dim rbb = Rb_(A, D, B, E, C, ω_tramonto, ω_primo1, ω_secondo1)
                Rb += rbb
            End If


            ' Global horizontal irradiation, used to turn the tilt ratio back into an amount.
            Dim Hdh_Hbh As Double = Hdh(i) + Hbh(i)

            ' Beam fraction times Rb, plus diffuse fraction times sky view (1+cos β)/2, plus
            ' reflected rho·(1-cos β)/2. For a vertical wall the last two factors are 0.5 and 0.1.
            Dim Ht_su_Hh As Double = (1 - Hdh(i) / Hdh_Hbh) * Rb + (Hdh(i) / Hdh_Hbh) * (1 + Math.Cos(β * Math.PI / 180)) / 2 + rho * (1 - Math.Cos(β * Math.PI / 180)) / 2
            Ht(i) = Ht_su_Hh * Hdh_Hbh
        Next
        Return Ht
    End Function
    ''' <summary>
    ''' Called with T=A, Th=D, U=B, Uh=E and V=C. The numerator is the exact integral of the tilted
    ''' incidence cosine over [ω_primo, ω_secondo], and the denominator is the integral of the
    ''' horizontal one over the whole day. Degrees are converted to radians for the linear terms.
    ''' </summary>
    Private Function Rb_(ByVal T As Double, ByVal Th As Double, ByVal U As Double, ByVal Uh As Double, ByVal V As Double, ByVal ωs As Double, ByVal ω_primo As Double, ByVal ω_secondo As Double) As Double
        Dim Rb As Double = 0
        ' ∫(Th + Uh·cos ω) from -ωs to ωs equals 2(Th·ωs + Uh·sin ωs).
        Dim D As Double = 2 * (Th * Math.PI / 180 * ωs + Uh * Math.Sin(ωs * Math.PI / 180))

        ' A zero denominator leaves the ratio at 0.
        If (D <> 0) Then
            Rb = (T * Math.PI / 180 * (ω_secondo - ω_primo) + U * (Math.Sin(ω_secondo * Math.PI / 180) - Math.Sin(ω_primo * Math.PI / 180)) - V * (Math.Cos(ω_secondo * Math.PI / 180) - Math.Cos(ω_primo * Math.PI / 180))) / D
        End If
        Return Rb
    End Function
End Module
