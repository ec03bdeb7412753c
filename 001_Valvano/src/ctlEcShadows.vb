' Draws a sun-path diagram as a user control, with solar azimuth on the horizontal axis and solar
' altitude from 0° to 90° on the vertical one, and lets the user lay 26 horizon obstacles over it,
' one per 10° azimuth column. Positions are kept in diagram degrees: SysPnt2PicPnt moves the left
' edge by the label margin and flips altitude, and mObjMatGraph, rebuilt on every drawGraph,
' scales and centres that onto the picture box. PicPnt2SysPnt inverts the same mapping for mouse
' input. Obstacle heights come from the text boxes, mouse drags, set_H, the copy button or the
' dialog in ShadowTool. Each path goes through ctlTextBox_TextChanged or writes the rectangle
' directly, then repaints.
Imports System.Math
Imports ValvaNo.EcShadow.mdlEcShadow
Public Class ctlEcShadows

    ''' <summary>
    ''' Number of 10° azimuth columns: 26 × 10° = 260°, the span of either axis range chosen in
    ''' initGraph.
    ''' </summary>
    Public Const cintNrObstacle As Integer = 26
    ''' <summary>
    ''' Azimuth width of one obstacle column, also the spacing of the vertical grid lines.
    ''' </summary>
    Private Const csngStepX As Single = 10
    Private Const cintNrStepY As Integer = 9
    ''' <summary>
    ''' Spacing in degrees of the horizontal altitude grid lines.
    ''' </summary>
    Private Const csngStepY As Single = 10
    Private Const cintNrStepW As Integer = 18
    ''' <summary>
    ''' Degrees of hour angle per solar hour, so hour line W × 15 is labelled 12 + W.
    ''' </summary>
    Private Const csngStepW As Single = 15
    ''' <summary>
    ''' Altitude tolerance in degrees within which the pointer counts as being on an obstacle's top
    ''' edge.
    ''' </summary>
    Private Const csngDeltaY As Single = 0.75

    ''' <summary>
    ''' Rebuilt in each drawGraph call, so PicPnt2SysPnt, drawSun and placeTextBoxes only see the
    ''' current scale after a paint has run.
    ''' </summary>
    Private mObjMatGraph As New Drawing2D.Matrix    'Matrice di trasformazione coord. Grafico=f(coord. Sistema)
    Private mObjMatLabX As New Drawing2D.Matrix
    Private mObjMatLabY As New Drawing2D.Matrix
    ''' <summary>
    ''' Azimuth range of the horizontal axis, set by initGraph from the sign of the latitude.
    ''' </summary>
    Private msngX0 As Single = 0 'Valori estremi dell'asse verticale
    Private msngX1 As Single = 0 'Valori estremi dell'asse verticale
    ''' <summary>
    ''' Altitude range of the vertical axis, always 0..90 after initGraph.
    ''' </summary>
    Private msngY0 As Single = 0
    Private msngY1 As Single = 0
    Private msngLat As Single = 45 'Latitudine di riferimento
    Private mintLat_gg As Integer = 45 'Gradi della latitudine di riferimento
    Private mintLat_mm As Integer = 0 'Primi della latitudine di riferimento
    ''' <summary>
    ''' Size of the widest axis label, used as the left margin and the bottom band of the diagram,
    ''' in diagram units. It is measured in picGraph_Paint and RTFShadowsBitmap before drawing.
    ''' </summary>
    Private mszLabel As SizeF 'Dimensione della label
    ''' <summary>
    ''' Index-aligned with mctlObstacles: text box i edits column i.
    ''' </summary>
    Private mctlTextBox() As TextBox
    ''' <summary>
    ''' Column i starts at azimuth msngX0 + i*10. Its Y and Height both hold the obstacle altitude,
    ''' so the drawn rectangle runs from that altitude down to the horizon.
    ''' </summary>
    Private mctlObstacles() As RectangleF
    ''' <summary>
    ''' Column picked by hovering, or -1. It stays fixed while the left button drags because
    ''' pickObstacles only runs with no button pressed.
    ''' </summary>
    Private mintSelObstacle As Integer = -1
    Private mctlToolTip As New ToolTip
    ''' <summary>
    ''' Last pointer position in diagram degrees, used to skip hover updates when the position has
    ''' not changed.
    ''' </summary>
    Private mpointLast As PointF = New PointF(0, 0)
    ''' <summary>
    ''' Counts hour labels drawn in the current paint; drawGraph resets it and drawSunPathHourAngle
    ''' uses it to choose the label side.
    ''' </summary>
    Private intcount As Integer = 0
    ''' <summary>
    ''' When False, hour lines are drawn without their thick first segment and without an hour
    ''' label.
    ''' </summary>
    Private flgDisegna As Boolean = True

    <System.ComponentModel.Browsable(True), _
    System.ComponentModel.Category("EcDati"), _
    System.ComponentModel.DefaultValue(True), _
    System.ComponentModel.Description("Imposta la visualizzazione (true) o meno (false) delle ore nel diagramma solare.")> _
    Public WriteOnly Property Disegnaore() As Boolean
        Set(ByVal value As Boolean)
            flgDisegna = value
        End Set
    End Property

    <System.ComponentModel.Browsable(True), _
    System.ComponentModel.Category("EcDati"), _
    System.ComponentModel.DefaultValue(45), _
    System.ComponentModel.Description("Gradi della latitudine del diagramma solare(formato sessagesimale compreso tra [-89, 89]).")> _
    Public Property Latitudine_gr() As Integer
        Get
            Return mintLat_gg
        End Get
        Set(ByVal value As Integer)
            ' Out-of-range degrees are silently ignored.
            If value >= -89 AndAlso value <= 89 Then
                mintLat_gg = value
                ' The decimal latitude is recomputed from both parts, so the Latitudine setter
                ' rebuilds the axes.
                Latitudine = AngleSess2Dec(mintLat_gg, mintLat_mm)
            End If
        End Set
    End Property

    <System.ComponentModel.Browsable(True), _
       System.ComponentModel.Category("EcDati"), _
       System.ComponentModel.DefaultValue(0), _
       System.ComponentModel.Description("Minuti primi della latitudine del diagramma solare(formato sessagesimale compreso tra [0, 60]).")> _
       Public Property Latitudine_mm() As Integer
        Get
            Return mintLat_mm
        End Get
        Set(ByVal value As Integer)
            ' Out-of-range minutes are silently ignored.
            If value >= 0 AndAlso value <= 60 Then
                mintLat_mm = value
                Latitudine = AngleSess2Dec(mintLat_gg, mintLat_mm)
            End If
        End Set
    End Property

    <System.ComponentModel.Browsable(True), _
    System.ComponentModel.Category("EcDati"), _
    System.ComponentModel.DefaultValue(45.0F), _
    System.ComponentModel.Description("La latitudine del diagramma solare(formato decimale compreso tra [-90.0, 90.0]).")> _
    Public Property Latitudine() As Single
        Get
            Return msngLat
        End Get
        Set(ByVal value As Single)
            ' An accepted value rebuilds the axes, the obstacle positions and the labels through
            ' initGraph; other values leave everything unchanged.
            If value >= -90 AndAlso value <= 90 Then
                msngLat = value
                initGraph()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets both Y and Height like every other height path. Writing the text then raises
    ''' ctlTextBox_TextChanged, which checks the value against the altitude range. Indexes outside
    ''' 0..25 do nothing.
    ''' </summary>
    Public Sub set_H(ByVal vintIdx As Integer, ByVal value As Integer)
        If 0 <= vintIdx AndAlso vintIdx < cintNrObstacle Then
            mctlObstacles(vintIdx).Y = value
            mctlObstacles(vintIdx).Height = value
            mctlTextBox(vintIdx).Text = String.Format("{0:n0}", mctlObstacles(vintIdx).Y)
        End If
    End Sub

    ''' <summary>
    ''' Returns the altitude of column vintIdx truncated by Int, or -1 when the index is outside
    ''' 0..25.
    ''' </summary>
    Public Function get_H(ByVal vintIdx As Integer) As Integer
        Dim intH As Integer = -1
        If 0 <= vintIdx AndAlso vintIdx < cintNrObstacle Then
            ' Int drops the fraction toward minus infinity, so a dragged height of 37.8 reads back
            ' as 37.
            intH = Int(mctlObstacles(vintIdx).Y)
        End If
        Return intH
    End Function


    ''' <summary>
    ''' Renders the same drawing as the screen into a bitmap the size of picGraph and wraps it as a
    ''' PNG picture for RTF. The text boxes are child controls, so they are not painted into the
    ''' image; placeTextBoxes only re-lays them out on screen.
    ''' </summary>
    Public Function RTFShadowsBitmap() As String
        Dim objFont As New Font(Me.Font.Name, 3, FontStyle.Regular)
        Dim objBMP As New Bitmap(picGraph.Width, picGraph.Height)
        Dim objRTF As New EcRTF()
        Dim objGraph As Graphics = Graphics.FromImage(objBMP)
        objGraph.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        ' mszLabel must be measured before drawGraph, which uses it for the margins and the scale.
        mszLabel = objGraph.MeasureString("-000°", objFont)
        drawGraph(objGraph, picGraph.ClientSize)
        placeTextBoxes(objGraph)
        ' The picture is passed to RtfPicturePNG with dimensions of 85% of the bitmap's pixel
        ' size.
        Return objRTF.RtfPicturePNG(objBMP, CInt(objBMP.Width * 0.85), CInt(objBMP.Height * 0.85))
    End Function

    ''' <summary>
    ''' Reads an obstacle's height H, distance D, width L and azimuth Alfa from the dialog. It turns
    ''' them into an elevation angle and an azimuth span, then writes that angle into every column
    ''' the span touches. The columns take the value through their TextChanged handler.
    ''' </summary>
    Public Sub ShadowTool()
        Dim objTool As New dlgShadowTool
        If objTool.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then

            'Recupero dati
            Dim dblH As Double = objTool.txtH.TextD
            ' Example: H = 10 and D = 10 give atan2 = 45°, so intBeta is 45.
            Dim dblD As Double = objTool.txtD.TextD
            ' Half the angular width seen from the viewer: L = 20 and D = 10 give Theta = atan(1)
            ' = 45°.
            Dim dblL As Double = objTool.txtL.TextD
            Dim lngAlfa As Long = objTool.txtAlfa.TextL

            'Calcolo angolo ostacolo
            Dim intBeta As Integer = Math.Round(Atan2(dblH, dblD) * (180 / Math.PI), 0)
            'Calcolo ampiezza ostacolo in gradi sessagesimali
            Dim dblTheta As Double = Atan2(dblL / 2, dblD) * (180 / Math.PI)
            'Calcolo indici ostacoli finestra
            ' Sectors count from the axis origin set in initGraph; south of the equator that axis
            ' runs 50..310 over azimuths in [0, 360).
            If msngLat <= 0 Then lngAlfa = FormatAngle360(lngAlfa)
            ' Column i is centred on msngX0 + i*10 + 5, so subtracting half a column before
            ' dividing by 10 gives the nearest column index. Example: latitude > 0, X0 = -130,
            ' Alfa = 0, Theta = 45 give round((130 - 5 - 45)/10) = 8. Math.Round rounds halves to
            ' the even integer.
            Dim intIdx1 As Integer = Math.Round((lngAlfa - msngX0 - csngStepX / 2 - dblTheta) / 10, 0)
            ' Clamped to the 26 columns, so spans partly outside the axis are cut at the edge.
            If intIdx1 < 0 Then intIdx1 = 0
            If intIdx1 > 25 Then intIdx1 = 25
            ' Same example on the far side: round((130 - 5 + 45)/10) = 17, so columns 8 through 17
            ' (-50° to 50°) receive the angle.
            Dim intIdx2 As Integer = Math.Round((lngAlfa - msngX0 - csngStepX / 2 + dblTheta) / 10, 0)
            If intIdx2 < 0 Then intIdx2 = 0
            If intIdx2 > 25 Then intIdx2 = 25
            'Imposto ostacoli
            For intIdx As Integer = intIdx1 To intIdx2
                ' The integer is converted to text, and ctlTextBox_TextChanged then checks it and
                ' updates the rectangle.
                mctlTextBox(intIdx).Text = intBeta
            Next

        End If
        objTool = Nothing
    End Sub

    ''' <summary>
    ''' The arrays must exist before initGraph, which writes into every text box and rectangle.
    ''' </summary>
    Public Sub New()
        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()
        ReDim mctlObstacles(cintNrObstacle - 1)
        ReDim mctlTextBox(cintNrObstacle - 1)
        ' Aggiungere le eventuali istruzioni di inizializzazione.
        For intIdx As Integer = 0 To cintNrObstacle - 1
            mctlTextBox(intIdx) = New TextBox
            ' All 26 boxes share these two handlers, which find the box's column by comparing
            ' references.
            AddHandler mctlTextBox(intIdx).TextChanged, AddressOf ctlTextBox_TextChanged
            AddHandler mctlTextBox(intIdx).KeyPress, AddressOf ctlTextBox_KeyPress
            mctlTextBox(intIdx).TextAlign = HorizontalAlignment.Center
            picGraph.Controls.Add(mctlTextBox(intIdx))
            ' Height starts at 0; msngX0 is still 0 here, so initGraph later moves each column to
            ' its real azimuth.
            mctlObstacles(intIdx) = New RectangleF(msngX0 + intIdx * csngStepX, 0, csngStepX, 0)
        Next
        ' The timer keeps the solar-time label and the sun marker current.
        tmrNow.Start()
        mctlToolTip.SetToolTip(btnCopy, My.Resources.strShadowTip01)
        mctlToolTip.SetToolTip(cmdTool, My.Resources.strShadowTip04)

        initGraph()

    End Sub

    Private Sub picGraph_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picGraph.Paint
        ' mszLabel is measured with the same font size as RTFShadowsBitmap so the screen and
        ' exported layouts match.
        Dim objFont As New Font(Me.Font.Name, 3, FontStyle.Regular)
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        mszLabel = e.Graphics.MeasureString("-000°", objFont)
        drawGraph(e.Graphics, picGraph.ClientSize)
        placeTextBoxes(e.Graphics)
    End Sub

    Private Sub picGraph_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picGraph.MouseMove
        ' With no button held, hovering chooses the column and cursor. A left-button drag then
        ' resizes the column chosen by that last hover.
        If e.Button = Windows.Forms.MouseButtons.None Then
            pickObstacles(e)
        ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
            'Stiro l'ultimo ostacolo selezionato
            If mintSelObstacle <> -1 AndAlso mintSelObstacle <> cintNrObstacle Then
                Dim objPnt As New PointF
                If PicPnt2SysPnt(e.Location, objPnt) Then
                    ' Clamped to the altitude axis, 0..90.
                    Dim sngY As Single = Min(Max(objPnt.Y, msngY0), msngY0 + 90)
                    mctlObstacles(mintSelObstacle).Y = sngY
                    mctlObstacles(mintSelObstacle).Height = sngY
                    mctlTextBox(mintSelObstacle).Text = String.Format("{0:n0}", mctlObstacles(mintSelObstacle).Y)
                    picGraph.Invalidate()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Paints a short horizontal line in each legend picture box in the colour drawGraph uses for
    ''' that curve. Gray is used when the control is disabled.
    ''' </summary>
    Private Sub picFun_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pic2103.Paint, pic2106.Paint, pic2112.Paint, picOggi.Paint
        Dim objPen As New Pen(Color.Green, 0.5)
        If sender Is pic2106 Then
            If Me.Enabled = True Then
                objPen.Color = Color.Red
            Else
                objPen.Color = Color.Gray
            End If
        ElseIf sender Is pic2103 Then
            If Me.Enabled = True Then
                objPen.Color = Color.Green
            Else
                objPen.Color = Color.Gray
            End If
        ElseIf sender Is pic2112 Then
            If Me.Enabled = True Then
                objPen.Color = Color.Blue
            Else
                objPen.Color = Color.Gray
            End If
        ElseIf sender Is picOggi Then
            If Me.Enabled = True Then
                objPen.Color = Color.Black
            Else
                objPen.Color = Color.Gray
            End If
        End If
        Dim objSz As Size = CType(sender, PictureBox).ClientSize
        e.Graphics.DrawLine(objPen, 0, objSz.Height / 2.0F, objSz.Width, objSz.Height / 2.0F)
    End Sub

    Private Sub uecCtlShadows_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        tmrNow.Stop()
        ' Releases the transform matrix this control owns.
        mObjMatGraph.Dispose()
    End Sub

    Private Sub uecCtlShadows_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' A repaint recomputes the scale factors for the new client size.
        picGraph.Invalidate()
    End Sub

    ''' <summary>
    ''' Checks typed text and applies it to the matching column. Text that does not parse as a
    ''' number, such as an empty box, changes nothing. A number outside msngY0..90 shows a message
    ''' and puts back the column's current height, which raises this handler again with that value.
    ''' </summary>
    Private Sub ctlTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim intIdx As Integer
        For intIdx = 0 To cintNrObstacle - 1
            If mctlTextBox(intIdx) Is sender Then
                Dim sngVar As Single = mctlObstacles(intIdx).Y
                If Single.TryParse(mctlTextBox(intIdx).Text, sngVar) Then
                    If msngY0 <= sngVar AndAlso sngVar <= 90 Then
                        mctlObstacles(intIdx).Y = sngVar
                        mctlObstacles(intIdx).Height = sngVar
                        picGraph.Invalidate()
                    Else
                        MessageBox.Show(String.Format(My.Resources.strShadowErr01, sngVar, msngY0, msngY0 + 90))
                        mctlTextBox(intIdx).Text = String.Format("{0:n0}", mctlObstacles(intIdx).Y)
                    End If
                End If
            End If
        Next
    End Sub

    Private Sub ctlTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Only digits and backspace (character 8) pass, so a minus sign or decimal separator
        ' cannot be typed. Text set from code or pasted still reaches TextChanged.
        If InStr("0123456789" & ChrW(8), e.KeyChar) = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Gives every column the height of column 0; the rectangles are set directly and the boxes are
    ''' refreshed as text.
    ''' </summary>
    Private Sub btnCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCopy.Click
        Dim sngVar As Single = mctlObstacles(0).Y
        For i As Integer = 1 To cintNrObstacle - 1
            mctlObstacles(i).Y = sngVar
            mctlObstacles(i).Height = sngVar
            mctlTextBox(i).Text = String.Format("{0:n0}", sngVar)
        Next
        picGraph.Invalidate()
    End Sub

    Private Sub tmrNow_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrNow.Tick
        ' Updates the solar-time label and repaints so the sun marker follows the clock.
        lOraSolare.Text = EcShadow.mdlEcShadow.SolarTime(Now).ToString("HH:mm")
        picGraph.Invalidate()
    End Sub

#Region "Private subs"

    ''' <summary>
    ''' Builds the diagram-to-pixel transform and paints, in order, the grid, the four declination
    ''' curves, the hour lines, the sun and the obstacles. The translucent obstacles therefore cover
    ''' the curves.
    ''' </summary>
    Private Sub drawGraph(ByVal vobjGraph As Graphics, ByVal vobjClSz As Size)
        'Costanti e variabili
        Dim objFont As New Font(Me.Font.Name, 7, FontStyle.Regular)
        Dim objSzHor As SizeF = vobjGraph.MeasureString("000", objFont)

        'Calcolo altezza e larghezza diagramma solare
        Dim sngHeight As Single = msngY1 - msngY0 + mszLabel.Height + objSzHor.Height
        Dim sngWidth As Single = msngX1 - msngX0 + mszLabel.Width
        intcount = 0

        'Reset matrice 
        mObjMatGraph.Reset()
        ' Each axis gets its own scale so the diagram fills the client area; the aspect ratio is
        ' not kept.
        If sngWidth <> 0 AndAlso sngHeight <> 0 Then
            'Calcolo fattori di scala 
            Dim sngScaleX As Single = vobjClSz.Width / sngWidth
            Dim sngScaleY As Single = vobjClSz.Height / sngHeight
            'Calcolo punto centrale del diagramma
            Dim pntCntDiag As New PointF( _
            ((msngX0 + msngX1) / 2 + mszLabel.Width) * sngScaleX, _
            ((msngY0 + msngY1) / 2 + mszLabel.Height) * sngScaleY)
            'Calcolo centro del controllo grafico
            Dim pntCntCls As New PointF(vobjClSz.Width / 2, vobjClSz.Height / 2)
            ' Scaling and then translating by this difference puts the scaled diagram centre on
            ' the client centre.
            Dim pntDiff As New PointF(pntCntCls.X - pntCntDiag.X, pntCntCls.Y - pntCntDiag.Y)
            mObjMatGraph.Translate(pntDiff.X, pntDiff.Y)
            ' With the default prepend order the final mapping is pixel = point × scale + pntDiff,
            ' scale first, then translation.
            mObjMatGraph.Scale(sngScaleX, sngScaleY)
        End If
        ' A zero-size client area gives a zero scale and a singular matrix; the Graphics then
        ' keeps its current transform.
        If mObjMatGraph.IsInvertible = True Then
            vobjGraph.Transform = mObjMatGraph
        End If

        'Disegno reticolo
        drawGrid(vobjGraph)

        'Disegno tracce solari    
        Dim objPenTrc As New Pen(Color.Green, 0.25)
        ' Colours match the legend: green equinox, red summer solstice, blue winter solstice,
        ' black today.
        If Me.Enabled = True Then
            objPenTrc.Color = Color.Green
            drawSunPathDeclination(vobjGraph, EcShadow.mdlEcShadow.SpringEquinox(Date.Now.Year), objPenTrc)
            objPenTrc.Color = Color.Red
            drawSunPathDeclination(vobjGraph, EcShadow.mdlEcShadow.SummerSolstice(Date.Now.Year), objPenTrc)
            objPenTrc.Color = Color.Blue
            drawSunPathDeclination(vobjGraph, EcShadow.mdlEcShadow.WinterSolstice(Date.Now.Year), objPenTrc)
            objPenTrc.Color = Color.Black
            drawSunPathDeclination(vobjGraph, Date.Now, objPenTrc)
        Else
            objPenTrc.Color = Color.Gray
            drawSunPathDeclination(vobjGraph, EcShadow.mdlEcShadow.SpringEquinox(Date.Now.Year), objPenTrc)
            objPenTrc.Color = Color.Gray
            drawSunPathDeclination(vobjGraph, EcShadow.mdlEcShadow.SummerSolstice(Date.Now.Year), objPenTrc)
            objPenTrc.Color = Color.Gray
            drawSunPathDeclination(vobjGraph, EcShadow.mdlEcShadow.WinterSolstice(Date.Now.Year), objPenTrc)
            objPenTrc.Color = Color.Gray
            drawSunPathDeclination(vobjGraph, Date.Now, objPenTrc)

        End If

        'Disegno tracce solari    
        If Me.Enabled = True Then
            objPenTrc.Color = Color.Magenta
        Else
            objPenTrc.Color = Color.Gray
        End If
        ' Hour angles from -120° to +120° in 15° steps, the hour lines labelled 4 to 20.
        For W As Single = -8 To 8
            drawSunPathHourAngle(vobjGraph, W * csngStepW, objPenTrc)
        Next

        'Disegno sole
        drawSun(vobjGraph)

        'Disegno ostacoli
        drawObstacles(vobjGraph)

    End Sub

    ''' <summary>
    ''' Fills the plot area with a vertical gradient and draws grid lines every 10°. Azimuth labels
    ''' go below and altitude labels on the left. Everything is in diagram units before the
    ''' transform.
    ''' </summary>
    Private Sub drawGrid(ByVal vobjGraph As Graphics)

        'Variabili & Costanti
        Dim sngDeltaY As Single = msngY1 - msngY0
        Dim sngDeltaX As Single = msngX1 - msngX0
        Dim objRectF As New RectangleF( _
                                msngX0 + mszLabel.Width, _
                                msngY0, _
                                sngDeltaX, _
                                sngDeltaY)
        Dim objBrushFond As Drawing2D.LinearGradientBrush
        If Me.Enabled = True Then
            objBrushFond = New Drawing2D.LinearGradientBrush( _
                                objRectF, _
                                Color.FromArgb(0, 192, 192), _
                                Color.FromArgb(255, 255, 192), _
                                Drawing2D.LinearGradientMode.Vertical)
        Else
            objBrushFond = New Drawing2D.LinearGradientBrush( _
                                objRectF, _
                                Color.FromArgb(128, 128, 128), _
                                Color.FromArgb(245, 245, 245), _
                                Drawing2D.LinearGradientMode.Vertical)
        End If

        Dim objPen As New Pen(Color.FromArgb(192, 192, 192), 0.25)
        Dim objFntEtcLg As New Font(Me.Font.Name, 3, FontStyle.Regular)
        Dim objFontNSEO As New Font(Me.Font.Name, 2, FontStyle.Regular)

        'Disegno fond
        vobjGraph.FillRectangle(objBrushFond, objRectF)
        vobjGraph.DrawRectangle(objPen, objRectF.X, objRectF.Y, objRectF.Width, objRectF.Height)

        'Disegno assi verticali
        For X As Single = msngX0 To msngX1 Step csngStepX
            vobjGraph.DrawLine(objPen, X + mszLabel.Width, msngY0, X + mszLabel.Width, msngY1)
            'Disegno degli assi delle ascisse
            Dim sngLeft As Single = 0
            Dim strLbl As String = ""
            Dim objFont As Font = objFontNSEO
            ' Cardinal azimuths get a letter label from the resources; every other multiple of 10
            ' gets its number in degrees.
            Select Case X
                Case -90, 270
                    strLbl = My.Resources.strEst
                Case 0, 360
                    strLbl = My.Resources.strSud
                Case 90
                    strLbl = My.Resources.strOvest
                Case -180, 180
                    strLbl = My.Resources.strNord
                Case Else
                    strLbl = String.Format("{0}°", X)
                    objFont = objFntEtcLg
            End Select
            Dim objSzHor As SizeF = vobjGraph.MeasureString(strLbl, objFont)
            'Testo asse delle ascisse
            If Me.Enabled = True Then
                vobjGraph.DrawString( _
                    strLbl, _
                    objFont, _
                    Brushes.Black, _
                    X + mszLabel.Width - objSzHor.Width / 2, msngY1 + objSzHor.Height / 2)
            Else
                vobjGraph.DrawString( _
                    strLbl, _
                    objFont, _
                    Brushes.Gray, _
                    X + mszLabel.Width - objSzHor.Width / 2, msngY1 + objSzHor.Height / 2)
            End If

        Next

        'Disegno assi orizontali
        objFontNSEO = New Font(objFntEtcLg.Name, 2.5, FontStyle.Regular)
        For Y As Single = msngY0 To msngY1 Step csngStepY
            vobjGraph.DrawLine(objPen, msngX0 + mszLabel.Width, Y, msngX1 + mszLabel.Width, Y)
            'Disegno degli assi delle ordinate
            Dim strLbl As String = String.Format("{0}°", Y)
            Dim objSzVer As SizeF = vobjGraph.MeasureString(strLbl, objFontNSEO)
            'Testo asse delle ordinate
            If Me.Enabled = True Then
                vobjGraph.DrawString( _
                    strLbl, _
                    objFntEtcLg, _
                    Brushes.Black, _
                    msngX0 + mszLabel.Width - objSzVer.Width, msngY1 - Y - objSzVer.Height / 2)
            Else
                vobjGraph.DrawString( _
                    strLbl, _
                    objFntEtcLg, _
                    Brushes.Gray, _
                    msngX0 + mszLabel.Width - objSzVer.Width, msngY1 - Y - objSzVer.Height / 2)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Joins 151 samples of the sun's path for one date. It skips any segment with an end outside
    ''' the axis ranges, and any whose azimuth jumps by 180° or more, so no line is drawn across the
    ''' chart where the path leaves one side and comes back on the other.
    ''' </summary>
    Private Sub drawSunPathDeclination(ByVal vobjGraph As Graphics, ByVal vdatDate As Date, ByVal voPen As Pen)
        Dim intStep As Integer = 150
        Dim vteCrdOriz(intStep) As CoordOriz
        'Disegno traccia solare per Y costante (Declinazione costante).
        If BuildSunPathDecl(vdatDate, msngLat, msngX0, msngX1, vteCrdOriz) Then
            For intIdx As Integer = 0 To intStep
                If intIdx > 0 AndAlso _
                    Abs(vteCrdOriz(intIdx).Azimut - vteCrdOriz(intIdx - 1).Azimut) < 180 AndAlso _
                    msngX0 <= vteCrdOriz(intIdx).Azimut AndAlso vteCrdOriz(intIdx).Azimut <= msngX1 AndAlso _
                    msngX0 <= vteCrdOriz(intIdx - 1).Azimut AndAlso vteCrdOriz(intIdx - 1).Azimut <= msngX1 AndAlso _
                    msngY0 <= vteCrdOriz(intIdx).Alfa AndAlso vteCrdOriz(intIdx).Alfa <= msngY1 AndAlso _
                    msngY0 <= vteCrdOriz(intIdx - 1).Alfa AndAlso vteCrdOriz(intIdx - 1).Alfa <= msngY1 Then
                    vobjGraph.DrawLine(voPen, SysPnt2PicPnt(vteCrdOriz(intIdx - 1).Pnt), SysPnt2PicPnt(vteCrdOriz(intIdx).Pnt))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Draws one constant-hour-angle line from 51 samples with the same segment checks as the date
    ''' curves. The first segment is drawn thick and carries the hour label; its label position
    ''' depends on how many labels this paint has already placed.
    ''' </summary>
    Private Sub drawSunPathHourAngle(ByVal vobjGraph As Graphics, ByVal vsngW As Single, ByVal voPen As Pen)

        Dim intStep As Integer = 50
        Dim vteCrdOriz(intStep) As CoordOriz
        Dim step_on As Integer = 5
        'Disegno traccia solare per W costante (Ore solari costanti).
        BuildSunPathHourAngle(vsngW, msngLat, msngX0, msngX1, vteCrdOriz)

        For intIdx As Integer = 0 To intStep
            If intIdx > 0 AndAlso _
                Abs(vteCrdOriz(intIdx).Azimut - vteCrdOriz(intIdx - 1).Azimut) < 180 AndAlso _
                msngX0 <= vteCrdOriz(intIdx).Azimut AndAlso vteCrdOriz(intIdx).Azimut <= msngX1 AndAlso _
                msngX0 <= vteCrdOriz(intIdx - 1).Azimut AndAlso vteCrdOriz(intIdx - 1).Azimut <= msngX1 AndAlso _
                msngY0 <= vteCrdOriz(intIdx).Alfa AndAlso vteCrdOriz(intIdx).Alfa <= msngY1 AndAlso _
                msngY0 <= vteCrdOriz(intIdx - 1).Alfa AndAlso vteCrdOriz(intIdx - 1).Alfa <= msngY1 _
                Then

                If intIdx = 1 Then
                    If flgDisegna = True Then
                        Dim objPen As New Pen(Color.Green, 2)
                        If Me.Enabled = True Then
                            objPen.Color = Color.Orange
                        Else
                            objPen.Color = Color.Gray
                        End If
                        vobjGraph.DrawLine(objPen, SysPnt2PicPnt(vteCrdOriz(intIdx - 1).Pnt), SysPnt2PicPnt(vteCrdOriz(intIdx).Pnt))


                        ' Example: vsngW = -60 gives 12 + (-60/15) = 8, shown as "h:8".
                        Dim strLbl As String = String.Format("h:{0}", 12 + vsngW / csngStepW)

                        Dim objFontNSEO As New Font(Me.Font.Name, 2.5, FontStyle.Regular)
                        Dim objSzhr As SizeF = vobjGraph.MeasureString(strLbl, objFontNSEO)

                        ' The first six labels drawn go to the left of the point, the seventh is
                        ' centred and later ones go to the right.
                        If intcount < step_on + 1 Then
                            If Me.Enabled = True Then

                                vobjGraph.DrawString( _
                                strLbl, _
                                objFontNSEO, _
                                Brushes.Black, _
                                SysPnt2PicPnt(vteCrdOriz(intIdx - 1).Pnt).X - objSzhr.Width, _
                                SysPnt2PicPnt(vteCrdOriz(intIdx - 1).Pnt).Y - objSzhr.Height)
                            Else
                                vobjGraph.DrawString( _
                                strLbl, _
                                objFontNSEO, _
                                Brushes.Gray, _
                                SysPnt2PicPnt(vteCrdOriz(intIdx - 1).Pnt).X - objSzhr.Width, _
                                SysPnt2PicPnt(vteCrdOriz(intIdx - 1).Pnt).Y - objSzhr.Height)
                            End If
                        ElseIf intcount = step_on + 1 Then
                            If Me.Enabled = True Then

                                vobjGraph.DrawString( _
                                strLbl, _
                                objFontNSEO, _
                                Brushes.Black, _
                                SysPnt2PicPnt(vteCrdOriz(intIdx - 1).Pnt).X - objSzhr.Width / 2, _
                                SysPnt2PicPnt(vteCrdOriz(intIdx - 1).Pnt).Y - objSzhr.Height)
                            Else
                                vobjGraph.DrawString( _
                                strLbl, _
                                objFontNSEO, _
                                Brushes.Gray, _
                                SysPnt2PicPnt(vteCrdOriz(intIdx - 1).Pnt).X - objSzhr.Width / 2, _
                                SysPnt2PicPnt(vteCrdOriz(intIdx - 1).Pnt).Y - objSzhr.Height)

                            End If
                        Else
                            If Me.Enabled = True Then
                                vobjGraph.DrawString(strLbl, objFontNSEO, Brushes.Black, SysPnt2PicPnt(vteCrdOriz(intIdx - 1).Pnt).X, SysPnt2PicPnt(vteCrdOriz(intIdx - 1).Pnt).Y - objSzhr.Height)
                            Else
                                vobjGraph.DrawString(strLbl, objFontNSEO, Brushes.Gray, SysPnt2PicPnt(vteCrdOriz(intIdx - 1).Pnt).X, SysPnt2PicPnt(vteCrdOriz(intIdx - 1).Pnt).Y - objSzhr.Height)
                            End If
                        End If
                        intcount += 1
                    End If
                Else
                    ' Segments after the first use the caller's pen; when flgDisegna is False the
                    ' first segment is not drawn.
                    vobjGraph.DrawLine(voPen, SysPnt2PicPnt(vteCrdOriz(intIdx - 1).Pnt), SysPnt2PicPnt(vteCrdOriz(intIdx).Pnt))

                End If
            End If
        Next


    End Sub

    ''' <summary>
    ''' Draws the sun at its current position only while its altitude is 0° or more.
    ''' </summary>
    Private Sub drawSun(ByVal vobjGraph As Graphics)
        Dim objSun As CoordOriz = GetSunPos(TimeToHourAngle(SolarTime(Date.Now)), Date.Now, msngLat)
        If objSun.Alfa >= 0 Then
            Dim sngR As Single = 3
            Dim sngH1 As Single = sngR, sngW1 As Single = sngR
            Dim abcDeg() As Drawing.PointF = {New PointF(msngX0, msngY0), New PointF(msngX0 + sngR, msngY0 + sngR)}
            ' Maps a 3 × 3 degree square to pixels to find each axis's pixel scale; sngH receives
            ' the horizontal extent and sngW the vertical one.
            mObjMatGraph.TransformPoints(abcDeg)
            Dim sngH As Single = abcDeg(1).X - abcDeg(0).X
            Dim sngW As Single = abcDeg(1).Y - abcDeg(0).Y
            If sngW <> 0 OrElse sngH <> 0 Then
                ' The ellipse is resized so it looks round despite unequal axis scales. Example:
                ' scales 2 and 4 px/° give sngH = 6 and sngW = 12, so H1 = 1.5° and W1 = 3°, both
                ' 6 px on screen.
                If sngH > sngW Then
                    Dim sngF As Single = sngW / sngH
                    sngH1 = sngR
                    sngW1 = sngR * sngF
                Else
                    Dim sngF = sngH / sngW
                    sngH1 = sngR * sngF
                    sngW1 = sngR
                End If
            End If
            Dim objPnt As PointF = SysPnt2PicPnt(objSun.Pnt)
            Dim objRect As New RectangleF(objPnt.X - sngW1 / 2, objPnt.Y - sngH1 / 2, sngW1, sngH1)
            If Me.Enabled = True Then
                vobjGraph.FillEllipse(Brushes.Yellow, objRect)
            Else
                vobjGraph.FillEllipse(Brushes.DarkGray, objRect)
            End If
            Dim objClr As Color
            If Me.Enabled = True Then
                objClr = Color.OrangeRed
            Else
                objClr = Color.Gray
            End If
            Dim objPen As New Pen(objClr, 0.25)
            vobjGraph.DrawEllipse(objPen, objRect)
        End If
    End Sub

    ''' <summary>
    ''' Paints each column as a translucent brown rectangle from its altitude down to the horizon,
    ''' so the curves below stay visible.
    ''' </summary>
    Private Sub drawObstacles(ByVal vobjGraph As Graphics)
        Dim objPen As New Pen(Color.FromArgb(255, 115, 85, 60), 0.25)
        Dim objClr As Color = Color.FromArgb(128, 230, 170, 120)
        Dim objBrush As New SolidBrush(objClr)
        For intIdx As Integer = 0 To cintNrObstacle - 1
            Dim objPnt As PointF = SysPnt2PicPnt(New PointF(mctlObstacles(intIdx).X, mctlObstacles(intIdx).Y))
            vobjGraph.FillRectangle(objBrush, objPnt.X, objPnt.Y, mctlObstacles(intIdx).Width, mctlObstacles(intIdx).Height)
            vobjGraph.DrawRectangle(objPen, objPnt.X, objPnt.Y, mctlObstacles(intIdx).Width, mctlObstacles(intIdx).Height)
        Next
    End Sub

    Private Sub placeTextBoxes(ByVal vobjGraph As Graphics)
        Dim objFontNSEO As New Font(Me.Font.Name, 7, FontStyle.Regular)
        Dim objSzHor As SizeF = vobjGraph.MeasureString("000", objFontNSEO)
        'Calcolo della larghezza della finestra sullo schermo
        Dim abcDeg() As Drawing.PointF = {New PointF(msngX0, msngY0), New PointF(msngX0 + csngStepX, msngY0)}
        mObjMatGraph.TransformPoints(abcDeg)
        ' Each box is at least as wide as "000" in a 7-point font, or one column's pixel width if
        ' that is wider.
        Dim sngW As Single = Max(objSzHor.Width, Abs(abcDeg(1).X - abcDeg(0).X))
        For intIdx As Integer = 0 To cintNrObstacle - 1
            ' The left edge of column i, placed half a label height below the azimuth labels and
            ' converted to pixels with the current transform.
            abcDeg(0) = New PointF(msngX0 + mszLabel.Width + intIdx * csngStepX, msngY1 + mszLabel.Height + mszLabel.Height / 2)
            mObjMatGraph.TransformPoints(abcDeg)
            mctlTextBox(intIdx).Location = New Point(abcDeg(0).X, abcDeg(0).Y)
            mctlTextBox(intIdx).Width = sngW
            mctlTextBox(intIdx).Height = objSzHor.Height
        Next
    End Sub

    ''' <summary>
    ''' Converts a pixel position to azimuth and altitude by inverting a copy of the transform,
    ''' which leaves the shared matrix as it is. It returns False, with the output unchanged, when
    ''' the transform cannot be inverted.
    ''' </summary>
    Private Function PicPnt2SysPnt(ByVal vopicPnt As Point, ByRef rosysPnt As PointF) As Boolean
        Dim blnRes As Boolean = False
        'Creo una matrice inversa della matrice di trasf.
        Dim objMat As New Drawing2D.Matrix
        objMat.Multiply(mObjMatGraph)
        If objMat.IsInvertible = True Then
            objMat.Invert()
            Dim abcDeg() As Drawing.PointF = {New PointF(vopicPnt.X, vopicPnt.Y)}
            objMat.TransformPoints(abcDeg)
            rosysPnt.X = abcDeg(0).X - mszLabel.Width
            ' Undoes the altitude flip done by SysPnt2PicPnt.
            rosysPnt.Y = msngY1 - abcDeg(0).Y
            blnRes = True
        End If
        objMat.Dispose()
        Return blnRes
    End Function

    Private Function SysPnt2PicPnt(ByVal vosysPnt As PointF) As PointF
        ' Example: altitude 30 with msngY1 = 90 gives picture Y = 60, and azimuth 0 lands at the
        ' label-margin width.
        Return New PointF(mszLabel.Width + vosysPnt.X, msngY1 - vosysPnt.Y)
    End Function

#End Region

    ''' <summary>
    ''' Runs on hover and looks for the first column whose azimuth range holds the pointer and whose
    ''' top is within 0.75° of it. That column becomes the drag target and gets a resize cursor and
    ''' a tooltip with its range. Otherwise the tooltip shows the coordinates, or nothing outside
    ''' the plot.
    ''' </summary>
    Private Sub pickObstacles(ByVal e As System.Windows.Forms.MouseEventArgs)
        'Estraggo il punto corrente dal mouse
        Dim pntCur As New PointF
        If PicPnt2SysPnt(e.Location, pntCur) Then
            ' Cursor and tooltip are only reset when the diagram position changes.
            If mpointLast.X <> pntCur.X OrElse mpointLast.Y <> pntCur.Y Then
                'Recupero il punto corrente
                mpointLast.X = pntCur.X
                mpointLast.Y = pntCur.Y
                Dim blnIsOn As Boolean = False
                Dim intSel As Integer = 0
                Dim strTip As String = ""
                If msngX0 <= mpointLast.X AndAlso mpointLast.X <= msngX1 AndAlso 0 <= mpointLast.Y AndAlso mpointLast.Y <= 90 Then
                    ' Both column edges are inclusive, so a pointer on a shared edge picks the
                    ' lower index first.
                    Do
                        'Recupero l'elemento corrente
                        If mctlObstacles(intSel).X <= mpointLast.X AndAlso _
                        mpointLast.X <= mctlObstacles(intSel).X + csngStepX AndAlso _
                        Abs(mctlObstacles(intSel).Y - mpointLast.Y) <= csngDeltaY Then
                            blnIsOn = True
                        End If
                        intSel += 1
                    Loop While intSel < cintNrObstacle AndAlso blnIsOn = False
                    ' intSel has already moved one past the match. Example: X0 = -130 and a match
                    ' in column 8 give intSel = 9 and the range "-50°/-40".
                    strTip = IIf(blnIsOn, String.Format(My.Resources.strShadowTip02, msngX0 + (intSel - 1) * 10 & "°/" & msngX0 + intSel * 10), String.Format(My.Resources.strShadowTip03, mpointLast.X, mpointLast.Y))
                End If
                mintSelObstacle = IIf(blnIsOn = True, intSel - 1, -1)
                picGraph.Cursor = IIf(blnIsOn = True, Cursors.SizeNS, Cursors.Cross)
                mctlToolTip.SetToolTip(picGraph, strTip)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Refreshes sunrise and sunset, sets the axes for the latitude, moves the columns onto the new
    ''' azimuths while keeping their heights, and updates the labels.
    ''' </summary>
    Private Sub initGraph()
        Dim alba As String = "-"
        Dim tramonto As String = "-"
        EcShadow.mdlEcShadow.SunRiseAndSet(msngLat, Date.Now, alba, tramonto)
        lAlba.Text = alba
        ' A "-" value disables the time and its caption.
        lAlba.Enabled = (alba <> "-")
        lAlbaDescr.Enabled = (alba <> "-")
        lTramonto.Text = tramonto
        lTramonto.Enabled = (tramonto <> "-")
        lTramontoDescr.Enabled = (tramonto <> "-")
        msngY0 = 0
        msngY1 = 90
        'Calcolo asse X
        If msngLat > 0 Then
            msngX1 = 130
            msngX0 = -msngX1
        Else
            msngX1 = 310
            msngX0 = 50
        End If
        For intIdx As Integer = 0 To cintNrObstacle - 1
            mctlObstacles(intIdx).X = msngX0 + intIdx * csngStepX
            mctlObstacles(intIdx).Width = csngStepX
            ' Writing the text raises TextChanged for each box, which applies the height and
            ' repaints.
            mctlTextBox(intIdx).Text = String.Format("{0:n0}", mctlObstacles(intIdx).Y)
        Next

        lLatitudine.Text = String.Format(My.Resources.strShadowLat, FormatAngleSess(msngLat))
        lOraSolare.Text = SolarTime(Date.Now).ToString("HH:mm")
        lOggi.Text = Date.Now.ToString("dd MMMM", System.Threading.Thread.CurrentThread.CurrentUICulture.DateTimeFormat)

    End Sub

    Private Sub cmdTool_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdTool.Click
        ShadowTool()
    End Sub
End Class
