''' <summary>
''' A WinForms user control that draws an energy-class chart: eight coloured arrows from A+ to G,
''' each labelled with its class limit, a grey arrow pointing at the row of the building's own EPg,
''' and a red reference line between the C and D rows. Each property setter stores its value and
''' invalidates, so the Paint handler recomputes everything from the current properties and control
''' size on every repaint. The class limits come from the shared GetClassiEnergetiche.
''' GetClasseEnergeticaIdx scans those limits to pick the row for EPg, and GetClasseEnergetica turns
''' that row into a letter without needing a control instance. Paint calls DrawFrecciaClasse for
''' each row and keeps the vertical centres it returns, which then place both the EPg arrow and the
''' reference line.
''' </summary>
Public Class ctlClassificazioneNazionale
    ''' <summary>
    ''' Colours are 32-bit ARGB values with full alpha, converted with Color.FromArgb in Paint.
    ''' Their order from A+ to G matches the index order of the class arrays.
    ''' </summary>
    Public Const COLORE_CLASSE_A_PIU As Integer = &HFF008000
    Public Const COLORE_CLASSE_A As Integer = &HFF009900
    Public Const COLORE_CLASSE_B As Integer = &HFF33CC33
    Public Const COLORE_CLASSE_C As Integer = &HFF66FF33
    Public Const COLORE_CLASSE_D As Integer = &HFFFFFF00
    Public Const COLORE_CLASSE_E As Integer = &HFFFF9900
    Public Const COLORE_CLASSE_F As Integer = &HFFFF6600
    Public Const COLORE_CLASSE_G As Integer = &HFFFF0000

    ''' <summary>
    ''' Fill colour of the arrow drawn by DrawFrecciaEPg that marks the building's own value.
    ''' </summary>
    Public Const COLORE_EPg As Integer = &HFFC0C0C0

    ''' <summary>
    ''' Chooses between the residential and non-residential tables in GetClassiEnergetiche, and
    ''' between the m² and m³ unit in every label.
    ''' </summary>
    Private mblnResidenziale As Boolean = True

    ''' <summary>
    ''' Indica se il grafico visualizzato si riferisce ad un edificio residenziale (default = True)
    ''' </summary>
    Public Property Residenziale() As Boolean
        Get
            Return mblnResidenziale
        End Get
        Set(ByVal value As Boolean)
            mblnResidenziale = value
            ' Invalidate schedules a repaint, so changing any property redraws the chart with the
            ' new limits. The other setters follow the same pattern.
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' When False, GetClassiEnergetiche drops the per-class table addition, so the limits are
    ''' percentages of EPiL only.
    ''' </summary>
    Private mblnContributoACS As Boolean = True

    ''' <summary>
    ''' Indica il contributo ACS nel calcolo della classificazione
    ''' </summary>
    Public Property ContributoACS() As Boolean
        Get
            Return mblnContributoACS
        End Get
        Set(ByVal value As Boolean)
            mblnContributoACS = value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Rende ed imposta il valore dell'indice prestazione energetica globale dell'edificio espresso in kWh/mq·anno (default = 0)
    ''' </summary>
    Public Property EPg() As Double
        Get
            Return dblEPg
        End Get
        Set(ByVal value As Double)
            dblEPg = value
            Me.Invalidate()
        End Set
    End Property
    Private dblEPg As Double = 0
    Private dblEPiL As Double = 0
    Private dblSupNetta As Double = 0
    Private dblVolLordo As Double = 0

    ''' <summary>
    ''' Rende ed imposta il valore dell'indice prestazione energetica per illuminazione diurna (default = 0)
    ''' </summary>
    Public Property EPiL() As Double
        Get
            Return dblEPiL
        End Get
        Set(ByVal value As Double)
            dblEPiL = value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Superficie netta totale
    ''' </summary>
    Public Property SupNetta() As Double
        Get
            Return dblSupNetta
        End Get
        Set(ByVal value As Double)
            dblSupNetta = value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Volume lordo totale
    ''' </summary>
    Public Property VolLordo() As Double
        Get
            Return dblVolLordo
        End Get
        Set(ByVal value As Double)
            dblVolLordo = value
            Me.Invalidate()
        End Set
    End Property

    Private Sub ctlClassificazioneNazionale_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.BackColor = Color.White
    End Sub

    ''' <summary>
    ''' All paddings and bar sizes are proportional to Width and Height, so any resize needs a full
    ''' repaint.
    ''' </summary>
    Private Sub ctlClassificazioneNazionale_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Me.Invalidate()
    End Sub

    Private Sub ctlClassificazioneNazionale_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim gMain As Graphics = e.Graphics
        gMain.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias

        Dim intPaddingLeft As Integer
        Dim intPaddingRight As Integer
        Dim intPaddingTop As Integer
        Dim intBarWidthMax As Integer
        Dim intSpacingY As Integer
        Dim intBarHeight As Integer
        Dim lngY As Integer

        Dim i As Integer
        Dim rcFreccia As Rectangle
        Dim strUnita As String
        Dim fntBoldText As Font
        Dim fntRegularText As Font
        Dim ptDraw As Point
        Dim intWidth As Integer
        Dim intHeight As Integer

        Dim dblClassiEnergeticheValore() As Double
        Dim strClasseEnergeticaColore() As Color
        Dim strClasseEnergetica() As String
        Dim strSimboloClasseEnergetica() As String
        Dim dblClassiEnergetiche() As Double
        Dim intFrecceWidth(7) As Integer
        Dim strUnitaEdificio As String
        Dim lngXPuntaEpg As Integer
        Dim strDescLimiteClasseG As String
        Dim strUnitaLimiteClasseG As String
        Dim idxClasseEnergetica As Integer

        'calcolo parametri relativi alla larghezza dei barchart
        intPaddingLeft = Me.Width / 100 * 2
        ' Dividing with / gives a Double that is rounded on assignment to Integer. For a 500×400
        ' control the left padding is 10, bars are 36 high with 12 spacing starting at y 12, and
        ' the longest bar is 150 - 10 = 140 pixels.
        intPaddingRight = Me.Width / 100 * 2
        intPaddingTop = Me.Height / 100 * 3
        intBarWidthMax = CInt(Me.Width / 100 * 30) - intPaddingLeft
        intSpacingY = Me.Height / 100 * 3
        intBarHeight = Me.Height / 100 * 9

        ' Bar lengths are percentages of intBarWidthMax, so with a 140-pixel maximum the A+ arrow
        ' is about 34 pixels long and the G arrow the full 140. The arrays below must keep eight
        ' entries in the same class order, because the loop indexes them together.
        dblClassiEnergeticheValore = {24.5, 35.0, 45.0, 56.0, 67.0, 78.0, 89.0, 100.0}
        strClasseEnergeticaColore = {Color.FromArgb(COLORE_CLASSE_A_PIU),
                                     Color.FromArgb(COLORE_CLASSE_A),
                                     Color.FromArgb(COLORE_CLASSE_B),
                                     Color.FromArgb(COLORE_CLASSE_C),
                                     Color.FromArgb(COLORE_CLASSE_D),
                                     Color.FromArgb(COLORE_CLASSE_E),
                                     Color.FromArgb(COLORE_CLASSE_F),
                                     Color.FromArgb(COLORE_CLASSE_G)}
        strClasseEnergetica = {"A+", "A", "B", "C", "D", "E", "F", "G"}
        ' G gets ≥ because GetClassiEnergetiche gives F and G the same limit, so G's label shows
        ' the value where the class starts rather than an upper bound.
        strSimboloClasseEnergetica = {"<", "<", "<", "<", "<", "<", "<", "≥"}

        If Me.Residenziale Then
            strUnitaEdificio = "²"
        Else
            strUnitaEdificio = "³"
        End If

        fntBoldText = New Font(Me.Font, FontStyle.Bold)
        dblClassiEnergetiche = GetClassiEnergetiche(EPg, EPiL, Me.Residenziale, Me.SupNetta, Me.VolLordo, Me.ContributoACS)
        For i = 0 To 7
            ' Row i's top is intPaddingTop + i·(intBarHeight + intSpacingY). The Double width
            ' expression is rounded when passed as the Integer width.
            rcFreccia = New Rectangle(intPaddingLeft, intPaddingTop + (i * intBarHeight) + (i * intSpacingY), intBarWidthMax / 100 * dblClassiEnergeticheValore(i), intBarHeight)
            ' Despite the array name, DrawFrecciaClasse returns the Y of the arrow tip, which is
            ' the vertical centre of row i.
            intFrecceWidth(i) = DrawFrecciaClasse(e.Graphics, rcFreccia, strClasseEnergeticaColore(i), strClasseEnergetica(i))
            strUnita = String.Format("{0} {1:0.00} kWh/m{2}·anno", strSimboloClasseEnergetica(i), dblClassiEnergetiche(i), strUnitaEdificio)
            intWidth = e.Graphics.MeasureString(strUnita, fntBoldText).ToSize.Width
            intHeight = e.Graphics.MeasureString(strUnita, fntBoldText).ToSize.Height
            ' The label starts intPaddingRight past the arrow tip and is centred vertically on the
            ' row.
            ptDraw = New Point(rcFreccia.Right + intPaddingRight, rcFreccia.Top + CInt((rcFreccia.Height / 2) - (intHeight / 2)))
            e.Graphics.DrawString(strUnita, fntBoldText, Brushes.Black, ptDraw.X, ptDraw.Y)
        Next
        ' Row index 0–7 for the current EPg, computed from the same limits used for the labels.
        idxClasseEnergetica = GetClasseEnergeticaIdx(EPg, EPiL, Me.Residenziale, Me.SupNetta, Me.VolLordo, Me.ContributoACS)
        ' After the loop, rcFreccia and intWidth still hold the G row's rectangle and label width,
        ' so the grey arrow starts beyond the widest bar and its label. Subtracting half a bar
        ' height from the row centre aligns the arrow's top with its class row. The returned X is
        ' the arrow's right edge.
        lngXPuntaEpg = DrawFrecciaEPg(e.Graphics, rcFreccia.Right + (intPaddingRight * 2) + intWidth, intFrecceWidth(idxClasseEnergetica) - CInt(intBarHeight / 2), intBarHeight)

        ' This Y lies halfway between the centres of row 3 (C) and row 4 (D). In the 500×400
        ' example those centres are 174 and 222, giving y 198.
        lngY = intFrecceWidth(3) + CInt((intFrecceWidth(4) - intFrecceWidth(3)) / 2)

        'disegno delimitatore da Epg
        Using penLimite As New Pen(Color.Red, 4)
            ' The line runs in the gap between the C and D rows, from the bars' left edge to the
            ' grey arrow's right edge.
            e.Graphics.DrawLine(penLimite, intPaddingLeft, lngY, lngXPuntaEpg, lngY)
        End Using

        fntRegularText = New Font(Me.Font, FontStyle.Regular)

        strDescLimiteClasseG = "Riferimento legislativo"
        intWidth = e.Graphics.MeasureString(strDescLimiteClasseG, fntRegularText).ToSize.Width
        intHeight = e.Graphics.MeasureString(strDescLimiteClasseG, fntRegularText).ToSize.Height
        ' Index 3 is the C limit, whose percentage is 1. The reference value is therefore EPiL
        ' itself, plus the C table entry when ACS is included.
        strUnitaLimiteClasseG = String.Format("{0:0.00} kWh/m{1}·anno", dblClassiEnergetiche(3), strUnitaEdificio)
        Dim widthG As Integer = e.Graphics.MeasureString(strUnitaLimiteClasseG, fntRegularText).ToSize.Width
        Dim heightG As Integer = e.Graphics.MeasureString(strUnitaLimiteClasseG, fntRegularText).ToSize.Height
        ' The caption sits just above the red line and the value just below it, both starting at
        ' the grey arrow's right edge.
        ptDraw = New Point(lngXPuntaEpg, lngY - intHeight)
        e.Graphics.DrawString(strDescLimiteClasseG, fntRegularText, Brushes.Black, ptDraw.X, ptDraw.Y)
        ptDraw = New Point(lngXPuntaEpg, lngY)
        e.Graphics.DrawString(strUnitaLimiteClasseG, fntRegularText, Brushes.Black, ptDraw.X, ptDraw.Y)

        fntBoldText.Dispose()
        fntRegularText.Dispose()


    End Sub

    ''' <summary>
    ''' Returns the first row whose limit is strictly greater than EPg, so a value equal to a limit
    ''' falls into the next class. For example, limits 34, 59, 87, 118, 146, … and an EPg of 120
    ''' give index 4 (D).
    ''' </summary>
    Private Shared Function GetClasseEnergeticaIdx(vdblEPg As Double, vdblEPiL As Double, vblnResidenziale As Boolean, vdblSupNetta As Double, vdblVolLordo As Double, vblnContributoACS As Boolean) As Integer
        Dim dblConstClasseEnergetica() As Double = GetClassiEnergetiche(vdblEPg, vdblEPiL, vblnResidenziale, vdblSupNetta, vdblVolLordo, vblnContributoACS)
        Dim idxClasseEnergetica As Integer = -1

        For i As Integer = 0 To 7
            If vdblEPg < dblConstClasseEnergetica(i) Then
                idxClasseEnergetica = i
                Exit For
            End If
        Next
        ' No limit exceeded EPg. Since F and G share the same limit, any EPg at or above it ends
        ' here as class G.
        If idxClasseEnergetica < 0 Then
            idxClasseEnergetica = 7
        End If

        GetClasseEnergeticaIdx = idxClasseEnergetica
    End Function

    ''' <summary>
    ''' Rende un stringa pari alla sigla della classe energetica rappresentata sottoforma di stringa a partire da un indice di prestazione in kWh/mq·anno.
    ''' </summary>
    Public Shared Function GetClasseEnergetica(vdblEPg As Double, vdblEPiL As Double, vblnResidenziale As Boolean, vdblSupNetta As Double, vdblVolLordo As Double, vblnContributoACS As Boolean) As String
        Dim idxClasseEnergetica As Integer
        ' Letters must stay in the same order as the index returned by GetClasseEnergeticaIdx.
        Dim strClasseEnergetica() As String = {"A+", "A", "B", "C", "D", "E", "F", "G"}

        idxClasseEnergetica = GetClasseEnergeticaIdx(vdblEPg, vdblEPiL, vblnResidenziale, vdblSupNetta, vdblVolLordo, vblnContributoACS)
        Return strClasseEnergetica(idxClasseEnergetica)
    End Function

    ''' <summary>
    ''' Each limit is percentage × EPiL, plus the class entry of the residential or non-residential
    ''' table when vblnContributoACS is True. For EPiL 100, a residential building and ACS included,
    ''' the limits are 25+9=34, 50+9=59, 75+12=87, 100+18=118, 125+21=146, 175+24=199, 250+30=280,
    ''' and 280 again for G.
    ''' </summary>
    Public Shared Function GetClassiEnergetiche(vdblEPg As Double, vdblEPiL As Double, vblnResidenziale As Boolean, vdblSupNetta As Double, vdblVolLordo As Double, vblnContributoACS As Boolean) As Double()
        'percentuali limiti classi in relazione ai valori del Epi per Residenziale e non, e per volumi superiori a 10000 mc
        Dim dblPercLimitiClassiEnergetiche() As Double = {0.25, 0.5, 0.75, 1, 1.25, 1.75, 2.5, 2.5}

        'valori di riferimento edifici residenziali con volumi lordi > 10,000 mc
        Dim dblConstEpiR1() As Double = {9, 9, 12, 18, 21, 24, 30, 30}
        Dim dblFattoreForma As Double = 0
        ' A zero volume leaves the factor at 0, so the non-residential table becomes all zeros
        ' instead of dividing by zero. For example, 2000 over 10000 gives 0.2, scaling 9 to 1.8
        ' and 30 to 6.
        If vdblVolLordo <> 0 Then
            dblFattoreForma = vdblSupNetta / vdblVolLordo
        End If
        'valori di riferimento edifici non residenziali con volumi lordi > 10,000 mc
        Dim dblConstEpiNR1() As Double = {9 * dblFattoreForma, 9 * dblFattoreForma, 12 * dblFattoreForma, 18 * dblFattoreForma, 21 * dblFattoreForma, 24 * dblFattoreForma, 30 * dblFattoreForma, 30 * dblFattoreForma}
        Dim dblContributoACS() As Double
        ' Despite its name, dblContributoACS only selects which table is added per class.
        If vblnResidenziale Then
            dblContributoACS = dblConstEpiR1
        Else
            dblContributoACS = dblConstEpiNR1
        End If

        Dim dblClassi(7) As Double
        For i As Integer = 0 To 7
            'applichiamo la "parametrizzazione" della classificazione in relazione alla tipologia di edificio e al volume
            dblClassi(i) = (dblPercLimitiClassiEnergetiche(i) * vdblEPiL) + CDbl(IIf(vblnContributoACS, dblContributoACS(i), 0))
        Next

        Return dblClassi
    End Function

    ''' <summary>
    ''' This overload always includes the ACS table, as does the matching GetClasseEnergetica
    ''' overload below.
    ''' </summary>
    Public Shared Function GetClassiEnergetiche(vdblEPg As Double, vdblEPiL As Double, vblnResidenziale As Boolean, vdblSupNetta As Double, vdblVolLordo As Double) As Double()
        Return GetClassiEnergetiche(vdblEPg, vdblEPiL, vblnResidenziale, vdblSupNetta, vdblVolLordo, True)
    End Function
    Public Shared Function GetClasseEnergetica(vdblEPg As Double, vdblEPiL As Double, vblnResidenziale As Boolean, vdblSupNetta As Double, vdblVolLordo As Double) As String
        Return GetClasseEnergetica(vdblEPg, vdblEPiL, vblnResidenziale, vdblSupNetta, vdblVolLordo, True)
    End Function

    ''' <summary>
    ''' Draws a five-point arrow that fills r, with a right-hand tip of length r.Height/2, and
    ''' writes the class letter right-aligned against the base of the tip. It returns the tip's Y,
    ''' which is the vertical centre of r. For r at x 10 with width 140 and height 36, the tip runs
    ''' from x 132 to 150 at top + 18.
    ''' </summary>
    Private Function DrawFrecciaClasse(g As Graphics, r As Rectangle, c As Color, strClasse As String) As Integer

        'lung punta freccia = m.height/2
        Dim ptTL, ptTR, ptR, ptLB, ptBR As Point

        ptTL = New Point(r.X, r.Y)
        ptTR = New Point(r.Right - CInt(r.Height / 2), r.Top)
        ptR = New Point(r.Right, r.Top + CInt(r.Height / 2))
        ptBR = New Point(r.Right - CInt(r.Height / 2), r.Bottom)
        ptLB = New Point(r.X, r.Bottom)

        Dim path As New Drawing2D.GraphicsPath
        path.StartFigure()
        path.AddLine(ptTL, ptTR)
        path.AddLine(ptTR, ptR)
        path.AddLine(ptR, ptBR)
        path.AddLine(ptBR, ptLB)
        path.AddLine(ptLB, ptTL)
        path.CloseFigure()

        g.DrawPath(Pens.Black, path)
        Using brFreccia As New SolidBrush(c)
            g.FillPath(brFreccia, path)
        End Using

        Dim fntBoldText As New System.Drawing.Font(Me.Font, FontStyle.Bold)
        Dim intWidth As Integer = g.MeasureString(strClasse, fntBoldText).ToSize.Width
        Dim intHeight As Integer = g.MeasureString(strClasse, fntBoldText).ToSize.Height

        g.DrawString(strClasse, fntBoldText, Brushes.Black, ptTR.X - intWidth, r.Top + CInt(r.Height / 2) - CInt(intHeight / 2))
        fntBoldText.Dispose()
        path.Dispose()

        Return ptR.Y
    End Function

    ''' <summary>
    ''' Draws a left-pointing grey arrow whose tip is at (x, y + h/2), with the formatted EPg text
    ''' inside its body. It returns the body's right edge, which Paint uses to end the red line and
    ''' to place the reference captions.
    ''' </summary>
    Private Function DrawFrecciaEPg(g As Graphics, x As Integer, y As Integer, h As Integer) As Integer

        Dim ptTL, ptTR, ptR, ptLB, ptBR As Point
        ' Tip length is half the height, rounded on assignment to Integer, matching the class
        ' arrows.
        Dim w As Integer = h / 2
        Dim strUnitaEdificio As String
        Dim strUnitaEPg As String
        Dim fntRegularText As Font
        Dim intWidth As Integer
        Dim intHeight As Integer

        If Me.Residenziale Then
            strUnitaEdificio = "²"
        Else
            strUnitaEdificio = "³"
        End If
        strUnitaEPg = String.Format("{0:0.00} kWh/m{1}·anno", EPg, strUnitaEdificio)
        fntRegularText = New Font(Me.Font, FontStyle.Regular)
        intWidth = g.MeasureString(strUnitaEPg, fntRegularText).ToSize.Width
        intHeight = g.MeasureString(strUnitaEPg, fntRegularText).ToSize.Height

        ' The width is w + text width, so the body from x + w to the right edge is exactly as wide
        ' as the text.
        Dim rcFreccia As New Rectangle(x, y, w + intWidth, h)

        ptTL = New Point(rcFreccia.X + w, rcFreccia.Top)
        ptTR = New Point(rcFreccia.Right, rcFreccia.Top)
        ptR = New Point(rcFreccia.Right, rcFreccia.Bottom)
        ptBR = New Point(rcFreccia.X + w, rcFreccia.Bottom)
        ptLB = New Point(rcFreccia.X, rcFreccia.Top + CInt(rcFreccia.Height / 2))

        Dim path As New Drawing2D.GraphicsPath
        path.StartFigure()
        path.AddLine(ptTL, ptTR)
        path.AddLine(ptTR, ptR)
        path.AddLine(ptR, ptBR)
        path.AddLine(ptBR, ptLB)

        path.AddLine(ptLB, ptTL)
        path.CloseFigure()

        g.DrawPath(Pens.Black, path)
        Using brEPg As New SolidBrush(Color.FromArgb(COLORE_EPg))
            g.FillPath(brEPg, path)
        End Using

        ' The text starts at the base of the tip and is centred vertically on the arrow.
        g.DrawString(strUnitaEPg, fntRegularText, Brushes.Black, x + w, y + CInt(h / 2) - CInt(intHeight / 2))
        fntRegularText.Dispose()
        path.Dispose()

        Return ptTR.X
    End Function


End Class
