Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports Valvano.EcShadow

Public Class ctlEcDynamicShadows
    Implements INotifyPropertyChanged

#Region " Costanti "
    ''' <summary>
    ''' Default latitude, stored as whole degrees plus minutes (cintLATITUDE_MM) in mintLatitudeDeg
    ''' and mintLatitudeMins.
    ''' </summary>
    Private Const cintLATITUDE_DEG As Integer = 45 ' Gradi
    Private Const cintLATITUDE_MM As Integer = 0
    ''' <summary>
    ''' Default observation direction in the convention of the grid labels, which show internal x
    ''' minus 180; 180 therefore centres the window on internal x 360, which drawGrid labels as
    ''' South.
    ''' </summary>
    Private Const cintOBSERVATION_AZIMUTH As Integer = 180 ' Gradi
    Private Const csngAZIMUTH_STEP As Single = 10
    ''' <summary>
    ''' Default extent of the window on each side of the observation direction; with
    ''' ObservationAzimuth 180, initGraph turns these into msngX0 = 230 and msngX1 = 490.
    ''' </summary>
    Private Const csngAZIMUTH_MIN As Single = -130
    Private Const csngAZIMUTH_MAX As Single = 130
    Private Const csngELEVATION_STEP As Single = 10
    ''' <summary>
    ''' The elevation range is fixed: ElevationMinValue and ElevationMaxValue are read-only, and 90
    ''' also serves as the upper bound in the latitude setters.
    ''' </summary>
    Private Const csngELEVATION_MIN As Single = 0
    Private Const csngELEVATION_MAX As Single = 90

    ''' <summary>
    ''' Default width in degrees of each slice in marrsngObstacles; NObstacles divides the azimuth
    ''' range by it.
    ''' </summary>
    Private Const csngOBSTACLES_STEP As Single = 1 ' Gradi

    Private Const cblnDRAW_HOURS As Boolean = True

    Private Const cintNrStepW As Integer = 18
    ''' <summary>
    ''' Degrees of hour angle between consecutive hour lines in drawGraph, so that i = 0 of its loop
    ''' is hour 12.
    ''' </summary>
    Private Const csngStepW As Single = 15

#End Region

#Region " Variabili locali "

    Private mintLatitudeDeg As Integer = cintLATITUDE_DEG
    Private mintLatitudeMins As Integer = cintLATITUDE_MM
    Private msngObservationAzimuth As Single = cintOBSERVATION_AZIMUTH
    Private msngAzimuthStep As Single = csngAZIMUTH_STEP
    Private msngAzimuthMaxValue As Single = csngAZIMUTH_MAX
    Private msngAzimuthMinValue As Single = csngAZIMUTH_MIN
    ''' <summary>
    ''' Left and right edges of the visible window in internal azimuth units; only initGraph
    ''' recomputes them, and every drawing and hit-test routine clips against them.
    ''' </summary>
    Private msngX0 As Single ' Ascissa iniziale
    Private msngX1 As Single ' Ascissa finale
    Private msngElevationStep As Single = csngELEVATION_STEP
    Private msngElevationMinValue As Single = csngELEVATION_MIN
    Private msngElevationMaxValue As Single = csngELEVATION_MAX
    ''' <summary>
    ''' Taken once at construction; after that, only the private SunDateTime setter, driven by
    ''' tmrNow, changes it.
    ''' </summary>
    Private mdatSunDateTime As DateTime = mdlEcShadow.SolarTime(Date.Now)

    Private mblnDrawHours As Boolean = cblnDRAW_HOURS

    ''' <summary>
    ''' World-to-pixel transform, rebuilt on every paint and reused by drawSun and PicPnt2SysPnt; it
    ''' stays the identity until the first paint.
    ''' </summary>
    Private mObjMatGraph As New Matrix
    Private mObjMatLabX As New Matrix
    Private mObjMatLabY As New Matrix
    ''' <summary>
    ''' Size of "-000°" in a 3-point font, measured at each paint. Its Width is the horizontal
    ''' offset of the chart inside world space, and its Height is part of the vertical margin.
    ''' </summary>
    Private mszLabel As SizeF
    Private mctlToolTip As New ToolTip
    ''' <summary>
    ''' Last pointer position in chart units; the tooltip is reset only when the pointer maps to a
    ''' different point.
    ''' </summary>
    Private mpointLast As New PointF(0, 0)

    ''' <summary>
    ''' One elevation per ObstacleStep slice of the azimuth range, indexed from AzimuthMinValue. The
    ''' array is sized 0 To NObstacles, but the accessors accept only indices 0 through NObstacles -
    ''' 1.
    ''' </summary>
    Private marrsngObstacles() As Single
    Private msngObstacleStep As Single = csngOBSTACLES_STEP

    ''' <summary>
    ''' Nine slots, but the accessors accept only indices 0 to 7, one per 45-degree sector computed
    ''' in drawLandscapeObstacles.
    ''' </summary>
    Private marrsngLandscapeObstacle(8) As Single

    Private mblnShowLegendAsBalloon As Boolean = False
    Private mfrmLegendBalloon As New ECBalloon

    ''' <summary>
    ''' Set by the Load event; until then, outside design mode, ShowLegendAsBalloon only stores its
    ''' value and leaves the child controls untouched.
    ''' </summary>
    Private mblnLoaded As Boolean = False
#End Region

#Region " Eventi "

    Private Sub ctlEcDynamicShadows_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        mblnLoaded = True
        ' Reassigning the stored value replays the setter now that mblnLoaded is True, which
        ' applies the visibility and balloon settings deferred during loading; blnChange is False,
        ' so no PropertyChanged is raised.
        Me.ShowLegendAsBalloon = Me.ShowLegendAsBalloon
    End Sub

    Private Sub tmrNow_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrNow.Tick
        ' Runs on every tick; because the setter ignores equal values, the legend and chart redraw
        ' only when the converted time actually changes.
        Me.SunDateTime = mdlEcShadow.SolarTime(Now)
    End Sub

    Private Sub ctlEcDynamicShadows_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' The scale factors in drawGraph depend on picGraph.ClientSize, so the chart is repainted
        ' after a size change.
        picGraph.Invalidate()
    End Sub

    Private Sub picGraph_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picGraph.Paint
        Dim voFontLabel As New Font(Me.Font.Name, 3, FontStyle.Regular)
        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
        ' Measured before drawGraph installs the chart transform, then reused as a world-space
        ' offset by every drawing and conversion routine.
        mszLabel = e.Graphics.MeasureString("-000°", voFontLabel)
        drawGraph(e.Graphics, picGraph.ClientSize)

    End Sub

    Private Sub picGraph_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picGraph.MouseMove
        ' Tooltip tracking happens only while no mouse button is held.
        If e.Button = Windows.Forms.MouseButtons.None Then
            pickObstacles(e.Location)
        End If

    End Sub
#End Region

    ' # ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' #
    ' # '                                                                               ' #
    ' # '                            P R O P E R T I E S                                ' #
    ' # '                                                                               ' #
    ' # ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' #

#Region " Proprietà  SunDateTime "

    <Browsable(False)> _
    Public Property SunDateTime() As DateTime
        Get
            Return mdatSunDateTime
        End Get
        Private Set(ByVal value As DateTime)
            ' Set returns True only when the value differs, so repeated timer ticks with the same
            ' value skip the legend update and the repaint.
            If [Set](mdatSunDateTime, value, "SunDateTime") Then
                '& Aggiorna data ctLegend
                ctlLegend.SunDateTime = value
                picGraph.Invalidate()
            End If
        End Set
    End Property

#End Region

#Region " Proprietà ShowLegendAsBalloon "

    <Browsable(True)> _
    Public Property ShowLegendAsBalloon() As Boolean
        Get
            Return mblnShowLegendAsBalloon
        End Get
        Set(ByVal Value As Boolean)
            ' Compared before the field is overwritten, so PropertyChanged fires only on a real
            ' change, even though the UI block below runs on every assignment once loaded.
            Dim blnChange As Boolean = (Not Value = mblnShowLegendAsBalloon)
            mblnShowLegendAsBalloon = Value

            ' In design mode the child controls switch immediately; at run time this waits for
            ' Load, which reassigns the value.
            If mblnLoaded OrElse Me.DesignMode Then
                picInfo.Visible = Value
                pnlLegend.Visible = Not Value

                ' Balloon mode shows picInfo and passes it, together with the legend, to
                ' mfrmLegendBalloon.SetBalloon; panel mode removes all balloons and shows
                ' pnlLegend instead.
                If Value Then
                    mfrmLegendBalloon.SetBalloon(picInfo, Me.ctlLegend)
                    ctlLegend.BackColor = Color.White
                Else
                    mfrmLegendBalloon.RemoveAllBalloons()
                    ctlLegend.BackColor = SystemColors.Control
                End If

                picGraph.Invalidate()
            End If

            If blnChange Then NotifyPropertyChanged("ShowLegendAsBalloon")
        End Set
    End Property

#End Region

#Region " Proprietà ObservationAzimuth "
    'Angolo di osservazione
    '  [2012] : ObservationAzimuth
    ' -----------------------------------------------------------------------
    ' Nome     : ObservationAzimuth 
    '              [RW,Single]
    ' Syntax   : object.ObservationAzimuth  [ = value ]
    ' Stato    : 
    ' Revisione: [00° 20070714] created
    ' Note     : Proprietà : ritorna/imposta l'angolo di osservazione in [-180;180]
    ' -----------------------------------------------------------------------
    <Browsable(True)>
    <Category("EcDati")>
    <Description("Angolo di osservazione rispetto al nord reale [-180; 180]")>
    <DefaultValue(cintOBSERVATION_AZIMUTH)>
    Public Property ObservationAzimuth() As Single
        Get
            Return msngObservationAzimuth
        End Get
        Set(ByVal Value As Single)
            ' Values outside [-180, 180] are ignored without error. An accepted value shifts the
            ' window through initGraph: for example, 90 gives msngX0 = 140 and msngX1 = 400.
            If (-180 <= Value AndAlso Value <= 180) AndAlso [Set](msngObservationAzimuth, Value, "ObservationAzimuth") Then
                initGraph()
            End If
        End Set
    End Property
#End Region

#Region " Proprietà AzimuthMinValue "
    ' Impostazione Azimut Minimo
    ' -----------------------------------------------------------------------
    ' Nome     : AzimuthMinValue 
    '              [RW,Single]
    ' Syntax   : object.AzimuthMinValue  [ = value ]
    ' Stato    : 
    ' Revisione: [00° 20070714] created
    ' Note     : Proprietà : ritorna/imposta Azimut Minimo
    ' -----------------------------------------------------------------------
    <Browsable(True)>
    <Category("EcDati")>
    <Description("Angolo massimo osservabile a sinistra della direzione di osservazione")>
    <DefaultValue(csngAZIMUTH_MIN)>
    Public Property AzimuthMinValue() As Single
        Get
            Return msngAzimuthMinValue
        End Get
        Set(ByVal Value As Single)
            ' Accepts only [-180, 0). The obstacle array is re-created for the new NObstacles, and
            ' because ReDim runs without Preserve, every stored obstacle elevation is discarded.
            If (-180 <= Value AndAlso Value < 0) AndAlso [Set](msngAzimuthMinValue, Value, "AzimuthMinValue") Then
                ReDim marrsngObstacles(0 To NObstacles)
                initGraph()
            End If
        End Set
    End Property
#End Region

#Region " Proprietà AzimuthMaxValue "
    ' Impostazione Azimut Massimo
    ' -----------------------------------------------------------------------
    ' Nome     : AzimuthMaxValue
    '              [RW,Single]
    ' Syntax   : object.AzimuthMaxValue  [ = value ]
    ' Stato    : 
    ' Revisione: [00° 20070714] CREATO
    ' Note     : Proprietà : ritorna/imposta Azimut Massimo
    ' -----------------------------------------------------------------------
    <Browsable(True)>
    <Category("EcDati")>
    <Description("Angolo massimo osservabile a destra della direzione di osservazione")>
    <DefaultValue(csngAZIMUTH_MAX)>
    Public Property AzimuthMaxValue() As Single
        Get
            Return msngAzimuthMaxValue
        End Get
        Set(ByVal Value As Single)
            ' Accepts only (0, 180]; as with the minimum, the obstacle array is re-created and its
            ' contents lost.
            If (0 < Value AndAlso Value <= 180) AndAlso [Set](msngAzimuthMaxValue, Value, "AzimuthMaxValue") Then
                ReDim marrsngObstacles(0 To NObstacles)
                initGraph()
            End If
        End Set
    End Property
#End Region

#Region " Proprietà AzimuthStep "
    ' Impostazione Azimut Step
    ' -----------------------------------------------------------------------
    ' Nome     : AzimuthStep 
    '              [RW,Single]
    ' Syntax   : object.AzimuthStep   [ = value ]
    ' Stato    : 
    ' Revisione: [00° 20070714] created
    ' Note     : Proprietà : ritorna/imposta Azimut Step
    ' -----------------------------------------------------------------------
    <Browsable(True)>
    <Category("EcDati")>
    <Description("Spaziatura della griglia sull'asse azimutale")>
    <DefaultValue(csngAZIMUTH_STEP)>
    Public Property AzimuthStep() As Single
        Set(ByVal Value As Single)
            ' The step must be positive and no larger than the narrower side of the window,
            ' checked against the current limits; with the defaults -130 and 130 the cap is 130.
            If (0 < Value AndAlso Value <= Math.Min(AzimuthMaxValue, Math.Abs(AzimuthMinValue))) AndAlso [Set](msngAzimuthStep, Value, "AzimuthStep") Then
                initGraph()
            End If
        End Set
        Get
            Return msngAzimuthStep
        End Get
    End Property
#End Region

#Region " Proprietà ElevationMinValue "
    ' Elevazione Minima
    ' -----------------------------------------------------------------------
    ' Nome     : ElevationMinValue 
    '              [RO,Single]
    ' Syntax   : object.ElevationMinValue
    ' Stato    : 
    ' Revisione: [00° 20070716] created
    ' Note     : Proprietà : ritorna Elevazione Minima
    ' -----------------------------------------------------------------------
    Public ReadOnly Property ElevationMinValue() As Single
        Get
            Return msngElevationMinValue
        End Get
    End Property
#End Region

#Region " Proprietà ElevationMaxValue "
    ' Elevazione Massima
    ' -----------------------------------------------------------------------
    ' Nome     : ElevationMaxValue 
    '              [RO,Single]
    ' Syntax   : object.ElevationMaxValue
    ' Stato    : 
    ' Revisione: [00° 20070716] created
    ' Note     : Proprietà : ritorna Elevazione Massima
    ' -----------------------------------------------------------------------
    Public ReadOnly Property ElevationMaxValue() As Single
        Get
            Return msngElevationMaxValue
        End Get
    End Property
#End Region

#Region " Proprietà ElevationStep "
    ' Impostazione Elevazione Step
    ' -----------------------------------------------------------------------
    ' Nome     : ElevationStep
    '              [RW,Single]
    ' Syntax   : object.ElevationStep   [ = value ]
    ' Stato    : 
    ' Revisione: [00° 20070717] created
    ' Note     : Proprietà : ritorna/imposta Elevazione Step
    ' -----------------------------------------------------------------------
    <Browsable(True)>
    <Category("EcDati")>
    <Description("Spaziatura della griglia sull'asse di elevazione")>
    <DefaultValue(csngELEVATION_STEP)>
    Public Property ElevationStep() As Single
        Get
            Return msngElevationStep
        End Get
        Set(ByVal Value As Single)
            ' The step must lie in (0, 90]; it sets the spacing of the horizontal grid lines
            ' counted up from 0.
            If (0 < Value AndAlso Value <= ElevationMaxValue) AndAlso [Set](msngElevationStep, Value, "ElevationStep") Then
                initGraph()
            End If
        End Set
    End Property
#End Region

#Region " Proprietà Latitude(_deg, _mm) "

    <Browsable(True)> _
    <Category("EcDati")> _
    <Description("La latitudine del diagramma solare(formato decimale compreso tra [-90.0, 90.0]).")> _
    <DefaultValue(cintLATITUDE_DEG)> _
    Public Property Latitude() As Single
        Get
            ' No decimal value is stored; it is rebuilt from the degree and minute fields on every
            ' read.
            Return mdlEcShadow.AngleSess2Dec(Me.Latitude_deg, Me.Latitude_mm)
        End Get

        Set(ByVal Value As Single)
            ' The range is [-90, 90], and a value equal to the rebuilt latitude is ignored.
            ' AngleDec2Sess receives the two fields directly instead of going through Set, which
            ' is why the three notifications are raised explicitly.
            If -90 <= Value AndAlso Value <= csngELEVATION_MAX AndAlso Latitude <> Value Then
                mdlEcShadow.AngleDec2Sess(Value, mintLatitudeDeg, mintLatitudeMins)
                NotifyPropertyChanged("Latitude")
                NotifyPropertyChanged("Latitude_deg")
                NotifyPropertyChanged("Latitude_mm")
                initGraph()
            End If
        End Set
    End Property

    <Browsable(True)> _
        <Category("EcDati")> _
        <Description("Gradi della latitudine del diagramma solare (formato sessagesimale compreso tra [-89, 89]).")> _
        <DefaultValue(cintLATITUDE_DEG)> _
    Public Property Latitude_deg() As Integer
        Get
            Return mintLatitudeDeg
        End Get
        Set(ByVal Value As Integer)
            Dim sngTest As Single

            ' The candidate degrees are checked together with the current minutes, so the combined
            ' latitude stays within [-90, 90].
            sngTest = mdlEcShadow.AngleSess2Dec(Value, Me.Latitude_mm)

            If -90 <= sngTest AndAlso sngTest <= csngELEVATION_MAX AndAlso [Set](mintLatitudeDeg, Value, "Latitude_deg") Then
                initGraph()
            End If
        End Set
    End Property

    <Browsable(True)> _
        <Category("EcDati")> _
        <Description("Minuti primi della latitudine del diagramma solare(formato sessagesimale compreso tra [0, 60]).")> _
        <DefaultValue(cintLATITUDE_MM)> _
    Public Property Latitude_mm() As Integer
        Get
            Return mintLatitudeMins
        End Get
        Set(ByVal Value As Integer)
            Dim sngTest As Single

            ' Minutes must be 0 to 59; the combination with the current degrees is then
            ' range-checked as in Latitude_deg.
            If 0 <= Value AndAlso Value < 60 Then
                sngTest = mdlEcShadow.AngleSess2Dec(Me.Latitude_deg, Value)

                If -90 <= sngTest AndAlso sngTest <= csngELEVATION_MAX AndAlso [Set](mintLatitudeMins, Value, "Latitude_mm") Then
                    initGraph()
                End If
            End If
        End Set
    End Property

#End Region

#Region " Proprietà DrawHours "

    <Browsable(True)> _
    <Category("EcDati")> _
    <Description("Abilita/Disabilita la visualizzazione delle ore sul diagramma solare")> _
    <DefaultValue(cblnDRAW_HOURS)> _
    Public Property DrawHours() As Boolean
        Get
            Return mblnDrawHours
        End Get
        Set(ByVal Value As Boolean)
            ' Only a repaint is needed, because hour markers do not change the window geometry.
            If [Set](mblnDrawHours, Value, "DrawHours") Then
                picGraph.Invalidate()
            End If
        End Set
    End Property

#End Region

#Region "  Proprietà ObstacleStep "

    <Browsable(False)> _
    Public Property ObstacleStep() As Single
        Get
            Return msngObstacleStep
        End Get
        Set(ByVal Value As Single)
            ' There is no range check here; the array is re-created for the new slice count, which
            ' discards stored elevations.
            If [Set](msngObstacleStep, Value, "ObstacleStep") Then
                ReDim marrsngObstacles(0 To NObstacles)
            End If
        End Set
    End Property

    Public ReadOnly Property NObstacles() As Integer
        Get
            ' Number of slices needed to cover the window, rounded up; the defaults give (130 -
            ' (-130)) / 1 = 260.
            Return Math.Ceiling((AzimuthMaxValue - AzimuthMinValue) / ObstacleStep)
        End Get
    End Property

#End Region

#Region " Proprietà ObstacleElevation(dblAzimuth) "

    <Browsable(False)> _
    Default Public Property ObstacleElevation(ByVal dblAzimuth As Single) As Single
        Get
            ' Maps an azimuth relative to the observation direction to a slice index, and the
            ' Integer conversion rounds to nearest with ties to even. With the defaults, -130
            ' gives 0, 0 gives 130, and 0.5 gives 130.5, which rounds to 130.
            Dim intIdx As Integer = (dblAzimuth - AzimuthMinValue) / ObstacleStep

            ' The Integer argument selects the index overload below, so azimuths that fall outside
            ' the array read as 0.
            Return Me.ObstacleElevation(intIdx)
        End Get
        Set(ByVal Value As Single)
            Dim intIdx As Integer = (dblAzimuth - AzimuthMinValue) / ObstacleStep

            Me.ObstacleElevation(intIdx) = Value
        End Set
    End Property

    <Browsable(False)> _
    Default Public Property ObstacleElevation(ByVal intIdx As Integer) As Single
        Get
            ' Only indices 0 to UBound - 1 (that is, 0 to NObstacles - 1) are valid; anything
            ' else, including the extra last slot, reads as 0.
            If intIdx < 0 OrElse intIdx >= UBound(marrsngObstacles) Then
                Return 0.0
            Else
                Return marrsngObstacles(intIdx)
            End If
        End Get
        Set(ByVal Value As Single)
            ' Out-of-range writes are dropped silently; an accepted change raises PropertyChanged
            ' named "ObstacleElevation" and repaints.
            If 0 <= intIdx AndAlso intIdx < UBound(marrsngObstacles) AndAlso [Set](marrsngObstacles(intIdx), Value, "ObstacleElevation") Then
                picGraph.Invalidate()
            End If
        End Set
    End Property

#End Region

#Region " Proprietà LandscapeOstacle(intIdx) "

    ' 0: S , Intervallo: t + 0   * 22.5 <= x < t + 1   * 22.5
    ' 1: SE, Intervallo: t + 0.5 * 22.5 <= x < t + 1.5 * 22.5
    ' 2: E , Intervallo: t + 1   * 22.5 <= x < t + 2   * 22.5
    ' 3: NE, Intervallo: t + 1.5 * 22.5 <= x < t + 2.5 * 22.5
    ' 4: N , Intervallo: t + 2   * 22.5 <= x < t + 3   * 22.5
    ' 5: NW, Intervallo: t + 2.5 * 22.5 <= x < t + 3.5 * 22.5
    ' 6: W , Intervallo: t + 3   * 22.5 <= x < t + 4   * 22.5
    ' 7: SW, Intervallo: t + 3.5 * 22.5 <= x < t + 4.5 * 22.5

    Public Property LandscapeOstacle(ByVal intIdx As Integer) As Single
        Get
            ' Valid indices are 0 to 7; slot 8 exists in the array but is treated as out of range
            ' and reads as 0.
            If intIdx < 0 OrElse intIdx >= UBound(marrsngLandscapeObstacle) Then
                Return 0.0
            Else
                Return marrsngLandscapeObstacle(intIdx)
            End If
        End Get
        Set(ByVal Value As Single)
            ' Writes outside 0 to 7 are ignored; a real change notifies and repaints.
            If 0 <= intIdx AndAlso intIdx < UBound(marrsngLandscapeObstacle) AndAlso [Set](marrsngLandscapeObstacle(intIdx), Value, "LandscapeOstacle") Then
                picGraph.Invalidate()
            End If
        End Set
    End Property

#End Region

#Region " Proprietà NotifyPropertyChanged "

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

#End Region

    ' # ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' #
    ' # '                                                                               ' #
    ' # '                                 M E T H O D                                   ' #
    ' # '                                                                               ' #
    ' # ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' #

    Public Sub New()
        MyBase.New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' The legend receives the starting time here; later updates arrive through the SunDateTime
        ' setter.
        Me.ctlLegend.SunDateTime = mdatSunDateTime

        ' Sizes the obstacle array from the default window and step before anything can be drawn
        ' or indexed.
        ReDim marrsngObstacles(0 To NObstacles)

        ' memorizza gli ostacoli morfologici nel diagramma
        For i As Integer = 0 To UBound(marrsngLandscapeObstacle) - 1
            ' Clears sectors 0 to 7; slot 8 is never used by the accessors.
            marrsngLandscapeObstacle(i) = 0.0
        Next

        If Me.DesignMode Then
            Me.picInfo.Visible = Me.ShowLegendAsBalloon
            Me.pnlLegend.Visible = Not Me.ShowLegendAsBalloon
        End If

        ' Declared before it is assigned, so the lambda can refer to itself and remove its own
        ' handler. On disposal it removes all balloons and drops the reference to the helper.
        Dim hDisposed As EventHandler = Nothing
        hDisposed = Sub(sender As Object, e As EventArgs)
                        mfrmLegendBalloon.RemoveAllBalloons()
                        mfrmLegendBalloon = Nothing
                        RemoveHandler Me.Disposed, hDisposed
                    End Sub
        AddHandler Me.Disposed, hDisposed

        ' initGraph must run before the first paint so that msngX0 and msngX1 hold the default
        ' window; the timer starts last.
        initGraph()
        tmrNow.Start()
    End Sub

    Private Sub initGraph()
        ' Common refresh after any latitude or window change: it pushes the latitude to the
        ' legend, rewrites the caption, recomputes the window edges and schedules a repaint.
        ctlLegend.Latitude = Latitude

        lLatitudine.Text = String.Format(My.Resources.strShadowLat, mdlEcShadow.FormatAngleSess(Latitude))

        ' The +180 moves the observation direction onto the internal x scale, whose labels show x
        ' - 180; with the defaults, 180 + 180 - 130 = 230.
        msngX0 = ObservationAzimuth + 180 + AzimuthMinValue
        msngX1 = ObservationAzimuth + 180 + AzimuthMaxValue
        picGraph.Invalidate()
    End Sub

    ''' <summary>
    ''' Rebuilds the world-to-pixel matrix, then paints the grid, landscape obstacles, reference sun
    ''' paths, hour lines, sun and obstacle bars in that order, each layer overlapping the ones
    ''' before it.
    ''' </summary>
    Private Sub drawGraph(ByVal vobjGraph As Graphics, ByVal objClientSize As Size)

        Dim voFontSessi As New Font(Me.Font.Name, 7, FontStyle.Regular)
        Dim voSizeF As SizeF = vobjGraph.MeasureString("000", voFontSessi)
        ' Vertical world extent: the elevation range plus the measured label height and the height
        ' of "000" in a 7-point font.
        Dim sngMARGIN_H As Single = ElevationMaxValue - ElevationMinValue + mszLabel.Height + voSizeF.Height
        ' Horizontal world extent: the window width plus the label width kept on the left; the
        ' defaults give 260 + mszLabel.Width.
        Dim sngMARGIN_W As Single = msngX1 - msngX0 + mszLabel.Width

        Dim sngScaleX As Single
        Dim sngScaleY As Single
        Dim pntOrig As PointF ' punto centrale SI che deve coincidere con il centro CS del controllo grafico
        Dim pntCentro As PointF ' centro Fisico CF in CS coincidente SI in picture(sistema di coordinate del grafico)
        Dim pntCeSiCs As PointF

        ' pointBase
        '
        '    SI                         
        '   C0------------------------>X 
        '   |\
        '   | \
        '   |  \
        '   |   \
        '   |    \
        '   |   a \       centro CF in CS coincidente con SI
        '   |      \
        '   |       \
        '   |        \
        '   Y_________\../ CS picture con punto di origine in alto a sinistra
        '               N
        '    p 

        mObjMatGraph.Reset()

        ' If either extent is zero, no scaling is applied and the matrix stays at identity.
        If sngMARGIN_W <> 0 AndAlso sngMARGIN_H <> 0 Then

            ' Independent x and y scales stretch the world extent to fill the client area, so the
            ' aspect ratio is not preserved; drawSun compensates for this.
            sngScaleX = Convert.ToSingle(objClientSize.Width) / sngMARGIN_W
            sngScaleY = Convert.ToSingle(objClientSize.Height) / sngMARGIN_H

            ' Scaled world position of the chart centre (the window midpoint plus the label
            ' offsets); translating by its difference from the client centre puts that point in
            ' the middle of picGraph.
            pntOrig = New PointF(((msngX0 + msngX1) / 2 + mszLabel.Width) * sngScaleX, ((ElevationMinValue + ElevationMaxValue) / 2 + mszLabel.Height) * sngScaleY)
            pntCentro = New PointF(objClientSize.Width / 2, objClientSize.Height / 2)

            pntCeSiCs = New PointF(pntCentro.X - pntOrig.X, pntCentro.Y - pntOrig.Y)

            ' Translate followed by Scale, both prepended, means a world point is scaled first and
            ' then shifted: pixel = world * scale + pntCeSiCs.
            mObjMatGraph.Translate(pntCeSiCs.X, pntCeSiCs.Y)
            mObjMatGraph.Scale(sngScaleX, sngScaleY)

        End If

        ' A zero client dimension yields a zero scale and a singular matrix; in that case the
        ' Graphics keeps its existing transform.
        If mObjMatGraph.IsInvertible Then
            vobjGraph.Transform = mObjMatGraph
        End If

        '& draw background
        '& """"""""""""""""
        drawGrid(vobjGraph)

        '& draw landscape obstacles
        '& """"""""""""""""""""""""
        drawLandscapeObstacles(vobjGraph)

        Dim pnSun As New Pen(Color.Green, 0.25)

        ' When enabled, the reference curves use distinct colours and the year of SunDateTime;
        ' when disabled, all four curves are grey and the reference dates come from the current
        ' year.
        If Me.Enabled Then
            pnSun.Color = Color.Green
            drawSunPathDeclination(vobjGraph, mdlEcShadow.SpringEquinox(SunDateTime.Year), pnSun)
            pnSun.Color = Color.Red
            drawSunPathDeclination(vobjGraph, mdlEcShadow.SummerSolstice(SunDateTime.Year), pnSun)
            pnSun.Color = Color.Blue
            drawSunPathDeclination(vobjGraph, mdlEcShadow.WinterSolstice(SunDateTime.Year), pnSun)
            pnSun.Color = Color.Black
            drawSunPathDeclination(vobjGraph, SunDateTime, pnSun)
        Else
            pnSun.Color = Color.Gray
            drawSunPathDeclination(vobjGraph, mdlEcShadow.SpringEquinox(Now.Year), pnSun)
            pnSun.Color = Color.Gray
            drawSunPathDeclination(vobjGraph, mdlEcShadow.SummerSolstice(Now.Year), pnSun)
            pnSun.Color = Color.Gray
            drawSunPathDeclination(vobjGraph, mdlEcShadow.WinterSolstice(Now.Year), pnSun)
            pnSun.Color = Color.Gray
            drawSunPathDeclination(vobjGraph, SunDateTime, pnSun)
        End If

        If Me.Enabled Then
            pnSun.Color = Color.Magenta
        Else
            pnSun.Color = Color.Gray
        End If

        ' Hour counter paired with i: i = -8 gives hour angle -120 and hour 4, i = 0 gives 0 and
        ' 12, and i = 8 gives 120 and 20, so 17 lines are drawn.
        Dim intH As Integer = 4
        For i As Single = -8 To 8
            drawSunPathHourAngle(vobjGraph, csngStepW * i, intH, pnSun)
            intH += 1
        Next

        drawSun(vobjGraph)
        drawObstacles(vobjGraph)
    End Sub

    ''' <summary>
    ''' Fills the window rectangle with a vertical gradient, then draws vertical lines at multiples
    ''' of AzimuthStep with compass or degree labels, and horizontal lines every ElevationStep with
    ''' degree labels.
    ''' </summary>
    Private Sub drawGrid(ByVal vobjGraph As Graphics)

        Dim sngH As Single = ElevationMaxValue - ElevationMinValue
        Dim sngL As Single = msngX1 - msngX0 'Width
        ' The world rectangle starts at msngX0 plus the label width, matching the shift applied by
        ' SysPnt2PicPnt, and spans 0 to 90 vertically.
        Dim rectFGrid As New RectangleF(msngX0 + mszLabel.Width, ElevationMinValue, sngL, sngH)
        Dim BrushGradiantGridc As LinearGradientBrush

        If Me.Enabled Then
            BrushGradiantGridc = New LinearGradientBrush(rectFGrid, Color.FromArgb(0, 192, 192), Color.FromArgb(255, 255, 192), LinearGradientMode.Vertical)
        Else
            BrushGradiantGridc = New LinearGradientBrush(rectFGrid, Color.FromArgb(128, 128, 128), Color.FromArgb(245, 245, 245), LinearGradientMode.Vertical)
        End If

        vobjGraph.FillRectangle(BrushGradiantGridc, rectFGrid)
        Dim voPenBorder As New Pen(Color.FromArgb(192, 192, 192), 0.25)
        vobjGraph.DrawRectangle(voPenBorder, rectFGrid.X, rectFGrid.Y, rectFGrid.Width, rectFGrid.Height)

        Dim voFontSize0 As New Font(Me.Font.Name, 3, FontStyle.Regular)
        Dim voFontSize1 As New Font(Me.Font.Name, 2, FontStyle.Regular)
        Dim voFont As Font
        ' First and last multiples of AzimuthStep inside the window, so grid lines fall on round
        ' values; for example, msngX0 = 235 with step 10 starts at 240.
        Dim sngStartX As Single = CInt(Math.Ceiling(msngX0 / Me.AzimuthStep)) * AzimuthStep
        Dim sngEndX As Single = CInt(Math.Floor(msngX1 / Me.AzimuthStep)) * AzimuthStep
        Dim voString As String
        Dim voszString As SizeF

        For dblX As Single = sngStartX To sngEndX Step Me.AzimuthStep

            vobjGraph.DrawLine(voPenBorder, dblX + mszLabel.Width, ElevationMinValue, dblX + mszLabel.Width, ElevationMaxValue)
            voString = ""

            ' Internal x positions of the cardinal points within any turn the window can reach
            ' (from -180 to 540). Every other line is labelled x - 180, so 300 shows "120°".
            Select Case dblX
                Case -90, 270
                    voString = My.Resources.strEst
                    voFont = voFontSize1
                Case 0, 360
                    voString = My.Resources.strSud
                    voFont = voFontSize1
                Case 90, 450
                    voString = My.Resources.strOvest
                    voFont = voFontSize1
                Case -180, 180, 540
                    voString = My.Resources.strNord
                    voFont = voFontSize1
                Case Else
                    voString = String.Format("{0}°", dblX - 180)
                    voFont = voFontSize0
            End Select
            voszString = vobjGraph.MeasureString(voString, voFont)
            If Me.Enabled Then
                vobjGraph.DrawString(voString, voFont, Brushes.Black, dblX + mszLabel.Width - voszString.Width / 2, ElevationMaxValue + voszString.Height / 2)
            Else
                vobjGraph.DrawString(voString, voFont, Brushes.Gray, dblX + mszLabel.Width - voszString.Width / 2, ElevationMaxValue + voszString.Height / 2)
            End If
        Next

        Dim voFontSize As New Font(voFontSize0.Name, 2.5, FontStyle.Regular)

        ' Starts at 0 and advances by ElevationStep, labelling each line with its own degree
        ' value.
        For dblY As Single = ElevationMinValue To ElevationMaxValue Step Me.ElevationStep
            vobjGraph.DrawLine(voPenBorder, msngX0 + mszLabel.Width, dblY, msngX1 + mszLabel.Width, dblY)

            Dim voString1 As String = String.Format("{0}°", dblY)
            Dim voszString1 As SizeF = vobjGraph.MeasureString(voString1, voFontSize)
            If Me.Enabled Then
                vobjGraph.DrawString(voString1, voFontSize0, Brushes.Black, msngX0 + mszLabel.Width - voszString1.Width, ElevationMaxValue - dblY - voszString1.Height / 2)
            Else
                vobjGraph.DrawString(voString1, voFontSize0, Brushes.Gray, msngX0 + mszLabel.Width - voszString1.Width, ElevationMaxValue - dblY - voszString1.Height / 2)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Draws one day's path from 151 samples filled by BuildSunPathDecl, and draws nothing when
    ''' that call returns False.
    ''' </summary>
    Private Sub drawSunPathDeclination(ByVal vobjGraph As Graphics, ByVal vdatDate As Date, ByVal voPen As Pen)
        Dim i As Integer
        Const cintNPoints As Integer = 150

        Dim marrdtmCoordOriz(cintNPoints) As mdlEcShadow.CoordOriz

        If BuildSunPathDecl(vdatDate, Latitude, msngX0, msngX1, marrdtmCoordOriz) Then

            '& sistema gli azimut negativi(che dovrebbero essere rientranti
            '& nel campo del diagramma
            '& """""""""""""""""""""""""""""""""""""""""""""""
            For i = 1 To cintNPoints Step 2
                ' An odd sample outside the window is shifted by a full turn, together with its
                ' left neighbour when it lies below msngX0 or its right neighbour when it lies
                ' above msngX1; with the window 230..490, an azimuth of 10 becomes 370. Since i
                ' stops at 149, i + 1 stays within the array.
                If marrdtmCoordOriz(i).Azimut <= msngX0 Then
                    marrdtmCoordOriz(i).Azimut += 360
                    marrdtmCoordOriz(i - 1).Azimut += 360
                ElseIf marrdtmCoordOriz(i).Azimut >= msngX1 Then
                    marrdtmCoordOriz(i).Azimut -= 360
                    marrdtmCoordOriz(i + 1).Azimut -= 360
                End If
            Next

            For i = 0 To cintNPoints
                ' A segment is drawn only when both ends lie inside the window and the elevation
                ' range and their azimuths differ by less than 180, which skips the long jump
                ' where the path wraps around.
                If i > 0 AndAlso Math.Abs(marrdtmCoordOriz(i).Azimut - marrdtmCoordOriz(i - 1).Azimut) < 180 AndAlso
                   msngX0 <= marrdtmCoordOriz(i).Azimut AndAlso marrdtmCoordOriz(i).Azimut <= msngX1 AndAlso
                   msngX0 <= marrdtmCoordOriz(i - 1).Azimut AndAlso marrdtmCoordOriz(i - 1).Azimut <= msngX1 AndAlso
                   ElevationMinValue <= marrdtmCoordOriz(i).Alfa AndAlso marrdtmCoordOriz(i).Alfa <= ElevationMaxValue AndAlso
                   ElevationMinValue <= marrdtmCoordOriz(i - 1).Alfa AndAlso marrdtmCoordOriz(i - 1).Alfa <= ElevationMaxValue Then
                    vobjGraph.DrawLine(voPen, SysPnt2PicPnt(marrdtmCoordOriz(i - 1).Pnt), SysPnt2PicPnt(marrdtmCoordOriz(i).Pnt))
                End If
            Next i

        End If
    End Sub

    ''' <summary>
    ''' Draws the line for hour angle vsngW from 51 samples and marks its first visible segment as
    ''' the hour.
    ''' </summary>
    Private Sub drawSunPathHourAngle(ByVal vobjGraph As Graphics, ByVal vsngW As Single, ByVal vintHour As Integer, ByVal voPen As Pen)
        Dim i As Integer
        Const cintNPoints As Integer = 50

        Dim blnClipped As Boolean = False

        Dim marrdtmCoordOriz(cintNPoints) As mdlEcShadow.CoordOriz

        ' The return value is ignored here, unlike in drawSunPathDeclination.
        BuildSunPathHourAngle(vsngW, Latitude, msngX0, msngX1, marrdtmCoordOriz)

        For i = 1 To cintNPoints Step 2
            If marrdtmCoordOriz(i).Azimut <= msngX0 Then
                marrdtmCoordOriz(i).Azimut += 360
                marrdtmCoordOriz(i - 1).Azimut += 360
            ElseIf marrdtmCoordOriz(i).Azimut >= msngX1 Then
                marrdtmCoordOriz(i).Azimut -= 360
                marrdtmCoordOriz(i + 1).Azimut -= 360
                ' Records that at least one sample was shifted down, which makes the code below
                ' also treat the segment at i = 2 as the hour marker.
                blnClipped = True
            End If
        Next

        For i = 0 To cintNPoints
            If i > 0 AndAlso Math.Abs(marrdtmCoordOriz(i).Azimut - marrdtmCoordOriz(i - 1).Azimut) < 180 AndAlso
               msngX0 <= marrdtmCoordOriz(i).Azimut AndAlso marrdtmCoordOriz(i).Azimut <= msngX1 AndAlso
               msngX0 <= marrdtmCoordOriz(i - 1).Azimut AndAlso marrdtmCoordOriz(i - 1).Azimut <= msngX1 AndAlso
               ElevationMinValue <= marrdtmCoordOriz(i).Alfa AndAlso marrdtmCoordOriz(i).Alfa <= ElevationMaxValue AndAlso
               ElevationMinValue <= marrdtmCoordOriz(i - 1).Alfa AndAlso marrdtmCoordOriz(i - 1).Alfa <= ElevationMaxValue Then
                ' The marker segment is drawn with a 2-unit pen and labelled "h:N" only when
                ' DrawHours is on; otherwise it is not drawn at all. Every other segment uses the
                ' passed pen.
                If i = 1 OrElse (blnClipped AndAlso i = 2) Then
                    If DrawHours Then
                        Dim pnHours As New Pen(Color.Green, 2)
                        If Me.Enabled Then
                            pnHours.Color = Color.Orange
                        Else
                            pnHours.Color = Color.Gray
                        End If

                        vobjGraph.DrawLine(pnHours, SysPnt2PicPnt(marrdtmCoordOriz(i - 1).Pnt), SysPnt2PicPnt(marrdtmCoordOriz(i).Pnt))

                        Dim voString As String = String.Format("h:{0}", vintHour)
                        Dim voFontHours As New Font(Me.Font.Name, 2.5, FontStyle.Regular)
                        Dim voszString As SizeF = vobjGraph.MeasureString(voString, voFontHours)

                        ' Label placement depends on the hour: before 12 the text ends at the
                        ' segment start, at 12 it is centred on it, and after 12 it begins there;
                        ' in every case it sits just above the point.
                        If vintHour < 12 Then
                            If Me.Enabled Then
                                vobjGraph.DrawString(voString, voFontHours, Brushes.Black, SysPnt2PicPnt(marrdtmCoordOriz(i - 1).Pnt).X - voszString.Width, SysPnt2PicPnt(marrdtmCoordOriz(i - 1).Pnt).Y - voszString.Height)
                            Else
                                vobjGraph.DrawString(voString, voFontHours, Brushes.Gray, SysPnt2PicPnt(marrdtmCoordOriz(i - 1).Pnt).X - voszString.Width, SysPnt2PicPnt(marrdtmCoordOriz(i - 1).Pnt).Y - voszString.Height)
                            End If
                        ElseIf vintHour = 12 Then
                            If Me.Enabled Then
                                vobjGraph.DrawString(voString, voFontHours, Brushes.Black, SysPnt2PicPnt(marrdtmCoordOriz(i - 1).Pnt).X - voszString.Width / 2, SysPnt2PicPnt(marrdtmCoordOriz(i - 1).Pnt).Y - voszString.Height)
                            Else
                                vobjGraph.DrawString(voString, voFontHours, Brushes.Gray, SysPnt2PicPnt(marrdtmCoordOriz(i - 1).Pnt).X - voszString.Width / 2, SysPnt2PicPnt(marrdtmCoordOriz(i - 1).Pnt).Y - voszString.Height)
                            End If
                        Else
                            If Me.Enabled Then
                                vobjGraph.DrawString(voString, voFontHours, Brushes.Black, SysPnt2PicPnt(marrdtmCoordOriz(i - 1).Pnt).X, SysPnt2PicPnt(marrdtmCoordOriz(i - 1).Pnt).Y - voszString.Height)
                            Else
                                vobjGraph.DrawString(voString, voFontHours, Brushes.Gray, SysPnt2PicPnt(marrdtmCoordOriz(i - 1).Pnt).X, SysPnt2PicPnt(marrdtmCoordOriz(i - 1).Pnt).Y - voszString.Height)
                            End If
                        End If
                    End If
                Else
                    vobjGraph.DrawLine(voPen, SysPnt2PicPnt(marrdtmCoordOriz(i - 1).Pnt), SysPnt2PicPnt(marrdtmCoordOriz(i).Pnt))
                End If
            End If
        Next i
    End Sub

    Private Sub drawSun(ByVal vobjGraph As Graphics)

        ' Sun position for the current solar time. Its azimuth is wrapped by one full turn, like
        ' the curve samples, so it can fall inside the window.
        Dim objSun As mdlEcShadow.CoordOriz = GetSunPos(TimeToHourAngle(SunDateTime), SunDateTime, Latitude)

        If objSun.Azimut <= msngX0 Then
            objSun.Azimut += 360
        ElseIf objSun.Azimut >= msngX1 Then
            objSun.Azimut -= 360
        End If

        ' Nothing is drawn when the sun is below the horizon.
        If objSun.Alfa >= 0 Then

            Const csngR As Single = 3.0
            Dim flW As Single = csngR
            Dim flH As Single = csngR
            Dim pointsDimSun(1) As PointF

            ' memorized matrix coordinate
            '
            '            X_S
            '__________    
            '|   | 2 |
            ''''''''''''C
            '|   | 1 |
            '|___|___|
            '
            pointsDimSun(0) = New PointF(msngX0, ElevationMinValue)
            ' A 3x3 world square is passed through the chart matrix; the difference between its
            ' corners gives the pixel size of 3 world units on each axis, because the translation
            ' cancels out.
            pointsDimSun(1) = New PointF(msngX0 + csngR, ElevationMinValue + csngR)
            ' tranform Sys point -> Pic point mem
            mObjMatGraph.TransformPoints(pointsDimSun)
            ' dim w
            Dim deltaX As Single = pointsDimSun(1).X - pointsDimSun(0).X
            Dim deltaY As Single = pointsDimSun(1).Y - pointsDimSun(0).Y

            If deltaY <> 0 OrElse deltaX <> 0 Then
                ' Shrinks the world size on the axis with the larger scale so the disc looks
                ' round: with scales 2 and 1, deltaX = 6, deltaY = 3, q = 0.5, flW = 3 and flH =
                ' 1.5.
                If deltaX > deltaY Then
                    Dim q As Single = deltaY / deltaX

                    flW = csngR
                    flH = csngR * q
                Else
                    Dim q As Single = deltaX / deltaY

                    flH = csngR
                    flW = csngR * q
                End If
            End If

            ' flH serves as the width and flW as the height, so in that example the rectangle is
            ' 1.5 by 3 world units, which is 3 by 3 pixels on screen.
            Dim pointCenter As PointF = SysPnt2PicPnt(objSun.Pnt)

            ' Create rectangle for ellipse.
            Dim rect As New RectangleF(pointCenter.X - flH / 2, pointCenter.Y - flW / 2, flH, flW)

            If Me.Enabled Then
                vobjGraph.FillEllipse(Brushes.Yellow, rect)
            Else
                vobjGraph.FillEllipse(Brushes.DarkGray, rect)
            End If

            Dim vobjColor As Color

            If Me.Enabled Then
                vobjColor = Color.OrangeRed
            Else
                vobjColor = Color.Gray
            End If

            Dim voPen As New Pen(vobjColor, 0.25)
            vobjGraph.DrawEllipse(voPen, rect)
        End If
    End Sub

    ''' <summary>
    ''' Draws each slice as a bar starting at msngX0 + i * ObstacleStep. Its top-left corner sits at
    ''' the obstacle height and it extends down to elevation 0, so slices with elevation 0 come out
    ''' with zero height.
    ''' </summary>
    Private Sub drawObstacles(ByVal vobjGraph As Graphics)

        Dim objColor As Color
        Dim objBrush As SolidBrush
        Dim voPen As Pen

        voPen = New Pen(Color.FromArgb(255, 115, 85, 60), 0.25)
        ' Fill alpha 128 keeps the layers underneath visible.
        objColor = Color.FromArgb(128, 230, 170, 120)
        objBrush = New SolidBrush(objColor)

        For i As Integer = 0 To NObstacles - 1
            Dim ptObstacle1 As PointF = SysPnt2PicPnt(New PointF(msngX0 + i * ObstacleStep, ObstacleElevation(i)))
            vobjGraph.FillRectangle(objBrush, ptObstacle1.X, ptObstacle1.Y, ObstacleStep, ObstacleElevation(i))
            vobjGraph.DrawRectangle(voPen, ptObstacle1.X, ptObstacle1.Y, ObstacleStep, ObstacleElevation(i))
        Next

    End Sub

    ''' <summary>
    ''' Walks the window in 1-degree steps, maps each x to one of eight sectors, and records a point
    ''' only where the sector value changes, plus at msngX1; consecutive points then bound filled
    ''' rectangles.
    ''' </summary>
    Private Sub drawLandscapeObstacles(ByVal vobjGraph As Graphics)
        ' ostacoli morfologici

        Dim objColor As Color
        Dim objBrush As SolidBrush
        Dim voPen As Pen

        voPen = New Pen(Color.FromArgb(255, 51, 51, 0), 0.25)
        objColor = Color.FromArgb(128 + 64, 51, 51, 0)
        objBrush = New SolidBrush(objColor)

        Dim objSwobj As New List(Of PointF)

        For i As Single = msngX0 To msngX1
            ' Shifts by half a turn and wraps negative values so the sector formula always sees a
            ' non-negative number.
            Dim intIdx As Integer = i + 180

            ' trasla l'angolo in [0:360[
            '
            While intIdx < 0
                intIdx += 360
            End While

            ' memorizza gli ostacoli morfologici nel diagramma

            intIdx = CInt(Math.Floor(0.5 + intIdx / 45)) Mod 8

            ' The sector index above rounds idx / 45 to the nearest whole number and wraps it by
            ' 8: x = 270 gives idx 450, 450 / 45 = 10, floor(10.5) = 10, and 10 mod 8 = 2. A
            ' non-zero Count converts to True, so repeats are skipped except at msngX1.
            If objSwobj.Count AndAlso objSwobj(objSwobj.Count - 1).Y = LandscapeOstacle(intIdx) AndAlso i <> msngX1 Then
                ' se l'angolo è inferiore a msngX1 && l'ostacolo  
                ' dell'angolo è UGUALE all'ultimo ostacolo memorizzato
            Else
                objSwobj.Add(New PointF(i, LandscapeOstacle(intIdx)))
            End If

        Next

        If objSwobj.Count > 1 Then
            For i As Integer = 1 To objSwobj.Count - 1
                Dim ptPrev As PointF = objSwobj(i - 1)
                Dim ptCurr As PointF = objSwobj(i)
                Dim ptObstacle1 As PointF = SysPnt2PicPnt(ptPrev)

                ' Each rectangle spans from the previous recorded x to the current one with the
                ' previous point's height, reaching from that elevation down to 0.
                vobjGraph.FillRectangle(objBrush, ptObstacle1.X, ptObstacle1.Y, ptCurr.X - ptPrev.X, ptPrev.Y + 0)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Converts the pointer to chart units and updates the tooltip only for a new point; outside
    ''' the window the text is set to an empty string.
    ''' </summary>
    Private Sub pickObstacles(ByVal location As Point)
        Dim loct As PointF

        loct = New PointF()

        If PicPnt2SysPnt(location, loct) Then
            If Not (mpointLast.X = loct.X AndAlso mpointLast.Y = loct.Y) Then
                mpointLast.X = loct.X
                mpointLast.Y = loct.Y

                Dim tipMessage As String = ""
                If msngX0 <= mpointLast.X AndAlso mpointLast.X <= msngX1 AndAlso ElevationMinValue <= mpointLast.Y AndAlso mpointLast.Y <= ElevationMaxValue Then
                    ' Shows x - 180, the same convention as the grid labels, together with the
                    ' elevation.
                    tipMessage = String.Format(My.Resources.strShadowTip03, mpointLast.X - 180, mpointLast.Y)
                End If
                mctlToolTip.SetToolTip(picGraph, tipMessage)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Inverse of SysPnt2PicPnt combined with the matrix from the last paint. It returns False and
    ''' leaves rosysPnt unchanged when that matrix is singular.
    ''' </summary>
    Private Function PicPnt2SysPnt(ByVal vopicPnt As Point, ByRef rosysPnt As PointF) As Boolean
        Dim blnRet As Boolean = False
        Dim objGraphPath1 As New Matrix()

        ' Multiplying a fresh identity matrix by mObjMatGraph produces a copy, so inverting it
        ' leaves the stored matrix intact.
        objGraphPath1.Multiply(mObjMatGraph)

        '& check on Matrix Error -> Matrix just collapsed to a line
        If objGraphPath1.IsInvertible Then
            objGraphPath1.Invert()

            Dim pntSys(1) As PointF

            pntSys(0) = New PointF(vopicPnt.X, vopicPnt.Y)

            objGraphPath1.TransformPoints(pntSys)

            rosysPnt.X = pntSys(0).X - mszLabel.Width
            ' SysPnt2PicPnt stores world y as max - elevation, so this reverses it; for example,
            ' world y 30 gives elevation 60.
            rosysPnt.Y = ElevationMaxValue - (pntSys(0).Y - 0)

            blnRet = True
        End If

        objGraphPath1.Dispose()

        Return blnRet
    End Function

    'trasforma da un sistema di riferimento 
    '
    '       X_S
    '   ____________  
    '  |   |    2  |
    '  |   |       C
    '  |___|_______|
    '  |   |       |
    '  |(0,0)      |
    '  |___|_______|
    '
    ' in uno spostato in alto di 1.5 in x e 3 in y
    '
    '   _______________  
    '  |   |       |   |
    '  |   |       C 2 |
    '   ___________|___|
    '             |   |
    '             |   |
    '   __________|___|
    '
    Private Function SysPnt2PicPnt(ByVal vosysPnt As PointF) As PointF
        ' Maps a chart point (internal azimuth, elevation) to world coordinates: x moves right by
        ' the label width, and y is flipped so that elevation 90 sits at world y 0. For example,
        ' (360, 30) becomes (360 + label width, 60).
        Return New PointF(mszLabel.Width + vosysPnt.X, ElevationMaxValue - vosysPnt.Y)
    End Function

    ''' <summary>
    ''' Shared assign-if-changed helper using the type's default equality. Returning True only on a
    ''' change lets setters chain it after their range checks with AndAlso, so rejected or equal
    ''' values neither notify nor redraw.
    ''' </summary>
    Private Function [Set](Of T)(ByRef rField As T, ByVal value As T, ByVal propertyName As String) As Boolean
        If EqualityComparer(Of T).[Default].Equals(rField, value) Then
            Return False
        End If

        rField = value
        NotifyPropertyChanged(propertyName)
        Return True
    End Function

    Private Sub NotifyPropertyChanged(ByVal propertyName As String)
        ' Each accepted change in this control reaches listeners through this single event.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

End Class
