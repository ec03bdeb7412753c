' Draws a dashboard of four semicircular gauges and three boxed text panels, painting everything
' by hand on each Paint event. Each gauge is sized and placed as a percentage of the control's
' Width and Height. The public properties hold the values shown, and every setter calls
' Invalidate, as does Resize, so any change causes a full repaint. The Paint handler calls one
' method per gauge; each turns its value into a needle angle from 0 to 180, or -1 to hide the
' needle, and passes its layout, tick labels and titles to the shared DrawCruscotto. The rectangle
' returned for the RISCALDAMENTO gauge then places the LIMITE DI LEGGE box, and Residenziale
' switches every unit between m² and m³.
Imports System.Drawing.Drawing2D
Public Class ctlCruscottoNazionale
    ''' <summary>
    ''' Backing fields for the public properties. Numeric values start at zero and Residenziale
    ''' starts True, so units read m² until it is set.
    ''' </summary>
    Private mblnResidenziale As Boolean = True
    Private mdblPrestazioneRisc As Double = 0
    Private mdblPrestazioneACS As Double = 0
    Private mdblPrestazioneRaff As Double = 0
    Private mdblPrestazioneTot As Double = 0
    Private mdblPrestazioneLimite As Double = 0
    Private mdblPrestazioneMax As Double = 0
    Private mdblEmissioniCO2 As Double = 0

    Public Property Residenziale() As Boolean
        Get
            Return mblnResidenziale
        End Get
        Set(value As Boolean)
            mblnResidenziale = value
            ' Every setter invalidates the control so the new value appears on the next repaint;
            ' nothing is drawn outside the Paint handler.
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Drives the needle and value text of the large top gauge.
    ''' </summary>
    Public Property PrestazioneTot() As Double
        Get
            Return mdblPrestazioneTot
        End Get
        Set(value As Double)
            mdblPrestazioneTot = value
            Me.Invalidate()
        End Set
    End Property

    Public Property PrestazioneRisc() As Double
        Get
            Return mdblPrestazioneRisc
        End Get
        Set(value As Double)
            mdblPrestazioneRisc = value
            Me.Invalidate()
        End Set
    End Property

    Public Property PrestazioneACS() As Double
        Get
            Return mdblPrestazioneACS
        End Get
        Set(value As Double)
            mdblPrestazioneACS = value
            Me.Invalidate()
        End Set
    End Property

    Public Property PrestazioneRaff() As Double
        Get
            Return mdblPrestazioneRaff
        End Get
        Set(value As Double)
            mdblPrestazioneRaff = value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Read only by the LIMITE DI LEGGE box as text; it moves no needle, despite sharing its
    ''' surroundings with the RISCALDAMENTO gauge.
    ''' </summary>
    Public Property PrestazioneLimiteRisc() As Double
        Get
            Return mdblPrestazioneLimite
        End Get
        Set(value As Double)
            mdblPrestazioneLimite = value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Shown only as text in the top-right panel; no gauge uses it.
    ''' </summary>
    Public Property PrestazioneMax() As Double
        Get
            Return mdblPrestazioneMax
        End Get
        Set(value As Double)
            mdblPrestazioneMax = value
            Me.Invalidate()
        End Set
    End Property

    Public Property EmissioniCO2() As Double
        Get
            Return mdblEmissioniCO2
        End Get
        Set(value As Double)
            mdblEmissioniCO2 = value
            Me.Invalidate()
        End Set
    End Property

    Private Sub ctlCruscottoNazionale_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        ' Anti-aliasing smooths the arcs, tick lines and needle edges.
        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
        DrawCruscottoGlobale(e.Graphics)
        ' Keeps the bounds of this gauge, because the last call needs them for positioning.
        Dim rectRisc As Rectangle = DrawCruscottoRisc(e.Graphics)
        DrawCruscottoRaff(e.Graphics)
        DrawCruscottoACS(e.Graphics)
        DrawEmissioniCO2(e.Graphics)
        DrawPrestazioneMax(e.Graphics)
        ' Drawn last because its position comes from rectRisc: the box starts at that gauge's
        ' top-right corner and is painted over whatever lies there.
        DrawPrestazioneLimiteRisc(e.Graphics, rectRisc)
    End Sub

    Private Sub ctlCruscottoNazionale_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' All layout is proportional to the control size, so a resize must repaint everything.
        Me.Invalidate()
    End Sub

    Private Sub DrawCruscottoGlobale(g As System.Drawing.Graphics)
        Dim intWidth As Integer
        Dim intLeft As Integer
        Dim intTop As Integer
        Dim astrTacche(6) As String
        Dim intAngoloFreccia As Integer

        Dim strTitoloR1 As String = "PRESTAZIONE ENERGETICA"
        Dim strTitoloR2 As String = "GLOBALE"
        ' The gauge is 35% of the control width and centred. For example, a 1000 px wide control
        ' gives a 350 px gauge starting at x = 325. Its height is half its width, set in
        ' DrawCruscotto, so gauge height follows Width only.
        intWidth = CInt(Me.Width / 100 * 35)
        intLeft = CInt(Me.Width / 2 - intWidth / 2)
        intTop = CInt(Me.Height / 100 * 3)

        astrTacche(0) = "0"
        astrTacche(1) = "50"
        astrTacche(2) = "100"
        astrTacche(3) = "150"
        astrTacche(4) = "200"
        astrTacche(5) = "250"
        ' Seven labels are needed because DrawCruscotto puts one at each 30° step, from index 0 at
        ' the right end to index 6 at the left end.
        astrTacche(6) = ">600"

        ' The scale is not linear. Values 0–250 fill the first 150°, so each 50 lands on a tick
        ' (100 → 60°). Values 250–600 are squeezed into the last 30° (425 → 150 + CInt(175/350·30)
        ' = 165°). Values above 600 pin the needle at 180°, and a negative value gives -1, which
        ' DrawCruscotto treats as no needle.
        If Me.PrestazioneTot < 0 Then
            intAngoloFreccia = -1
        ElseIf Me.PrestazioneTot <= 250 Then
            intAngoloFreccia = CInt(Me.PrestazioneTot / 250 * 150)
        ElseIf Me.PrestazioneTot <= 600 Then
            intAngoloFreccia = 150 + CInt((Me.PrestazioneTot - 250) / 350 * 30)
        Else
            intAngoloFreccia = 180
        End If
        DrawCruscotto(g, intLeft, intTop, intWidth, astrTacche, intAngoloFreccia, strTitoloR1, strTitoloR2, Me.PrestazioneTot, Me.Residenziale)
    End Sub

    Private Function DrawCruscottoRisc(g As System.Drawing.Graphics) As Rectangle
        Dim intWidth As Integer
        Dim intLeft As Integer
        Dim intTop As Integer
        Dim astrTacche(6) As String
        Dim intAngoloFreccia As Integer

        Dim strTitoloR1 As String = "PRESTAZIONE"
        Dim strTitoloR2 As String = "RISCALDAMENTO"
        ' Same 24% width as the two lower gauges. This one is centred horizontally, with its top
        ' at 42% of the control height.
        intWidth = CInt(Me.Width / 100 * 24)
        intLeft = CInt(Me.Width / 2 - intWidth / 2)
        intTop = CInt(Me.Height / 100 * 42)
        astrTacche(0) = "0"
        astrTacche(1) = "50"
        astrTacche(2) = "100"
        astrTacche(3) = "150"
        astrTacche(4) = "200"
        astrTacche(5) = "250"
        astrTacche(6) = ">300"
        ' A linear 0–300 scale over 180°, so each 50 is one 30° tick (150 → 90°, straight up).
        ' Values above 300 pin the needle at 180°, and negative values hide it.
        If Me.PrestazioneRisc < 0 Then
            intAngoloFreccia = -1
        ElseIf Me.PrestazioneRisc <= 300 Then
            intAngoloFreccia = CInt(Me.PrestazioneRisc / 300 * 180)
        Else
            intAngoloFreccia = 180
        End If
        ' The returned rectangle holds the gauge's half-circle bounds; titles and value text are
        ' drawn below it, outside these bounds.
        Return DrawCruscotto(g, intLeft, intTop, intWidth, astrTacche, intAngoloFreccia, strTitoloR1, strTitoloR2, Me.PrestazioneRisc, Me.Residenziale)
    End Function

    Private Sub DrawCruscottoRaff(g As System.Drawing.Graphics)
        Dim intWidth As Integer
        Dim intLeft As Integer
        Dim intTop As Integer
        Dim astrTacche(6) As String
        Dim intAngoloFreccia As Integer

        Dim strTitoloR1 As String = "PRESTAZIONE"
        Dim strTitoloR2 As String = "RAFFRESCAMENTO"
        intWidth = CInt(Me.Width / 100 * 24)
        ' Placed left of centre, with its right edge 19% of the width from the centre line. This
        ' mirrors the ACS gauge: with Width 1000 this one spans x 70–310 and the other 690–930.
        intLeft = CInt(Me.Width / 2 - intWidth - CInt(Me.Width / 100 * 19))
        ' Both lower gauges share a top at 69% of the height.
        intTop = CInt(Me.Height / 100 * 69)
        astrTacche(0) = "0"
        astrTacche(1) = "50"
        astrTacche(2) = "100"
        astrTacche(3) = "150"
        astrTacche(4) = "200"
        astrTacche(5) = "250"
        astrTacche(6) = ">300"
        If Me.PrestazioneRaff < 0 Then
            intAngoloFreccia = -1
        ElseIf Me.PrestazioneRaff <= 300 Then
            intAngoloFreccia = CInt(Me.PrestazioneRaff / 300 * 180)
        Else
            intAngoloFreccia = 180
        End If
        DrawCruscotto(g, intLeft, intTop, intWidth, astrTacche, intAngoloFreccia, strTitoloR1, strTitoloR2, Me.PrestazioneRaff, Me.Residenziale)
    End Sub

    Private Sub DrawCruscottoACS(g As System.Drawing.Graphics)
        Dim intWidth As Integer
        Dim intLeft As Integer
        Dim intTop As Integer
        Dim astrTacche(6) As String
        Dim intAngoloFreccia As Integer

        Dim strTitoloR1 As String = "PRESTAZIONE"
        Dim strTitoloR2 As String = "ACQUA CALDA"
        intWidth = CInt(Me.Width / 100 * 24)
        ' Left edge sits 19% of the width to the right of the centre line.
        intLeft = CInt(Me.Width / 2 + CInt(Me.Width / 100 * 19))
        intTop = CInt(Me.Height / 100 * 69)
        astrTacche(0) = "0"
        ' Labels step by 6 so that full scale, 36, matches the 180° end, each step being one 30°
        ' tick.
        astrTacche(1) = "6"
        astrTacche(2) = "12"
        astrTacche(3) = "18"
        astrTacche(4) = "24"
        astrTacche(5) = "30"
        astrTacche(6) = ">36"
        If Me.PrestazioneACS < 0 Then
            intAngoloFreccia = -1
        ElseIf Me.PrestazioneACS <= 36 Then
            ' Linear over 0–36; for example 12 → 60°, at the "12" tick.
            intAngoloFreccia = CInt((Me.PrestazioneACS / 36) * 180)
        Else
            intAngoloFreccia = 180
        End If
        DrawCruscotto(g, intLeft, intTop, intWidth, astrTacche, intAngoloFreccia, strTitoloR1, strTitoloR2, Me.PrestazioneACS, Me.Residenziale)
    End Sub

    Private Sub DrawEmissioniCO2(g As System.Drawing.Graphics)
        ' Any exception in this panel is caught and ignored, so the other parts of the dashboard
        ' still paint.
        Try
            ' Top-left panel at 5% across and 4% down. It shows a bold title, then a half-size "2"
            ' after it, then the value line centred under both.
            Dim fontBase As New Font(Me.Font, FontStyle.Bold)
            Dim strTestoCO2 As String = "EMISSIONI DI CO"
            Dim width1 As Integer = g.MeasureString(strTestoCO2, fontBase).ToSize.Width
            Dim height1 As Integer = g.MeasureString(strTestoCO2, fontBase).ToSize.Height
            Dim left1 As Integer = CInt(Me.Width / 100 * 5)
            Dim top1 As Integer = CInt(Me.Height / 100 * 4)
            g.DrawString(strTestoCO2, fontBase, Brushes.Black, left1, top1)

            Dim font2 As New Font(fontBase.FontFamily, fontBase.Size / 2, FontStyle.Bold)
            Dim width2 As Integer = g.MeasureString("2", font2).ToSize.Width
            Dim left2 As Integer = left1 + width1
            ' The small "2" starts where the title ends and sits half a line lower, so it reads as
            ' a subscript.
            Dim top2 As Integer = top1 + CInt(height1 / 2)
            g.DrawString("2", font2, Brushes.Black, left2, top2)
            font2.Dispose()

            fontBase.Dispose()
            fontBase = New Font(Me.Font, FontStyle.Regular)
            ' The unit is built with a placeholder X that is replaced by ² or ³ below. width3 is
            ' measured on the text ending in "kgCO" alone, so the second subscript can be placed
            ' right after it.
            Dim strValCO2 As String = String.Format("{0:0.00} kgCO", EmissioniCO2)
            Dim width3 As Integer = g.MeasureString(strValCO2, fontBase).ToSize.Width
            ' The space before "/m" leaves room for the small "2" drawn later over that gap.
            strTestoCO2 = strValCO2 & " /mX·anno"
            If Me.Residenziale Then
                strTestoCO2 = strTestoCO2.Replace("X", "²")
            Else
                strTestoCO2 = strTestoCO2.Replace("X", "³")
            End If
            Dim width4 As Integer = g.MeasureString(strTestoCO2, fontBase).ToSize.Width
            Dim height4 As Integer = g.MeasureString(strTestoCO2, fontBase).ToSize.Height
            ' Centres the value line under the title plus its subscript, using the midpoint of
            ' width1 + width2.
            Dim left4 As Integer = left1 + CInt((width1 + width2) / 2) - CInt(width4 / 2)
            Dim top4 As Integer = top1 + height1
            g.DrawString(strTestoCO2, fontBase, Brushes.Black, left4, top4)

            Dim font3 As New Font(fontBase.FontFamily, fontBase.Size / 2, FontStyle.Regular)
            Dim width5 As Integer = g.MeasureString("2", font3).ToSize.Width
            ' Placed at the measured end of the "kgCO" text, pulled back by half the font size,
            ' and half a line lower.
            Dim left5 As Integer = left4 + width3 - CInt(fontBase.Size / 2)
            Dim top5 As Integer = top4 + CInt(height4 / 2)
            g.DrawString("2", font3, Brushes.Black, left5, top5)
            font3.Dispose()

            'DrawRectangle
            Dim intMargine As Integer = CInt(Math.Max(width1, width4) / 100 * 5)
            ' The border margin is 5% of the wider line. The box starts at the leftmost of the two
            ' lines and covers the wider line width and both line heights.
            g.DrawRectangle(Pens.Black, Math.Min(left1, left4) - intMargine, top1 - intMargine, Math.Max(width1 + width2, width4) + 2 * intMargine, height1 + height4 + 2 * intMargine)
            fontBase.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub DrawPrestazioneMax(g As System.Drawing.Graphics)
        Try
            Dim fontBase As New Font(Me.Font, FontStyle.Bold)
            Dim strTestoCO2 As String = "PRESTAZIONE ENERGETICA"
            Dim width1 As Integer = g.MeasureString(strTestoCO2, fontBase).ToSize.Width
            Dim height1 As Integer = g.MeasureString(strTestoCO2, fontBase).ToSize.Height
            ' Right-aligned so that the title ends at 95% of the control width, at the same 4% top
            ' as the left panel.
            Dim left1 As Integer = Me.Width - width1 - CInt(Me.Width / 100 * 5)
            Dim top1 As Integer = CInt(Me.Height / 100 * 4)
            g.DrawString(strTestoCO2, fontBase, Brushes.Black, left1, top1)

            strTestoCO2 = "RAGGIUNGIBILE"
            Dim width2 As Integer = g.MeasureString(strTestoCO2, fontBase).ToSize.Width
            Dim height2 As Integer = g.MeasureString(strTestoCO2, fontBase).ToSize.Height
            ' The second and third lines are centred on the first line's centre.
            Dim left2 As Integer = left1 + CInt(width1 / 2) - CInt(width2 / 2)
            Dim top2 As Integer = top1 + height1
            g.DrawString(strTestoCO2, fontBase, Brushes.Black, left2, top2)

            fontBase.Dispose()
            fontBase = New Font(Me.Font, FontStyle.Regular)
            strTestoCO2 = String.Format("{0:0.00} kWh/mX·anno", PrestazioneMax)
            If Me.Residenziale Then
                strTestoCO2 = strTestoCO2.Replace("X", "²")
            Else
                strTestoCO2 = strTestoCO2.Replace("X", "³")
            End If
            Dim width3 As Integer = g.MeasureString(strTestoCO2, fontBase).ToSize.Width
            Dim height3 As Integer = g.MeasureString(strTestoCO2, fontBase).ToSize.Height
            Dim left3 As Integer = left1 + CInt(width1 / 2) - CInt(width3 / 2)
            Dim top3 As Integer = top2 + height2
            g.DrawString(strTestoCO2, fontBase, Brushes.Black, left3, top3)
            fontBase.Dispose()

            'DrawRectangle
            Dim intMargine As Integer = CInt(Math.Max(Math.Max(width1, width2), width3) / 100 * 5)
            ' Same box rule as the left panel, over three lines: a 5% margin of the widest line
            ' around the leftmost start and the total height.
            g.DrawRectangle(Pens.Black, Math.Min(Math.Min(left1, left2), left3) - intMargine, top1 - intMargine, Math.Max(Math.Max(width1, width2), width3) + 2 * intMargine, height1 + height2 + height3 + 2 * intMargine)

        Catch ex As Exception

        End Try
    End Sub

    Private Sub DrawPrestazioneLimiteRisc(g As System.Drawing.Graphics, vrectRisc As Rectangle)
        Try
            ' A fixed 4 px margin, not proportional like the other panels.
            Dim intMargine As Integer = 4
            Dim fontBase As New Font(Me.Font, FontStyle.Bold)
            Dim strTestoCO2 As String = String.Format("LIMITE DI LEGGE {0:0.00}", PrestazioneLimiteRisc)
            Dim width1 As Integer = g.MeasureString(strTestoCO2, fontBase).ToSize.Width
            Dim height1 As Integer = g.MeasureString(strTestoCO2, fontBase).ToSize.Height
            ' The text starts at the RISCALDAMENTO gauge's top-right corner, so it follows that
            ' gauge when the control resizes.
            Dim left1 As Integer = vrectRisc.Right
            Dim top1 As Integer = vrectRisc.Top
            g.DrawString(strTestoCO2, fontBase, Brushes.Black, left1, top1)
            ' The box encloses only the bold text and number.
            g.DrawRectangle(Pens.Black, left1 - intMargine, top1 - intMargine, width1 + 2 * intMargine, height1 + 2 * intMargine)

            fontBase.Dispose()
            fontBase = New Font(Me.Font, FontStyle.Regular)
            strTestoCO2 = "kWh/mX·anno"
            If Me.Residenziale Then
                strTestoCO2 = strTestoCO2.Replace("X", "²")
            Else
                strTestoCO2 = strTestoCO2.Replace("X", "³")
            End If
            Dim width3 As Integer = g.MeasureString(strTestoCO2, fontBase).ToSize.Width
            Dim height3 As Integer = g.MeasureString(strTestoCO2, fontBase).ToSize.Height
            ' The unit is drawn outside the box. The box's right edge is left1 + width1 + 4, so
            ' starting at left1 + width1 + 8 leaves a 4 px gap.
            Dim left3 As Integer = left1 + width1 + 2 * intMargine
            Dim top3 As Integer = vrectRisc.Top
            g.DrawString(strTestoCO2, fontBase, Brushes.Black, left3, top3)
            fontBase.Dispose()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Draws one gauge inside bounds vintWidth wide and half as tall, with the pivot at the bottom
    ''' centre, and returns those bounds. The needle angle is in degrees, with 0 at the right end
    ''' and 180 at the left; any value outside 0–180 leaves the needle out. Titles and the formatted
    ''' value are written below the bounds.
    ''' </summary>
    Private Function DrawCruscotto(g As System.Drawing.Graphics, vintLeft As Integer, vintTop As Integer, vintWidth As Integer, vastrTaccheVal() As String, _
                                   vintAngoloFreccia As Integer, vstrTitoloR1 As String, vstrTitoloR2 As String, _
                                   vdblPrestazione As Double, vblnResidenziale As Boolean) As Rectangle
        ' Declared outside the Try so a rectangle can still be returned after the Catch.
        Dim rect As New Rectangle
        Try
            rect = New Rectangle(vintLeft, vintTop, vintWidth, CInt(vintWidth / 2))
            ' The pivot is the centre of the full circle whose upper half forms the gauge, so it
            ' lies on the bottom edge.
            Dim pointCentroCirc As New Point(CInt(rect.Left + (rect.Width / 2)), rect.Bottom)

            ' Pads a short label array so indexes 0–6 exist; the added entries are Nothing.
            ' Because the array is passed ByVal, the caller's variable still refers to its
            ' original array.
            If vastrTaccheVal.Length < 7 Then
                ReDim Preserve vastrTaccheVal(6)
            End If

            ' The ring is 15% of the width thick. For a 400 px gauge this gives a thickness of 60,
            ' an inner radius of 140, a tick length of CInt(7.5) = 8 and a 20 px label font.
            Dim intSpessCr As Integer = CInt(rect.Width / 100 * 15)
            Dim intRader As Integer
            Dim intRaderIntr As Integer
            Dim intSpessCfr As Integer

            Const intQuadranti As Integer = 6
            'Disegna crona (cr)
            Dim pathCr As New Drawing2D.GraphicsPath
            pathCr.StartFigure()
            ' The bounding box is rect.Height·2 tall, which makes a circle with diameter equal to
            ' the width. Only its upper half, from 180° to 360°, is traced, ending at rect.Bottom.
            pathCr.AddArc(rect.Left, rect.Top, rect.Width, rect.Height * 2, 180, 180)
            pathCr.AddLine(rect.Right, rect.Bottom, rect.Right - intSpessCr, rect.Bottom)
            ' The inner arc is inset by the ring thickness and traced backwards from 0 to -180, so
            ' the closed figure becomes a band rather than a filled half-disc.
            pathCr.AddArc(rect.Left + intSpessCr, rect.Top + intSpessCr, rect.Width - 2 * intSpessCr, rect.Height * 2 - 2 * intSpessCr, 0, -180)
            pathCr.CloseFigure()
            g.DrawPath(Pens.Black, pathCr)


            Dim color1 As Color = Color.FromArgb(254, 105, 7)
            Dim color2 As Color = Color.FromArgb(43, 251, 7)
            ' The gradient runs across the ring from color1 at the left end (180°) to color2 at
            ' the right end (0°).
            Dim linGradBrush As New LinearGradientBrush(New Point(rect.Left, rect.Bottom), New Point(rect.Right, rect.Bottom), color1, color2)
            g.FillPath(linGradBrush, pathCr)
            linGradBrush.Dispose()
            pathCr.Dispose()

            'calcolo i valori di dettaglio 
            intRaderIntr = CInt(intSpessCr / 8)
            ' Ticks hang inward from the inner radius by intRaderIntr, and labels sit just inside
            ' them.
            intRader = CInt(rect.Width / 2 - intSpessCr)
            intSpessCfr = CInt(intSpessCr / 3)
            'disegna le linee del cruscotto
            Dim fntFontFamily As New FontFamily("Arial")
            Dim fntFont As New Font(fntFontFamily, intSpessCfr, FontStyle.Regular, GraphicsUnit.Pixel)
            Dim pip1, pip2 As Point
            ' Tick 0 lies on the horizontal to the right, and its label is right-aligned to the
            ' tick's inner end and centred vertically.
            pip1 = New Point(CInt(pointCentroCirc.X + intRader - intRaderIntr), pointCentroCirc.Y)
            pip2 = New Point(CInt(pointCentroCirc.X + intRader), pointCentroCirc.Y)
            g.DrawLine(Pens.Black, pip1.X, pip1.Y, pip2.X, pip2.Y)
            Dim intLarghezzaStringa As Integer = g.MeasureString(vastrTaccheVal(0), fntFont).ToSize.Width
            Dim iintAltezzaStringa As Integer = g.MeasureString(vastrTaccheVal(0), fntFont).ToSize.Height
            g.DrawString(vastrTaccheVal(0), fntFont, Brushes.Black, CInt(pip1.X - intLarghezzaStringa), pip1.Y - CInt(iintAltezzaStringa / 2))

            ' Each tick point is the centre plus radius times (sin θ, -cos θ), with θ measured
            ' from vertical. Here 2·π/6 from vertical is 30° above the right horizontal, matching
            ' a needle angle of 30.
            pip1 = New Point(CInt(pointCentroCirc.X + ((intRader - intRaderIntr) * Math.Sin(2 * (Math.PI / intQuadranti)))), CInt(pointCentroCirc.Y - ((intRader - intRaderIntr) * Math.Cos(2 * (Math.PI / intQuadranti)))))
            pip2 = New Point(CInt(pointCentroCirc.X + (intRader * Math.Sin(2 * (Math.PI / intQuadranti)))), CInt(pointCentroCirc.Y - (intRader * Math.Cos(2 * (Math.PI / intQuadranti)))))
            g.DrawLine(Pens.Black, pip1.X, pip1.Y, pip2.X, pip2.Y)
            intLarghezzaStringa = g.MeasureString(vastrTaccheVal(1), fntFont).ToSize.Width
            iintAltezzaStringa = g.MeasureString(vastrTaccheVal(1), fntFont).ToSize.Height
            g.DrawString(vastrTaccheVal(1), fntFont, Brushes.Black, CInt(pip1.X - intLarghezzaStringa), CInt(pip1.Y))

            pip1 = New Point(CInt(pointCentroCirc.X + ((intRader - intRaderIntr) * Math.Sin(1 * (Math.PI / intQuadranti)))), CInt(pointCentroCirc.Y - ((intRader - intRaderIntr) * Math.Cos(1 * (Math.PI / intQuadranti)))))
            pip2 = New Point(CInt(pointCentroCirc.X + (intRader * Math.Sin(1 * (Math.PI / intQuadranti)))), CInt(pointCentroCirc.Y - (intRader * Math.Cos(1 * (Math.PI / intQuadranti)))))
            g.DrawLine(Pens.Black, pip1.X, pip1.Y, pip2.X, pip2.Y)
            intLarghezzaStringa = g.MeasureString(vastrTaccheVal(2), fntFont).ToSize.Width
            iintAltezzaStringa = g.MeasureString(vastrTaccheVal(2), fntFont).ToSize.Height
            ' Each label is shifted left by a different fraction of its width (1, 3/4, 1/2, 1/4, 0
            ' from right to left), so the text stays inside the arc.
            g.DrawString(vastrTaccheVal(2), fntFont, Brushes.Black, pip1.X - CInt(intLarghezzaStringa / 4 * 3), CInt(pip1.Y))

            ' The middle tick is straight above the pivot, with its label centred under it.
            pip1 = New Point(pointCentroCirc.X, CInt(pointCentroCirc.Y - intRader + intRaderIntr))
            pip2 = New Point(pointCentroCirc.X, CInt(pointCentroCirc.Y - intRader))
            g.DrawLine(Pens.Black, pip1.X, pip1.Y, pip2.X, pip2.Y)
            intLarghezzaStringa = g.MeasureString(vastrTaccheVal(3), fntFont).ToSize.Width
            iintAltezzaStringa = g.MeasureString(vastrTaccheVal(3), fntFont).ToSize.Height
            g.DrawString(vastrTaccheVal(3), fntFont, Brushes.Black, pip1.X - CInt(intLarghezzaStringa / 2), CInt(pip1.Y))

            pip1 = New Point(CInt(pointCentroCirc.X - ((intRader - intRaderIntr) * Math.Sin(1 * (Math.PI / intQuadranti)))), CInt(pointCentroCirc.Y - ((intRader - intRaderIntr) * Math.Cos(1 * (Math.PI / intQuadranti)))))
            pip2 = New Point(CInt(pointCentroCirc.X - (intRader * Math.Sin(1 * (Math.PI / intQuadranti)))), CInt(pointCentroCirc.Y - (intRader * Math.Cos(1 * (Math.PI / intQuadranti)))))
            g.DrawLine(Pens.Black, pip1.X, pip1.Y, pip2.X, pip2.Y)
            intLarghezzaStringa = g.MeasureString(vastrTaccheVal(4), fntFont).ToSize.Width
            iintAltezzaStringa = g.MeasureString(vastrTaccheVal(4), fntFont).ToSize.Height
            g.DrawString(vastrTaccheVal(4), fntFont, Brushes.Black, pip1.X - CInt(intLarghezzaStringa / 4 * 1), CInt(pip1.Y))

            pip1 = New Point(CInt(pointCentroCirc.X - ((intRader - intRaderIntr) * Math.Sin(2 * (Math.PI / intQuadranti)))), CInt(pointCentroCirc.Y - ((intRader - intRaderIntr) * Math.Cos(2 * (Math.PI / intQuadranti)))))
            pip2 = New Point(CInt(pointCentroCirc.X - (intRader * Math.Sin(2 * (Math.PI / intQuadranti)))), CInt(pointCentroCirc.Y - (intRader * Math.Cos(2 * (Math.PI / intQuadranti)))))
            g.DrawLine(Pens.Black, pip1.X, pip1.Y, pip2.X, pip2.Y)
            intLarghezzaStringa = g.MeasureString(vastrTaccheVal(5), fntFont).ToSize.Width
            iintAltezzaStringa = g.MeasureString(vastrTaccheVal(5), fntFont).ToSize.Height
            g.DrawString(vastrTaccheVal(5), fntFont, Brushes.Black, CInt(pip1.X), CInt(pip1.Y))

            pip1 = New Point(CInt(pointCentroCirc.X - intRader + intRaderIntr), pointCentroCirc.Y)
            pip2 = New Point(CInt(pointCentroCirc.X - intRader), pointCentroCirc.Y)
            g.DrawLine(Pens.Black, pip1.X, pip1.Y, pip2.X, pip2.Y)
            intLarghezzaStringa = g.MeasureString(vastrTaccheVal(6), fntFont).ToSize.Width
            iintAltezzaStringa = g.MeasureString(vastrTaccheVal(6), fntFont).ToSize.Height
            ' The last label starts at the left tick's inner end, centred vertically like label 0.
            g.DrawString(vastrTaccheVal(6), fntFont, Brushes.Black, CInt(pip1.X), pip1.Y - CInt(iintAltezzaStringa / 2))
            fntFont.Dispose()
            fntFontFamily.Dispose()


            'Disegna lancetta (L)
            Dim intSpessL As Integer
            ' The needle is drawn only for angles from 0 to 180, so the -1 sent for negative
            ' values hides the hub, shaft and arrowhead.
            If vintAngoloFreccia >= 0 And vintAngoloFreccia <= 180 Then
                intSpessL = CInt(intSpessCr / 10)
                g.FillEllipse(Brushes.Black, New Rectangle(pointCentroCirc.X - intSpessL, pointCentroCirc.Y - intSpessL, intSpessL * 2, intSpessL * 2))

                ' The shaft ends three tick lengths inside the inner radius. Since (sin(90°−a),
                ' cos(90°−a)) equals (cos a, sin a), a = 0 points right and 180 points left. In
                ' the 400 px example the shaft is 140 − 24 = 116 px.
                Dim pipFreccia As Point = New Point(CInt(pointCentroCirc.X + ((intRader - intRaderIntr * 3) * Math.Sin((Math.PI / 2) - (vintAngoloFreccia * Math.PI / 180)))), CInt(pointCentroCirc.Y - ((intRader - intRaderIntr * 3) * Math.Cos((Math.PI / 2) - (vintAngoloFreccia * Math.PI / 180)))))
                ' The shaft is at least 1 px wide; in the 400 px example CInt(3.75) = 4.
                Dim intSpessFreccia As Integer = Math.Max(CInt(intSpessCr / 16), 1)
                Dim blkPen As Pen = New Pen(Color.Black, intSpessFreccia)
                g.DrawLine(blkPen, pointCentroCirc.X, pointCentroCirc.Y, pipFreccia.X, pipFreccia.Y)
                blkPen.Dispose()

                ' The arrowhead is a triangle whose base is 4 times the shaft width, centred on
                ' the shaft end. Its tip sits one tick length inside the inner radius; in the
                ' example that is a 16 px base with the tip at 132 px.
                Dim intSpessLatoFrecciaBaseFreccia As Integer = intSpessFreccia * 4
                Dim xa1 As Integer = CInt((intSpessLatoFrecciaBaseFreccia / 2) * Math.Cos((Math.PI / 180) * vintAngoloFreccia))
                Dim ya1 As Integer = CInt((intSpessLatoFrecciaBaseFreccia / 2) * Math.Sin((Math.PI / 180) * vintAngoloFreccia))
                ' The vector (sin a, cos a) on screen is perpendicular to the needle direction
                ' (cos a, −sin a), so p1 and p2 lie across the shaft on either side.
                Dim p1 As Point = New Point(pipFreccia.X - ya1, pipFreccia.Y - xa1)
                Dim p2 As Point = New Point(pipFreccia.X + ya1, pipFreccia.Y + xa1)
                Dim p3 As Point = New Point(CInt(pointCentroCirc.X + ((intRader - intRaderIntr) * Math.Sin((Math.PI / 2) - (vintAngoloFreccia * Math.PI / 180)))), CInt(pointCentroCirc.Y - ((intRader - intRaderIntr) * Math.Cos((Math.PI / 2) - (vintAngoloFreccia * Math.PI / 180)))))
                pathCr = New Drawing2D.GraphicsPath
                pathCr.StartFigure()
                pathCr.AddLine(p1, p2)
                pathCr.AddLine(p2, p3)
                pathCr.AddLine(p3, p1)
                pathCr.CloseFigure()
                g.FillPath(Brushes.Black, pathCr)
                pathCr.Dispose()
            End If


            Dim fntTesto As Font = New Font(Me.Font, FontStyle.Bold)
            intLarghezzaStringa = g.MeasureString(vstrTitoloR1, fntTesto).ToSize.Width
            iintAltezzaStringa = g.MeasureString(vstrTitoloR1, fntTesto).ToSize.Height
            ' The two title rows are centred on the gauge's centre line, starting 1/20 of the
            ' gauge height below its bottom edge.
            g.DrawString(vstrTitoloR1, fntTesto, Brushes.Black, CInt(CInt(rect.Left + (rect.Width / 2)) - (intLarghezzaStringa / 2)), rect.Bottom + CInt(rect.Height / 20))
            Dim intLarghezzaStringaR2, intAltezzaStringaR2 As Integer
            intLarghezzaStringaR2 = g.MeasureString(vstrTitoloR2, fntTesto).ToSize.Width
            intAltezzaStringaR2 = g.MeasureString(vstrTitoloR2, fntTesto).ToSize.Height
            g.DrawString(vstrTitoloR2, fntTesto, Brushes.Black, CInt(CInt(rect.Left + (rect.Width / 2)) - (intLarghezzaStringaR2 / 2)), rect.Bottom + CInt(rect.Height / 20 + iintAltezzaStringa))


            ' The value is formatted with two decimals. As in the panels, the X placeholder
            ' becomes ² or ³ according to the flag passed in.
            Dim strValore As String = String.Format("{0:0.00} kWh/mX·anno", vdblPrestazione)
            If vblnResidenziale Then
                strValore = strValore.Replace("X", "²")
            Else
                strValore = strValore.Replace("X", "³")
            End If

            fntTesto.Dispose()
            fntTesto = New Font(Me.Font, FontStyle.Regular)
            Dim intLarghezzaStr As Integer = g.MeasureString(strValore, fntTesto).ToSize.Width
            Dim intAltezzaStr As Integer = g.MeasureString(strValore, fntTesto).ToSize.Height
            ' The value row sits under both title rows, using their measured heights.
            g.DrawString(strValore, fntTesto, Brushes.Black, CInt(CInt(rect.Left + (rect.Width / 2)) - (intLarghezzaStr / 2)), rect.Bottom + CInt(rect.Height / 20 + iintAltezzaStringa + intAltezzaStringaR2))
            fntTesto.Dispose()

        Catch ex As Exception

        End Try
        ' Returned even if drawing failed partway, because rect is assigned before anything else
        ' in the Try.
        Return rect
    End Function

    Private Sub ctlCruscottoNazionale_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' White background, set when the control loads.
        Me.BackColor = Color.White
    End Sub


End Class
