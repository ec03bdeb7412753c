Imports System.Math

Namespace EcShadow
Module mdlEcShadow

#Region "Public Class and Enum"



    ''' <summary>
    ''' Horizontal coordinates in degrees: Alfa is the solar altitude, and Azimut follows
    ''' W2CoordOriz's convention.
    ''' </summary>
    Public Class CoordOriz

        Public Property Alfa() As Single
        Public Property Azimut() As Single

        ReadOnly Property Pnt() As PointF
            Get
                ' X carries the azimuth and Y the altitude.
                Return New PointF(Azimut, Alfa)
            End Get
        End Property

    End Class


    Public Enum eSunPathStatus
        eSunNeverRise = -1
        eSunRiseAndSet = 0
        eSunNeverSet = 1
    End Enum

#End Region

#Region "Functions"

    'Equinozio di Primavera 21/03
    Public Function SpringEquinox(vintYear As Integer) As DateTime
        Return New DateTime(vintYear, 3, 21)
    End Function

    'Equinozio di Autunno 23/09
    Public Function FallEquinox(vintYear As Integer) As DateTime
        Return New DateTime(vintYear, 9, 23)
    End Function

    'Solstizio d'Inverno 21/12
    Public Function WinterSolstice(vintYear As Integer) As DateTime
        Return New DateTime(vintYear, 12, 21)
    End Function

    'Solstizio d'Estate 21/06
    Public Function SummerSolstice(vintYear As Integer) As DateTime
        Return New DateTime(vintYear, 6, 21)
    End Function

    'Seno di un angolo espresso in gradi sessagesimali
    Public Function SinDeg(vsngAngle As Single) As Single
        Dim rsngRet = 0.0
        ' Exact results at multiples of 90 avoid residues such as sin(180°) ≈ 1e-16 from the
        ' radian conversion. CosDeg and TanDeg do the same.
        Select Case vsngAngle
            Case 0 : rsngRet = 0
            Case 90 : rsngRet = 1
            Case 180, -180 : rsngRet = 0
            Case -90, 270 : rsngRet = -1
            Case Else : rsngRet = Sin(vsngAngle * PI / 180)
        End Select
        Return rsngRet
    End Function

    'Coseno di un angolo espresso in gradi sessagesimali
    Public Function CosDeg(vsngAngle As Single) As Single
        Dim rsngRet = 0.0
        Select Case vsngAngle
            Case 0 : rsngRet = 1
            Case 90 : rsngRet = 0
            Case 180, -180 : rsngRet = -1
            Case -90, 270 : rsngRet = 0
            Case Else : rsngRet = Cos(vsngAngle * PI / 180)
        End Select
        Return rsngRet
    End Function

    'Tangente di un angolo espresso in gradi sessagesimali
    Public Function TanDeg(vsngAngle As Single) As Single
        Dim rsngRet = 0.0
        Select Case vsngAngle
            Case 0, 180, -180 : rsngRet = 0
            Case Else : rsngRet = Tan(vsngAngle * PI / 180)
        End Select
        Return CSng(rsngRet)
    End Function

    'Converte un angolo espresso in radianti in gradi sessagesimali
    Public Function Rad2Deg(vsngAngle As Single) As Single
        Return (vsngAngle * 180 / PI)
    End Function

    'Converte un angolo espresso in gradi sessagesimali in radiante
    Public Function Deg2Rad(vsngAngle As Single) As Single
        Return (vsngAngle * PI / 180)
    End Function

    'Calcola l'altezza solare nota l'angolo orario e la declinazione
    Public Function W2Alfa(vsngW As Single, vsngDecl As Single, _
                           vsngLat As Single) As Single

        Return Rad2Deg(Asin(SinDeg(vsngLat) * SinDeg(vsngDecl) + _
                CosDeg(vsngLat) * CosDeg(vsngDecl) * CosDeg(vsngW)))
    End Function

    'Calcola l'angolo orario nota l'altezza solare e la declinazione
    Public Function Alfa2W(vsngAlfa As Single, vsngDecl As Single, _
                                vsngLat As Single) As Single

        Return Rad2Deg(Acos( _
                        (SinDeg(vsngAlfa) - SinDeg(vsngLat) * SinDeg(vsngDecl)) _
                        / (CosDeg(vsngLat) * CosDeg(vsngDecl))))

    End Function

    'Converte un angolo espresso in gradi sessagesimali tra -180 e 180
    Public Function FormatAngle180(vsngAngle As Single) As Single
        ' Int floors, so the remainder falls in [0, 360) before folding. For example, 370 gives
        ' 10, −190 gives 170 and 200 gives −160, while 180 stays 180.
        Dim lngRev As Integer = CInt(Int(vsngAngle / 360))
        Dim lSngRet = vsngAngle - lngRev * 360
        Select Case lSngRet
            Case Is > 180 : lSngRet = lSngRet - 360
            Case Is < -180 : lSngRet = 360 + lSngRet
            Case Else : lSngRet = lSngRet
        End Select
        Return lSngRet
    End Function

    'Converte un angolo espresso in gradi sessagesimali tra 0 e 360
    Public Function FormatAngle360(vsngAngle As Single) As Single
        ' The revolution count is floored, so −30 gives 330 and 725 gives 5.
        Dim lngRev As Integer = CInt(Int(vsngAngle / 360))
        Dim lSngRet = vsngAngle - lngRev * 360
        If lSngRet < 0 Then lSngRet = 360 + lSngRet
        Return lSngRet
    End Function

    'Calcola le coordinate orizzontali per un determinato
    'Angolo orario in una determinata latitudine
    Public Function W2CoordOriz(vsngW As Single, vsngDecl As Single, _
                                vsngLat As Single) As CoordOriz


        W2CoordOriz = New CoordOriz
        W2CoordOriz.Alfa = W2Alfa(vsngW, vsngDecl, vsngLat)

        Dim lSinAzimut As Single
        Dim lCosAzimut As Single
        ' At the zenith cos(Alfa) is zero and the azimuth is undefined, so it is fixed at 0
        ' instead of dividing by zero.
        If W2CoordOriz.Alfa = 90 Then
            lSinAzimut = 0
            lCosAzimut = 1
        Else
            ' Azimuth is measured from south, positive towards west. At lat 45, decl 0 and w 0 the
            ' cosine is sin45/cos45 = 1, which gives azimuth 0.
            lSinAzimut = SinDeg(vsngW) * CosDeg(vsngDecl) / CosDeg(W2CoordOriz.Alfa)
            lCosAzimut = (-SinDeg(vsngDecl) * CosDeg(vsngLat) + CosDeg(vsngDecl) * SinDeg(vsngLat) * CosDeg(vsngW)) / CosDeg(W2CoordOriz.Alfa)
        End If
        ' North of the equator the azimuth stays in (−180, 180], with south at 0. Elsewhere it is
        ' kept in [0, 360), so the noon sun at 180 (north) does not jump between +180 and −180.
        If vsngLat > 0 Then
            W2CoordOriz.Azimut = FormatAngle180(Rad2Deg(Atan2(lSinAzimut, lCosAzimut)))
        Else
            W2CoordOriz.Azimut = FormatAngle360(Rad2Deg(Atan2(lSinAzimut, lCosAzimut)))
        End If

    End Function

    'Calcola l'angolo orario note le coordinate orizzontali e la declinazione
    Public Function CoordOriz2W(vsngAzim As Single, vsngDecl As Single, _
                                vsngLat As Single, ByRef rsngW As Single) As Boolean

        ' Solves for the hour angle at which the sun reaches azimuth vsngAzim on a day of
        ' declination vsngDecl. Returns False, with rsngW left unassigned, when there is no
        ' solution.
        Dim lblnRet = False


        Select Case vsngLat
            ' At the poles the hour angle follows the azimuth directly, with no equation to solve.
            Case -90
                rsngW = (180 - vsngAzim)
                lblnRet = True
            Case 90
                rsngW = vsngAzim
                lblnRet = True
            Case Else

                ' On the equator at zero declination A and C are both zero. Every azimuth then
                ' gives the same equation, and no hour angle is returned.
                If ((vsngLat = 0) And (vsngDecl = 0)) Then
                    lblnRet = False
                Else
                    ' Substituting t = tan(w/2) turns the azimuth condition into (A+C)·t² + 2B·t +
                    ' (A−C) = 0. R3, R2 and R1 are its coefficients, and w = 2·atan(t).
                    Dim A As Single = SinDeg(vsngAzim) * SinDeg(vsngDecl) * CosDeg(vsngLat)
                    Dim B As Single = CosDeg(vsngAzim) * CosDeg(vsngDecl)
                    Dim C As Single = SinDeg(vsngAzim) * CosDeg(vsngDecl) * SinDeg(vsngLat)

                    Dim R3 As Single = A + C
                    Dim R2 As Single = 2 * B
                    Dim R1 As Single = A - C


                    ' With A + C = 0 the t² term vanishes, and hour angle 0 is returned as a
                    ' success.
                    If R3 = 0 Then
                        'non è una equazione biquadratica
                        rsngW = 0
                        lblnRet = True
                    Else

                        ' A negative discriminant means no hour angle of that day gives the
                        ' requested azimuth, so False is returned.
                        Dim lDblDel As Single = Pow(R2, 2) - 4 * (R3) * (R1)

                        If lDblDel < 0 Then
                            lblnRet = False
                        Else
                            Dim w1 As Single
                            Dim w2 As Single

                            If R3 = 0 Then
                                w1 = 0
                                w2 = 0
                            Else
                                w1 = 2.0 * Rad2Deg(Atan((-R2 - Sqrt(lDblDel)) / (2.0 * R3)))
                                w2 = 2.0 * Rad2Deg(Atan((-R2 + Sqrt(lDblDel)) / (2.0 * R3)))
                            End If

                            If vsngLat >= 0 Then
                                ' Each root is an hour angle in (−180, 180). The sign of B·cos w +
                                ' C·sin w picks one of them, and the pick is swapped south of the
                                ' equator.
                                If B * CosDeg(w1) + C * SinDeg(w1) > 0 Then
                                    rsngW = w1
                                Else
                                    rsngW = w2
                                End If
                            Else
                                If B * CosDeg(w1) + C * SinDeg(w1) > 0 Then
                                    rsngW = w2
                                Else
                                    rsngW = w1
                                End If
                            End If

                            lblnRet = True

                        End If

                    End If

                End If
        End Select

        Return lblnRet



    End Function

    'Calcola l'angolo orario associato ad un orario
    Public Function TimeToHourAngle(vdatTime As DateTime) As Single
        ' Only the clock fields are used, at 15° per hour with 0 at noon, so 14:30 gives 37.5. No
        ' longitude or equation-of-time correction is applied, so the time is taken as solar time.
        Dim lintHour = vdatTime.Hour
        Dim lintMin = vdatTime.Minute
        Dim lintSec = vdatTime.Second
        Dim lSngHour As Single = lintHour + lintMin / 60 + lintSec / 3600
        Return 15 * (lSngHour - 12)
    End Function

    'Calcola l'ora associata ad un Angolo Orario
    Public Function HourAngleToTime(vsngW As Single) As Single
        ' Inverse of TimeToHourAngle in decimal hours, so −90 gives 6.0.
        Return 12 + vsngW / 15
    End Function

    'Converte l'ora legale in ora solare
    Public Function SolarTime(vdatDay As DateTime) As DateTime
        Dim ldatTest As DateTime
        ' Daylight saving is judged by the local machine's time zone, and one hour is then
        ' removed.
        If vdatDay.IsDaylightSavingTime() Then
            ldatTest = vdatDay.Subtract(New TimeSpan(1, 0, 0))
        Else
            ldatTest = vdatDay
        End If
        Return ldatTest
    End Function

    'Ritorna la parte Gradi e Primi da un'angolo espresso in gradi decimali
    Public Sub AngleDec2Sess(vsngAngle As Single, ByRef rintDeg As Integer, _
                             ByRef rintMins As Integer)
        '-----------------------------------------------------------------
        rintDeg = CInt(IIf(vsngAngle < 0, -1, 1)) * CInt(Int(Abs(vsngAngle)))
        ' The sign is carried only by the degrees, and the minutes are non-negative and rounded.
        ' For example, −12.25 gives −12 and 15.
        rintMins = (Abs(vsngAngle) - Abs(rintDeg)) * 60
        If rintMins = 60 Then rintDeg += CInt(IIf(vsngAngle < 0, -1, 1)) : rintMins = 0
        '-----------------------------------------------------------------
    End Sub

    'Ritorna un angolo in gradi decimali dalla parte Gradi e Primi
    Public Function AngleSess2Dec(vintDeg As Integer, vintMins As Integer) As Single
        '-----------------------------------------------------------------
        Dim lintSign = 1
        ' With zero degrees the sign comes from the minutes, so (0, −30) gives −0.5. Otherwise the
        ' degrees' sign applies to both, so (−12, 15) gives −12.25.
        If vintDeg = 0 Then
            If vintMins < 0 Then
                lintSign = -1
            End If
        Else
            If vintDeg < 0 Then
                lintSign = -1
            End If
        End If
        Return lintSign * Abs(vintDeg) + lintSign * Abs(vintMins) / 60
        '-----------------------------------------------------------------
    End Function

    'Ritorna un angolo in gradi sessagesimali formattato
    Public Function FormatAngleSess(vsngAngle As Single) As String
        '-----------------------------------------------------------------
        Dim lintDeg = 0
        Dim lintMins = 0
        AngleDec2Sess(vsngAngle, lintDeg, lintMins)
        Return String.Format("{0}°{1:00}'", lintDeg, lintMins)
        '-----------------------------------------------------------------
    End Function

    'Calcola la Declinazione da un dato giorno
    Public Function Declination(vdatDay As DateTime) As Single
        '-----------------------------------------------------------------
        Dim lintDay = vdatDay.DayOfYear
        Dim lintDaysYear = 365
        If DateTime.IsLeapYear(vdatDay.Year) Then
            lintDaysYear += 1
        End If
        ' For example, 21 June in a non-leap year is day 172: 360·456/365 = 449.75°, sin ≈ 1,
        ' giving about +23.45. Leap years divide by 366.
        Return 23.45 * SinDeg(360.0F * (284 + lintDay) / lintDaysYear)
        '-----------------------------------------------------------------
    End Function

    'Stato del tracciato solare (Sorge e tramonta, Sempre sorge, Sempre tramonta)
    Public Function SunPathStatus(vsngDecl As Single, vsngLat As Single) As eSunPathStatus
        Dim lRet As eSunPathStatus
        ' A sum or difference beyond 90 puts the whole path on one side of the horizon. For
        ' example, lat 70 with decl +23.45 gives 93.45, so the sun never sets; with decl −23.45
        ' the difference is 93.45, so it never rises.
        If Abs(vsngDecl + vsngLat) <= 90 And Abs(vsngDecl - vsngLat) <= 90 Then
            lRet = eSunPathStatus.eSunRiseAndSet
        ElseIf Abs(vsngDecl + vsngLat) > 90 Then
            lRet = eSunPathStatus.eSunNeverSet
        Else
            lRet = eSunPathStatus.eSunNeverRise
        End If
        Return lRet
    End Function

    'Ritorna l'Angolo Orario associato al sorgere del sole
    'per una certa declinazione in una certa Latitudine
    Public Function SunRiseHourAngle(vsngDecl As Single, vsngLat As Single) As Single
        ' Negative (morning) root of cos w = −tan(lat)·tan(decl). For example, lat 45 and decl 0
        ' give −90, which is 06:00 solar time. Only meaningful for eSunRiseAndSet: otherwise the
        ' Acos argument leaves [−1, 1] and the result is NaN.
        Return -Rad2Deg(Acos(-TanDeg(vsngLat) * TanDeg(vsngDecl)))
    End Function

    'Costruzione della sola parte visibile del tracciato solare di una giornata
    Public Function BuildSunPathDecl(vdatDay As DateTime, vsngLat As Single, _
                                     vsngAzim0 As Single, vsngAzim1 As Single, _
                                     ByRef rudtCoordOriz() As CoordOriz) As Boolean

        ' Fills the caller's pre-sized array with evenly spaced hour angles over the visible part
        ' of the day, and its upper bound sets the number of steps. Returns False, leaving the
        ' array untouched, when the sun never rises or the bounding azimuths give no hour angle.
        Dim lblnRet = False
        Try
            Dim lSngWmin As Single = 0
            Dim lSngWmax As Single = 0

            Dim lsngDecl = Declination(vdatDay)

            Select Case SunPathStatus(lsngDecl, vsngLat)
                Case eSunPathStatus.eSunNeverRise
                    Exit Function

                Case eSunPathStatus.eSunNeverSet
                    ' When the sun never sets, the path is cut between the hour angles at
                    ' vsngAzim0 and vsngAzim1. The azimuths are used only in this case.
                    If Not CoordOriz2W(vsngAzim0, lsngDecl, vsngLat, lSngWmin) Then
                        Exit Function
                    End If
                    If Not CoordOriz2W(vsngAzim1, lsngDecl, vsngLat, lSngWmax) Then
                        Exit Function
                    End If

                Case eSunPathStatus.eSunRiseAndSet
                    lSngWmin = SunRiseHourAngle(lsngDecl, vsngLat)
                    ' Rise to set is symmetric about noon, so the set angle is the negated rise
                    ' angle.
                    lSngWmax = -lSngWmin

            End Select

            Dim lintMax = UBound(rudtCoordOriz)

            For i = 0 To lintMax
                ' For example, upper bound 4 with a minimum of −90 gives −90, −45, 0, 45, 90.
                Dim lsngW = lSngWmin + i * (lSngWmax - lSngWmin) / lintMax
                rudtCoordOriz(i) = W2CoordOriz(lsngW, lsngDecl, vsngLat)
            Next

            lblnRet = True
        Catch ex As Exception
            lblnRet = False
        End Try

        Return lblnRet

    End Function

    'Costruzione del tracciato solare ad una certa ora per il periodo
    'che va dal solstizio d'estate a quello d'inverno
    Public Function BuildSunPathHourAngle(vsngW As Single, vsngLat As Single, _
                                          vsngAzim0 As Single, vsngAzim1 As Single, _
                                          ByRef rudtCoordOriz() As CoordOriz) As Boolean

        ' Keeps the same hour angle while the declination steps evenly from the current year's
        ' summer solstice value (about +23.45) to the winter one (about −23.45).
        Dim lblnRet = False

        Try
            Dim lsngDeclMin = Declination(SummerSolstice(DateTime.Now.Year))
            Dim lsngDeclMax = Declination(WinterSolstice(DateTime.Now.Year))

            Dim lintMax = UBound(rudtCoordOriz)

            For i = 0 To lintMax
                Dim lsngDecl = lsngDeclMin + i * (lsngDeclMax - lsngDeclMin) / lintMax
                rudtCoordOriz(i) = W2CoordOriz(vsngW, lsngDecl, vsngLat)
            Next

            lblnRet = True

        Catch ex As Exception
            lblnRet = False
        End Try

        Return lblnRet
    End Function

    'Calcolo della posizione del sole dato il giorno l'ora e la latitudine
    Public Function GetSunPos(vsngW As Single, vdatDay As DateTime, _
                              vsngLat As Single) As CoordOriz
        Dim lsngDecl = Declination(vdatDay)
        Return W2CoordOriz(vsngW, lsngDecl, vsngLat)
    End Function

    Public Sub SunRiseAndSet(vsngLat As Single, vdtData As DateTime, _
                                   ByRef rstrAlba As String, ByRef rstrTramonto As String)


        '------------------------------------------------------------------------------
        Dim lintOre As Integer
        Dim lintMinuti As Integer
        Dim lsngDecl As Single
        Dim lstrAlba As String
        Dim lstrTramonto As String
        Dim lsngW As Single
        '------------------------------------------------------------------------------
        lstrAlba = "-"
        lstrTramonto = "-"
        '------------------------------------------------------------------------------
        If Math.Abs(vsngLat) = 90 Then
            rstrAlba = lstrAlba
            rstrTramonto = lstrTramonto
            Exit Sub
        End If
        '------------------------------------------------------------------------------
        lsngDecl = Declination(vdtData)
        Select Case SunPathStatus(lsngDecl, vsngLat)
            Case Is = mdlEcShadow.eSunPathStatus.eSunRiseAndSet
                'Ci sono sia alba che tramonto
                '------------------------------
                lsngW = SunRiseHourAngle(lsngDecl, vsngLat)
                ' Int takes the whole hour of the decimal time and the rest becomes minutes, so
                ' 6.5 gives "06:30". The times are solar, not clock time.
                lintOre = Int(HourAngleToTime(lsngW))
                lintMinuti = (HourAngleToTime(lsngW) - lintOre) * 60
                If lintMinuti = 60 Then lintOre += 1 : lintMinuti = 0
                lstrAlba = String.Format("{0:00}:{1:00}", lintOre, lintMinuti)
                lintOre = Int(HourAngleToTime(-lsngW))
                lintMinuti = (HourAngleToTime(-lsngW) - lintOre) * 60
                If lintMinuti = 60 Then lintOre += 1 : lintMinuti = 0
                lstrTramonto = String.Format("{0:00}:{1:00}", lintOre, lintMinuti)
        End Select
        '------------------------------------------------------------------------------
        rstrAlba = lstrAlba
        rstrTramonto = lstrTramonto
        '------------------------------------------------------------------------------
    End Sub

#End Region

End Module
End Namespace
