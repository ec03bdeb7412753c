Public Module modEcIrraggiamento
    ' Conversion factor between MegaJoules and kWh (1 kWh = 3.6 MJ)
    Public MJTOKW As Single = CSng(3.6)
    ' ''
    ' ' Specifies the mean value of extraterrestrial direct curve irradiation
    ' ' @see G0 to get the value of radiation.
    ' ' The unit of measurement is W / m ^ 2
    ' ''
    Private G0 As Integer = 1353

    ' ' Specifies the type of measure being used to calculate daily and monthly average radiation general.
    ' ' the value 0 specifies G0, defines that are used, instead, daily and monthly average horizontal extraterrestrial radiation.
    ' ' @see G0 ; RadiationType
    Private Gref As Integer = 1

    ''
    ' Specifies the type of measure being used to calculate daily and monthly average radiation general.
    ' 0 Represents G0, meaning that it is instead used to monthly and daily average horizontal extraterrestrial radiation
    ' @see G0 ; GlobalRadiationType
    '
    Public ReadOnly Property f_gRef() As Integer
        Get
            Return Gref
        End Get
    End Property

    '
    ' Returns the direct hourly irradiation over an inclined plane
    ' between two definite hours of the day.
    ' The returned value may be the irradiation in presence of shadows or
    ' the extraterrestrial.
    ' @param vsngDecl the declination of the sun on the specified day
    ' @param vsngLat the latitude of the place where you are studying the irradiation
    ' @param vsngBeta The inclination of the plain to the horizontal axis
    ' @param vsngGamma Orientation of the plane in relation to the south
    ' @param sngStart The hour from which to start the calculation of irradiation [h]
    ' @param sngEnd The hour in which to stop the calculation of irradiation [h]
    ' @param rsngAlfa An array, passed by reference, containing the values of
    ' azimuth functions horizon that define any shadows.
    ' @param vblnWithShadows Specifies whether to consider the irradiation
    ' direct including shadows or extraterrestrial direct.
    ' Supplying True considered irradiation includes also the shadows
    ' Supplying False means you do not consider shadow irradiation
    ' extraterrestrial.
    ' @return the estimated hour irradiation [Wh/m²]
    '
    Public Function IrradDirect(ByVal vsngDecl As Single, ByVal vsngLat As Single, ByVal vsngBeta As Single, _
                                ByVal vsngGamma As Single, ByVal sngStart As Single, ByVal sngEnd As Single, _
                                ByRef rsngAlfa As Single(), ByVal vblnWithShadows As Boolean) As Single
        Dim sngWi, sngWii As Single ' The hours of sunshine
        Dim sngT, sngU, sngV As Single
        Dim lblnErrors As Boolean

        lblnErrors = HourRangePlane(vsngDecl, vsngLat, vsngBeta, vsngGamma, sngWi, sngWii, sngT, sngU, sngV)
        If lblnErrors Then
            If vblnWithShadows Then
                IrradDirect = IrradPlane(sngWi, sngWii, sngT, sngU, sngV, vsngBeta, vsngGamma) _
                     - IrradShadowed(vsngDecl, vsngLat, sngWi, sngWii, sngT, sngU, sngV, _
                                     sngStart, sngEnd, vsngBeta, vsngGamma, rsngAlfa)
            Else
                IrradDirect = IrradPlane(sngWi, sngWii, sngT, sngU, sngV, vsngBeta, vsngGamma)
            End If
        Else
            IrradDirect = 0
        End If

    End Function

    ' <summary>
    ' Determines the time range on which exposed a given surface to direct sunlight.
    ' </summary>
    ' <param name="vsngDecl">The declination of the day calculus</param>
    ' <param name="vsngLat">The latitude of the site</param>
    ' <param name="vsngBeta">The slope of the plane respect to ground</param>
    ' <param name="vsngGamma">The azimuth angle of the surface respect to south</param>
    ' <param name="rsngWi">Function returns the time when sunshine begins</param>
    ' <param name="rsngWii">Function returns the time when sunshine ends</param>
    ' <param name="sng_T">Function returns the T constant of expressionsong calculus</param>
    ' <param name="sng_U">Function returns the U constant of expressionsong calculus</param>
    ' <param name="sng_V">Function returns the V constant of expressionsong calculus</param>
    ' <returns>True if the hour range of direct sunlight is correctly calculated</returns>
    Public Function HourRangePlane(ByVal vsngDecl As Single, ByVal vsngLat As Single, ByVal vsngBeta As Single, _
                                  ByVal vsngGamma As Single, ByRef rsngWi As Single, ByRef rsngWii As Single, _
                                  ByRef sng_T As Single, ByRef sng_U As Single, ByRef sng_V As Single) As Boolean
        Dim sngW0, sngWa, sngB, sngC, sngWp1, sngWp2, sngCosWa As Single
        Dim lngSunPath As Integer
        Dim sngPlaneFactors(3) As Single

        'Calcola le costanti per l'equazione dell'irradiazione
        sngPlaneFactors = PlaneFactors(vsngDecl, vsngLat, vsngBeta, vsngGamma)
        sng_T = sngPlaneFactors(0)
        sng_U = sngPlaneFactors(1)
        sng_V = sngPlaneFactors(2)

        lngSunPath = SunPathStatus(vsngDecl, vsngLat)
        Select Case lngSunPath
            Case -1
                Return (False)
            Case 0
                sngW0 = -SunRiseHourAngle(vsngDecl, vsngLat)
            Case 1
                sngW0 = 180
        End Select

        sngCosWa = sng_T - sng_U
        sngB = 2 * sng_V
        sngC = sng_T + sng_U
        sngWa = CSng(System.Math.Pow(sngB, 2) - 4 * sngCosWa * sngC)

        If sngWa < 0 Then
            Select Case sngCosWa
                Case Is > 0
                    rsngWi = -sngW0
                    rsngWii = sngW0
                    Return (True)
                Case Is <= 0
                    Return (False)
            End Select
        End If

        If sng_T = 0 Then

            If sng_V = 0 Then
                sngWp1 = 90
                sngWp2 = sngWp1 - 180
            Else
                sngWp1 = Rad_to_Deg(CSng(System.Math.Atan(-sng_U / sng_V)))
                sngWp2 = sngWp1 + CSng(IIf(sngWp1 > 0, -180, 180))
            End If
        ElseIf sng_T = sng_U Then
            'Irraggiamento solare nullo
            Return (False)
        ElseIf sngCosWa = 0 Then
            sngWp1 = 0
            sngWp2 = 0
        Else
            sngWp1 = 2 * Rad_to_Deg(CSng(System.Math.Atan((-sngB - System.Math.Sqrt(sngWa)) / (2 * sngCosWa))))
            sngWp2 = 2 * Rad_to_Deg(CSng(System.Math.Atan((-sngB + System.Math.Sqrt(sngWa)) / (2 * sngCosWa))))
        End If

        If (sng_V * CosDeg(sngWp1) <= sng_U * SinDeg(sngWp1)) Then
            Swap(sngWp1, sngWp2)
        End If

        If Math.Abs(sngWp1) < Math.Abs(-sngW0) Then
            rsngWi = sngWp1
        Else
            rsngWi = -sngW0
        End If

        If Math.Abs(sngWp2) < Math.Abs(sngW0) Then
            rsngWii = sngWp2
        Else
            rsngWii = sngW0
        End If

        Return (True)

    End Function

    ' <summary>
    ' Determines if the sunpath for the given day and latitude are completely outside or inside the hour coordinates
    ' </summary>
    ' <param name="vsngDecl">The declination that we are going to examine</param>
    ' <param name="vsngLat">The latitude of the site</param>
    ' <returns>1 if the sunpath is completely outside the hour coordinates, 0 if it is partially inside
    ' or -1 if it isn't inside</returns>
    Public Function SunPathStatus(ByVal vsngDecl As Single, ByVal vsngLat As Single) As Integer
        If Math.Abs(vsngDecl + vsngLat) <= 90 And _
           Math.Abs(vsngDecl - vsngLat) <= 90 Then
            Return (0)
        ElseIf Math.Abs(vsngDecl + vsngLat) > 90 Then
            Return (1)
        Else
            Return (-1)
        End If
    End Function

    ' <summary>
    ' Calculates the constant for direct irradiation expression
    ' </summary>
    ' <param name="vsngDecl">The declination of the day calculus</param>
    ' <param name="vsngLat">The latitude of the site</param>
    ' <param name="vsngBeta">The slope of the plane respect to ground</param>
    ' <param name="vsngGamma">The azimuth angle of the surface respect to south</param>
    ' <returns>The three constant needed to calculate direct sun irradiation with extended formula and
    ' the reduction factor of sun intensity</returns>
    Public Function PlaneFactors(ByVal vsngDecl As Single, ByVal vsngLat As Single, _
                               ByVal vsngBeta As Single, ByVal vsngGamma As Single) As Single()
        Dim lsngPlaneFactors(3) As Single

        lsngPlaneFactors(0) = SinDeg(vsngDecl) * (SinDeg(vsngLat) * CosDeg(vsngBeta) - _
                              CosDeg(vsngLat) * SinDeg(vsngBeta) * CosDeg(vsngGamma))
        lsngPlaneFactors(1) = CosDeg(vsngDecl) * (CosDeg(vsngLat) * CosDeg(vsngBeta) + _
                              SinDeg(vsngLat) * SinDeg(vsngBeta) * CosDeg(vsngGamma))
        lsngPlaneFactors(2) = CosDeg(vsngDecl) * SinDeg(vsngBeta) * SinDeg(vsngGamma)
        lsngPlaneFactors(3) = CSng(0)

        Return (lsngPlaneFactors)

    End Function

    '
    ' Returns the direct irradiation on an inclined plane, without considering the shadows
    ' surrounding the object, therefore it refers to the extraterrestrial irradiation
    '
    ' @param vsngWi the direct solar irradiation range begins
    ' @param vsngWii The direct solar irradiation range ends
    ' @return the direct irradiation (not including shadows)
    '
    Public Function IrradPlane(ByVal vsngWi As Single, ByVal vsngWii As Single, _
                               ByRef sng_T As Single, ByRef sng_U As Single, ByRef sng_V As Single, _
                               ByVal vsngBeta As Single, ByVal vsngGamma As Single) As Single

        IrradPlane = G0 * IrradIncFactor(vsngWi, vsngWii, sng_T, sng_U, sng_V)

    End Function

    ' <summary>
    ' Calculates the basic factor for hour irradiation on a plane
    ' </summary>
    ' <param name="vsngWi">The hour when begins the sun irradiation (instantaneus irradiation)</param>
    ' <param name="vsngWii">The hour when ends the sun irradiation (instantaneus irradiation)</param>
    ' <param name="sng_T">The T constant for the present day and plane (see PlaneFactors methos)</param>
    ' <param name="sng_U">The U constant for the present day and plane (see PlaneFactors methos)</param>
    ' <param name="sng_V">The V constant for the present day and plane (see PlaneFactors methos)</param>
    ' <returns>The basic factor for hour irradiation</returns>
    Public Function IrradIncFactor(ByVal vsngWi As Single, ByVal vsngWii As Single, _
                                   ByRef sng_T As Single, ByRef sng_U As Single, ByRef sng_V As Single) As Single
        Return (HourRangeRad_to_TimeRangeH(Deg_to_Rad(sng_T * (vsngWii - vsngWi)) _
                 + sng_U * (SinDeg(vsngWii) - SinDeg(vsngWi)) _
                    - sng_V * (CosDeg(vsngWii) - CosDeg(vsngWi))))

    End Function

    ' <summary>
    ' Calculates the sunrise hour angle
    ' </summary>
    ' <param name="vsngDecl">The declination of the day calculus</param>
    ' <param name="vsngLat">The latitude of the site</param>
    ' <returns>The sunrise hour angle</returns>
    Public Function SunRiseHourAngle(ByVal vsngDecl As Single, ByVal vsngLat As Single) As Single
        Return (-Rad_to_Deg(CSng(System.Math.Acos(-TanDeg(vsngLat) * TanDeg(vsngDecl)))))
    End Function


    '
    ' Returns the irradiation considering the shadows around the object.
    ' @param vsngWstart the time instant from which we begin to consider an irradiation sunny.
    ' @param vsngWend the time instant when you finish considering an irradiation sunny.
    ' @param sngStart the first hour of irradiation on screen, the first hour of the day
    ' for which it is calculated the horizontal irradiation.
    ' @param sngEnd represents the last hour of irradiation
    ' @param rsngAlfa An array, passed by reference, containing the values of
    ' azimuth functions horizon that define any shadows.
    ' @return returns the entity of irradiation on a selected surface with an orientation and
    ' a tilt compared to the ground.
    '
    Public Function IrradShadowed(ByVal vsngDecl As Single, ByVal vsngLat As Single, ByVal vsngWStart As Single, ByVal vsngWEnd As Single, _
                       ByRef sng_T As Single, ByRef sng_U As Single, ByRef sng_V As Single, _
                       ByRef sngStart As Single, ByRef sngEnd As Single, ByVal vsngBeta As Single, ByVal vsngGamma As Single, ByRef rsngAlfa As Single()) As Single

        Dim sngIrr_Totale As Single = 0 ' irradiation
        Dim intI, intFrom, intTo As Integer

        Dim sngStep As Single ' lunghezza del passo

        Dim sngWi, sngWii, sngAlfai, sngAlfaii, sngWti, sngWtii As Single

        If (sngEnd <= sngStart) Then
            Return (0)
        End If

        intFrom = LBound(rsngAlfa)
        intTo = UBound(rsngAlfa)
        sngStep = CSng((sngEnd - sngStart) / (intTo - intFrom + 1))
        Dim lBlnTrovato As Boolean


        sngIrr_Totale = 0

        For intI = intFrom To intTo

            sngWi = sngStart + intI * sngStep ' inizio intervallo
            sngWii = sngStart + (intI + 1) * sngStep ' fine intervallo
            If (CoordOrizToW(sngWi, vsngDecl, vsngLat, sngAlfai) _
                And CoordOrizToW(sngWii, vsngDecl, vsngLat, sngAlfaii)) Then
                If sngAlfaii > vsngWStart And _
                    sngAlfai < vsngWEnd Then
                    If sngAlfai <= vsngWStart And _
                        sngAlfaii > vsngWStart Then
                        sngAlfai = vsngWStart
                    End If
                    If sngAlfai < vsngWEnd And _
                        sngAlfaii >= vsngWEnd Then
                        sngAlfaii = vsngWEnd
                    End If
                    sngWti = WToAlfa(sngAlfai, vsngDecl, vsngLat)
                    sngWtii = WToAlfa(sngAlfaii, vsngDecl, vsngLat)
                    If sngWti <= rsngAlfa(intI) Then
                        'al primo estremo dell'intervallo l'irraggiamento è esposto
                        'al sole
                        sngWi = sngAlfai
                        If sngWtii <= rsngAlfa(intI) Then
                            'a tutto l'intervallo l'irraggiamento è esposto al sole
                            sngWii = sngAlfaii
                            lBlnTrovato = True
                        Else
                            'solo parte dell'intervallo irraggiamento è esposto al sole
                            sngWii = AlfaToW(rsngAlfa(intI), vsngDecl, vsngLat)
                            If sngWi < 0 Then
                                sngWii = -sngWii
                            End If
                            lBlnTrovato = True
                        End If
                    Else
                        'al primo estremo dell'intervallo irraggiamento è all'ombra
                        If sngWtii < rsngAlfa(intI) Then
                            'solo parte dell'intervallo irraggiamento è esposto al sole
                            sngWii = sngAlfaii
                            sngWi = AlfaToW(rsngAlfa(intI), vsngDecl, vsngLat)
                            If sngWii < 0 Then
                                sngWi = -sngWi
                            End If

                            lBlnTrovato = True
                        Else
                            'tutto l'intervallo è all'ombra
                            lBlnTrovato = False
                        End If
                    End If
                    If lBlnTrovato Then
                        sngIrr_Totale += (G0 * IrradIncFactor(sngWi, sngWii, sng_T, sng_U, sng_V))
                    End If
                End If

            End If



        Next

        Return (sngIrr_Totale)

    End Function

    ' <summary>
    ' Given the declination, and latitude, converts the value of the angle w in the corresponding azimuth Alpha *
    ' </summary>
    ' <param name="vsngAlfa">The azimuthal angle to be converted in w</param>
    ' <param name="vsngDecl">The declination of the day calculus</param>
    ' <param name="vsngLat">The latitude of the site</param>
    ' <returns>The corresponding azimuth angle </returns>
    Private Function AlfaToW(ByVal vsngAlfa As Single, ByVal vsngDecl As Single, ByVal vsngLat As Single) As Single

        AlfaToW = 0
        On Error Resume Next
        AlfaToW = Rad_to_Deg(CSng(System.Math.Acos((SinDeg(vsngAlfa) - _
                   SinDeg(vsngLat) * SinDeg(vsngDecl)) / (CosDeg(vsngLat) * CosDeg(vsngDecl)))))

    End Function

    ' <summary>
    ' Given the declination, and latitude, converts a value of azimuth angle w.
    ' </summary>
    ' <param name="vsngW">An angle whose value we want to convert to azimuth w</param>
    ' <param name="vsngDecl">The declination of the day calculus</param>
    ' <param name="vsngLat">The latitude of the site</param>
    ' <returns>The corresponding value of w</returns>
    Private Function WToAlfa(ByVal vsngW As Single, ByVal vsngDecl As Single, ByVal vsngLat As Single) As Single
        Return (Rad_to_Deg(CSng(System.Math.Asin(SinDeg(vsngLat) * SinDeg(vsngDecl) + _
                                        CosDeg(vsngLat) * CosDeg(vsngDecl) * CosDeg(vsngW)))))
    End Function

    ' <summary>
    ' Given the azimuth angle w, declination, and latitude, returns the corresponding
    ' </summary>
    ' <param name="vsngAzim">The azimuth angle</param>
    ' <param name="vsngDecl">The declination of the day calculus</param>
    ' <param name="vsngLat">The latitude of the site</param>
    ' <param name="rsngW">Returns the value of azimuth Alpha</param>
    ' <returns>TRUE if the correct value of the angle func_azimuth horizon is provided, FALSE otherwise</returns>
    Private Function CoordOrizToW(ByVal vsngAzim As Single, ByVal vsngDecl As Single, _
                                  ByVal vsngLat As Single, ByRef rsngW As Single) As Boolean


        Dim sngSinWi, sngCosWi, sngSinWil, sngSum_a, sngSum_b As Single
        Dim sngTheta1, sngWtrov, sngWstrov, sngD As Single
        Dim sngTerm1 As Single

        Select Case vsngLat
            Case -90
                rsngW = 180 - vsngAzim
                Return (True)

            Case 90
                rsngW = vsngAzim
                Return (True)

        End Select

        If vsngLat = 0 And vsngDecl = 0 Then
            Return (False)
        End If

        sngTerm1 = SinDeg(vsngAzim) * SinDeg(vsngDecl) * CosDeg(vsngLat)
        sngSinWi = CosDeg(vsngAzim) * CosDeg(vsngDecl)
        sngSinWil = SinDeg(vsngAzim) * CosDeg(vsngDecl) * SinDeg(vsngLat)
        sngSum_a = sngTerm1 + sngSinWil
        sngSum_b = 2 * sngSinWi
        sngTheta1 = sngTerm1 - sngSinWil

        If sngSum_a = 0 Then
            rsngW = 0
            Return (True)
        End If

        sngD = CSng(System.Math.Pow(sngSum_b, 2) - 4 * sngSum_a * sngTheta1)
        If sngD < 0 Then
            Return (False)
        Else
            If sngSum_a = 0 Then
                sngWtrov = 0
                sngWstrov = 0
            Else
                sngWtrov = 2 * Rad_to_Deg(CSng(System.Math.Atan((-sngSum_b - System.Math.Sqrt(sngD)) / (2 * sngSum_a))))
                sngWstrov = 2 * Rad_to_Deg(CSng(System.Math.Atan((-sngSum_b + System.Math.Sqrt(sngD)) / (2 * sngSum_a))))
            End If

            If vsngLat >= 0 Then

                'northern hemisphere        
                If sngSinWi * CosDeg(sngWtrov) + sngSinWil * SinDeg(sngWtrov) > 0 Then
                    rsngW = sngWtrov
                Else
                    rsngW = sngWstrov
                End If
            Else

                'emisfero australe     
                If sngSinWi * CosDeg(sngWtrov) + sngSinWil * SinDeg(sngWtrov) > 0 Then
                    rsngW = sngWstrov
                Else
                    rsngW = sngWtrov
                End If
            End If
            Return (True)
        End If


    End Function

    ' <summary>
    ' Find the optimal slope of a panel, which maximizes the sun irradiation in the winter, spring and autumn months
    ' </summary>
    ' <param name="vsngLat">The latitude of the site</param>
    ' <param name="vsngGamma">The azimuth angle of the surface respect to south</param>
    ' <param name="rsngAlfa">Shadows of surrounding objects</param>
    ' <param name="Hhgm">The monthly average of the daily direct horizontal irradiation (Mj/m²)</param>
    ' <param name="rsngRifl">Reflection of surrounding surfaces</param>
    ' <returns>The optimal slope of the panel (gradi sessadecimale)</returns>
    Public Function OptimalTiltPanel(ByVal vsngLat As Single, ByVal vsngGamma As Single, _
                                     ByRef rsngAlfa As Single(), _
                                     Hhgm As Single(), _
                                     ByRef rsngRifl As Single()) As Single

        Dim sngStart, sngEnd, sngTiltPanel, sngIrr As Single
        Dim intI, intNum_ConsideredValues As Integer
        Dim sngA As Single
        Dim sngValMax As Single
        Dim sngHi As Single()
        Dim sngIrradArray As Single()


        sngStart = -130
        sngEnd = 130
        sngTiltPanel = 0
        sngValMax = 90
        intNum_ConsideredValues = 180


        sngIrr = 0

        Dim sgnStep As Single = (sngValMax - sngTiltPanel) / intNum_ConsideredValues

        For intI = 0 To intNum_ConsideredValues
            sngA = intI * sgnStep

            sngHi = New Single(11) {} 'Mj
            MeanMonthlyIrrad(vsngLat, sngA, vsngGamma, sngStart, sngEnd, rsngAlfa, Hhgm, rsngRifl, sngHi)

            For idx As Integer = 0 To 11
                sngHi(idx) = CSng(sngHi(idx))
            Next


            sngIrradArray = sngHi
            Dim lsngIrr As Single = SumArray(sngIrradArray)

            If intI = 0 Then
                sngIrr = lsngIrr
                OptimalTiltPanel = sngA
            Else
                'se il nuovo irraggiamento è maggiore di quello precedente
                'aggiorna i parametri e l'inclinazione
                If lsngIrr > sngIrr Then
                    sngIrr = lsngIrr
                    OptimalTiltPanel = sngA
                End If
            End If
        Next

    End Function

    '
    ' Calculates irradiation monthly average
    ' @param vsngLat the latitude of the place where you are studying the irradiation
    ' @param vsngBeta The inclination of the plain to the horizontal axis
    ' @param vsngGamma Orientation of the plane in relation to the south
    ' @param rsngAlfa An array, passed by reference, containing the
    ' values of azimuth-functions horizon -ostacoli.
    '
    Public Function Calcola_Hm(ByVal vsngLat As Single, ByVal sngBeta As Single, ByVal vsngGamma As Single, _
            ByRef rsngAlfa As Single(), Hhgm As Single(), ByRef rsngRifl As Single()) As Single()
        Dim sngStart, sngEnd As Single

        ' inizializza variabili
        Calcola_Hm = New Single(11) {} 'Mj
        sngStart = -130
        sngEnd = 130
        Calcola_Hm = New Single(11) {} 'Mj
        MeanMonthlyIrrad(vsngLat, sngBeta, vsngGamma, sngStart, sngEnd, rsngAlfa, Hhgm, rsngRifl, Calcola_Hm)


    End Function



    ' <summary>
    ' Calculates the horizontal irradiation extraterrestrial for a specified day
    ' </summary>
    ' <param name="vdatDay">The specified day</param>
    ' <param name="vsngDecl">The declination of the sun for the specified day</param>
    ' <param name="vsngLat">The latitude of the site</param>
    ' <returns>The value (H0) of the solar irradiation extraterrestrial horizontal </returns>
    Public Function Hho(ByVal vdatDay As Date, ByVal vsngDecl As Single, ByVal vsngLat As Single) As Single

        Dim lsngSunPathStatus, sngEl, sngT, sngU, sngV As Single
        Dim sngPlaneFactors(3) As Single


        lsngSunPathStatus = SunPathStatus(vsngDecl, vsngLat)

        Select Case lsngSunPathStatus
            Case 0
                sngEl = CSng(-SunRiseHourAngle(vsngDecl, vsngLat))
            Case 1
                sngEl = 180
            Case Else
                Return Nothing
        End Select


        sngPlaneFactors = PlaneFactors(vsngDecl, vsngLat, CSng(0), CSng(1))
        sngT = sngPlaneFactors(0)
        sngU = sngPlaneFactors(1)
        sngV = sngPlaneFactors(2)

        Hho = Wh_to_MJ(EllipseFactor(vdatDay) * IrradPlane(-sngEl, sngEl, sngT, sngU, sngV, CSng(0), CSng(0)))

    End Function

    '
    ' Fills an array of monthly averages of the radiation on an inclined plane.
    ' @param vsngLat the latitude of the place where you are studying the irradiation
    ' @param vsngBeta The inclination of the plain to the horizontal axis
    ' @param vsngGamma Orientation of the plane in relation to the south
    ' @param sngStart The hour from which to start the calculation of irradiation [h]
    ' @param sngEnd The hour in which to stop the calculation of irradiation [h]
    ' @param rsngAlfa An array, passed by reference, containing the values of
    ' azimuth functions horizon that define any shadows.
    ' @param rsngH_OR An array with the monthly average of the daily global horizontal radiation
    ' @param rsngHi An array, passed by reference, which is filled with the monthly radiation on the plane
    '
    Public Sub MeanMonthlyIrrad(ByVal vsngLat As Single, ByVal vsngBeta As Single, ByVal vsngGamma As Single, _
                                ByRef sngStart As Single, ByRef sngEnd As Single, ByRef rsngAlfa As Single(), _
                                ByRef rsngH_OR As Single(), ByRef rsngRifl As Single(), ByRef rsngHi As Single())

        ' definizione variabili
        Dim datMonth As Date
        Dim intI As Integer
        Dim sngDecl, sngYear, sngDay As Single

        sngYear = 2001 '<- Per non avere problemi con l'anno bisestile

        For intI = 1 To 12

            sngDay = CSng(MonthRefDay(intI))
            datMonth = DateSerial(CInt(sngYear), intI, CInt(sngDay))

            sngDecl = Declination(datMonth)

            rsngHi(intI - 1) = CSng(DateTime.DaysInMonth(CInt(sngYear), intI) * _
                    DailyIrrad(datMonth, sngDecl, vsngLat, vsngBeta, vsngGamma, sngStart, sngEnd, _
                    rsngAlfa, CSng(rsngH_OR(intI - 1)), rsngRifl(intI - 1)))


            rsngHi(intI - 1) = CSng(rsngHi(intI - 1))
        Next

    End Sub
    ' <summary>
    ' Calculates the daily irradiation for a specified day
    ' </summary>
    ' <param name="vdatDay">The specified day</param>
    ' <param name="vsngDecl">The declination tof the sun for the specified day</param>
    ' <param name="vsngLat">The latitude of the site</param>
    ' <param name="vsngBeta">The slope of the plane respect to ground</param>
    ' <param name="vsngGamma">The azimuth angle of the surface respect to south</param>
    ' <param name="sngstart">Starting point of the shadow element</param>
    ' <param name="sngend">Ending point shadow element</param>
    ' <param name="rsngalfa">Shadows of surrounding objects</param>
    ' <param name="vsngH_OR">The monthly average of the daily solar radiation global horizontal</param>
    ' <param name="vsngRifl">Reflection of surrounding surfaces</param>
    ' <returns>The daily average radiation on an inclined plane</returns>
    Public Function DailyIrrad(ByVal vdatDay As Date, ByVal vsngDecl As Single, ByVal vsngLat As Single, _
                               ByVal vsngBeta As Single, ByVal vsngGamma As Single, ByRef sngstart As Single, _
                               ByRef sngend As Single, ByRef rsngAlfa As Single(), ByVal vsngH_OR As Single, _
                               ByVal vsngRifl As Single) As Single

        Dim sngRg As Single
        Dim sngKT As Single
        Dim sngScatteringRatio As Single
        Dim sngRb, sngDirect, sngRd As Single

        sngRg = CSng(Hho(vdatDay, vsngDecl, vsngLat))

        If sngRg > 0 Then
            sngKT = vsngH_OR / sngRg
            sngScatteringRatio = ScatteringRatio(sngKT)
            sngRb = CSng(Rb(vsngDecl, vsngLat, vsngBeta, vsngGamma, sngstart, sngend, rsngAlfa))

            sngDirect = (1 - sngScatteringRatio) * sngRb
            sngRd = sngScatteringRatio * (1 + CosDeg(vsngBeta)) / 2 + vsngRifl * _
                  (1 - CosDeg(vsngBeta)) / 2

            DailyIrrad = CSng((sngDirect + sngRd) * sngKT * sngRg)


        Else

            Return (0)

        End If


    End Function

    ' Calculates the ratio between the direct irradiation on the inclined plane (with shadows)
    ' and the direct irradiation on the horizontal plane (without shadows)
    ' @param vsngDecl the declination of the sun for the specified day
    ' @param vsngLat the latitude of the place in which you would study the irradiation.
    ' @param vsngBeta the inclination of the plane relative to the horizontal axis.
    ' @param vsngGamma the orientation of the plane relative to the south.
    ' @param sngStart point represents the start element to be considered shadow
    ' @param sngEnd point represents the end element to be considered shadow
    ' @param rsngalfa array containing the values of the functions of the horizon-azimuth defining any shadows.
    ' @returns the ratio of the two direct irradiations
    Public Function Rb(ByVal vsngDecl As Single, ByVal vsngLat As Single, ByVal vsngBeta As Single, _
                               ByVal vsngGamma As Single, ByVal sngStart As Single, ByVal sngEnd As Single, _
                               ByRef rsngAlfa As Single()) As Single


        Dim sngDirectIrrad, sngNotShadowedDirectIrrad As Single
        Dim blnWithShadows As Boolean

        blnWithShadows = True
        sngDirectIrrad = IrradDirect(vsngDecl, vsngLat, vsngBeta, vsngGamma, sngStart, _
                                             sngEnd, rsngAlfa, blnWithShadows)
        blnWithShadows = False
        sngNotShadowedDirectIrrad = IrradDirect(vsngDecl, vsngLat, CSng(0), CSng(0), _
                                            sngStart, sngEnd, rsngAlfa, blnWithShadows)

        If sngNotShadowedDirectIrrad = 0 Then

            Return 0

        End If

        Return sngDirectIrrad / sngNotShadowedDirectIrrad

    End Function


    ' <summary>
    ' Calculates the radiation factor diffused                          
    ' </summary>
    ' <param name="vsngKT">The ratio between overall irradiance and G0</param>
    ' <returns>The ratio radiation attributable to the scattering</returns>
    Public Function ScatteringRatio(ByVal vsngKT As Single) As Single
        Return CSng((0.881 - 0.972 * vsngKT))
    End Function

    ' <summary>
    ' Consider the correction factor of the energy sent by the sun to the earth.
    ' </summary>
    ' <param name="vdatDay">The day for which the correction factor must be calculated</param>
    ' <returns>The energy emitted by the sun, in the specified date</returns>
    Private Function EllipseFactor(ByVal vdatDay As Date) As Single
        Dim lintDayOfYear As Integer

        lintDayOfYear = DateToYearDay(vdatDay)

        Return CSng(1 + 0.033 * CosDeg(CSng(360) * lintDayOfYear / YearDays(DateAndTime.Year(vdatDay))))

    End Function

    ' ' Converts a date in the number of days elapsed from the beginning of the year
    ' ' @param vdatDay the date to be converted
    ' ' @return the number of days since the beginning of the year
    Private Function DateToYearDay(ByVal vdatDay As Date) As Integer
        Dim intG, intM, intA, intI As Integer ' giorno, mese, anno, contatore

        intG = DateAndTime.Day(vdatDay)
        intM = DateAndTime.Month(vdatDay)
        intA = DateAndTime.Year(vdatDay)

        DateToYearDay = 0
        For intI = 1 To intM - 1
            DateToYearDay += DateTime.DaysInMonth(intA, intI)
        Next

        DateToYearDay += intG

    End Function

    ' ' Determines which is the representative day of the month to which you refer
    ' ' @param vintMonth the month to analyze
    ' ' @return returns the representative day of the month
    Public Function MonthRefDay(ByVal vintMonth As Integer) As Integer

        Select Case vintMonth
            Case 1 : Return (17)
            Case 2 : Return (16)
            Case 3 : Return (16)
            Case 4 : Return (15)
            Case 5 : Return (15)
            Case 6 : Return (11)
            Case 7 : Return (17)
            Case 8 : Return (16)
            Case 9 : Return (15)
            Case 10 : Return (15)
            Case 11 : Return (14)
            Case 12 : Return (10)
        End Select

    End Function

    ' ' Estimates the Sun's declination in a specified date
    ' ' @param vdatDay the date for which you want to calculate the declination of the sun.
    ' ' @return the declination in degrees
    Public Function Declination(ByVal vdatDay As Date) As Single
        Dim lintDayOfYear As Integer

        lintDayOfYear = DateToYearDay(vdatDay)

        Declination = CSng(23.45 * SinDeg(CSng(360) * (284 + lintDayOfYear) _
                / YearDays(DateAndTime.Year(vdatDay))))

    End Function

    ' Returns the cosine of an angle expressed in degrees passed as a parameter.
    ' @param vsngAngle The angle in degrees to be studied
    ' @return Cos (vsngAngle)
    Public Function CosDeg(ByVal vsngAngle As Single) As Single
        Select Case vsngAngle
            Case 0 : Return (1)
            Case 90 : Return (0)
            Case 180, -180 : Return (-1)
            Case -90, 270 : Return (0)
            Case Else : Return (CSng(System.Math.Cos(vsngAngle * System.Math.PI / 180)))
        End Select
    End Function

    ' Returns the sine of an angle expressed in degrees passed as a parameter.
    ' @param vsngAngle The angle in degrees to be studied
    ' @return Sin (vsngAngle)
    Public Function SinDeg(ByVal vsngAngle As Single) As Single
        Select Case vsngAngle
            Case 0 : Return (0)
            Case 90 : Return (1)
            Case 180, -180 : Return (0)
            Case -90, 270 : Return (-1)
            Case Else : Return (CSng(System.Math.Sin(vsngAngle * Math.PI / 180)))
        End Select
    End Function

    ' Returns the tangent of an angle expressed in degrees passed as a parameter.
    ' @param vsngAngle The angle in degrees to be studied
    ' @return Tan (vsngAngle)
    Public Function TanDeg(ByVal vsngAngle As Single) As Single
        Select Case vsngAngle
            Case 0, 180, -180 : Return (0)
            Case Else
                Return (CSng(System.Math.Tan(vsngAngle * Math.PI / 180)))
        End Select
    End Function

    ' Given a pair of values, swap them.
    ' @param rsngX1 The first value of the pair to be exchanged
    ' @param rsngX2 The second value of the pair to be exchanged
    '
    Public Sub Swap(ByRef rsngX1 As Single, ByRef rsngX2 As Single)

        Dim sngTemp As Single

        sngTemp = rsngX1
        rsngX1 = rsngX2
        rsngX2 = sngTemp

    End Sub

    ' Converts an angle from radians into degrees
    '
    ' @param vsngAngle The angle to be converted expressed in radians
    ' @return the value of the corresponding angle in degrees
    '
    Public Function Rad_to_Deg(ByVal vsngAngle As Single) As Single
        Return CSng(vsngAngle * 180 / Math.PI)
    End Function


    ''' <summary>
    ''' Converts into radians an angle expressed in degrees
    ''' </summary>
    ''' <param name="vsngAngle">The angle intended to be converted expressed in degrees</param>
    ''' <returns>the value in radians of the corresponding angle</returns>
    Public Function Deg_to_Rad(ByVal vsngAngle As Single) As Single
        Return (vsngAngle * Math.PI / 180)
    End Function

    ' <summary>
    ' Given an hour range expressed in radiant, convert it in hours.
    ' </summary>
    ' <param name="vsngHourRange">The hour range in radiant</param>
    ' <returns>The same hour range expressed in hours</returns>
    Public Function HourRangeRad_to_TimeRangeH(ByVal vsngHourRange As Single) As Single
        Return (vsngHourRange * 12 / Math.PI)
    End Function

    ' <summary>
    ' Sums all elements that compose an array
    ' </summary>
    ' <param name="rsngArray">The array</param>
    ' <returns>The summation of the array values</returns>
    Public Function SumArray(ByRef rsngArray As Single()) As Single
        Dim intI As Integer
        Dim vlngStart As Integer
        Dim vlngEnd As Integer
        Dim sngSum As Single

        vlngStart = LBound(rsngArray)
        vlngEnd = UBound(rsngArray)
        sngSum = 0

        For intI = vlngStart To vlngEnd
            sngSum += rsngArray(intI)
        Next
        Return (sngSum)

    End Function


    ' <summary>
    ' Converts energy from Wh to MJ
    ' </summary>
    ' <param name="vsngWh">Energy in Wh</param>
    ' <returns>Energy in MJ</returns>
    Public Function Wh_to_MJ(ByVal vsngWh As Single) As Single
        Return (vsngWh * 3.6 / 1000)
    End Function

    ' <summary>
    ' Returns the number of days of a year
    ' </summary>
    ' <param name="vintYear">The year</param>
    ' <returns>365 or 366 according to the year</returns>
    Private Function YearDays(ByVal vintYear As Integer) As Integer
        If IsLeapYear(vintYear) Then
            Return (366)
        Else
            Return (365)
        End If
    End Function

    ' ' Returns True if the specified year is a leap year.
    ' ' ParamName = "vintYear" The year to be tested.
    Public Function IsLeapYear(ByVal vintYear As Integer) As Boolean
        Return (DateAndTime.Day(DateSerial(vintYear, 2, 29)) = 29)
    End Function
End Module
