' Backs a legend control for a solar shadow diagram: it keeps a latitude as whole degrees plus
' minutes and a reference date, and shows sunrise, sunset, current solar time and the date in its
' labels. Latitude is never stored directly; it is rebuilt from the two integer fields, so each
' latitude setter validates the combined value, raises change events for every related property
' and then calls UpdateLabels. The private Set helper stores a value and notifies only when it
' actually differs. The Paint handler draws a coloured sample line for each legend entry.
Imports System.Threading
Imports System.ComponentModel

Public Class ctlEcDynamicShadowsLegend
    Implements INotifyPropertyChanged


    '*** costanti private
    Private Const cintLATITUDE_DEG As Integer = 45
    Private Const cintLATITUDE_MM As Integer = 0

    '*** variabili private
    Private mintLatitudeDeg As Integer = cintLATITUDE_DEG
    Private mintLatitudeMins As Integer = cintLATITUDE_MM
    ''' <summary>
    ''' Evaluated when the instance is created, so the reference date defaults to the solar time at
    ''' construction.
    ''' </summary>
    Private mdatSunDateTime As Date = EcShadow.mdlEcShadow.SolarTime(Date.Now)

#Region "Events"
    'Evento che comunica la variazione delle proprietà
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region

#Region "Costruttori"

    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent()

        Me.UpdateLabels()
    End Sub

#End Region

#Region "Proprietà"
    <Browsable(True), Category("EcDati"), DefaultValue(cintLATITUDE_DEG), Description("La latitudine del diagramma solare(formato decimale compreso tra [-90.0, 90.0]).")> _
    Public Property Latitude() As Single
        Get
            Return EcShadow.mdlEcShadow.AngleSess2Dec(Me.Latitude_deg, Me.Latitude_mm)
        End Get
        Set(ByVal Value As Single)
            ' The current Latitude is compared first, so setting the same value raises no events.
            ' Out-of-range values are ignored silently.
            If -90.0 <= Value AndAlso Value <= 90 AndAlso Latitude <> Value Then
                ' This path does not go through Set, so all three notifications fire once the
                ' checks above pass.
                EcShadow.mdlEcShadow.AngleDec2Sess(Value, Me.mintLatitudeDeg, Me.mintLatitudeMins)

                'notifica la variazione delle proprietà correlate
                Me.NotifyPropertyChanged("Latitude")
                Me.NotifyPropertyChanged("Latitude_deg")
                Me.NotifyPropertyChanged("Latitude_mm")

                Me.UpdateLabels()
            End If
        End Set
    End Property

    <Browsable(True), Category("EcDati"), DefaultValue(cintLATITUDE_DEG), Description("Gradi della latitudine del diagramma solare (formato sessagesimale compreso tra [-89, 89]).")> _
    Public Property Latitude_deg() As Integer
        Get
            Return Me.mintLatitudeDeg
        End Get
        Set(ByVal Value As Integer)
            ' The new degrees are combined with the current minutes so the range check applies to
            ' the full angle.
            Dim sngLatitude As Single = EcShadow.mdlEcShadow.AngleSess2Dec(Value, Me.Latitude_mm)

            ' Set runs last and only when the range check passes, so the field changes and
            ' Latitude_deg is raised only for valid input. Latitude is then raised here as a
            ' dependent value.
            If -90.0 <= sngLatitude AndAlso sngLatitude <= 90.0 AndAlso Me.Set(mintLatitudeDeg, Value, "Latitude_deg") Then
                Me.NotifyPropertyChanged("Latitude")
                Me.UpdateLabels()
            End If
        End Set
    End Property

    <Browsable(True), Category("EcDati"), DefaultValue(cintLATITUDE_MM), Description("Minuti primi della latitudine del diagramma solare(formato sessagesimale compreso tra [0, 60]).")> _
    Public Property Latitude_mm() As Integer
        Get
            Return Me.mintLatitudeMins
        End Get
        Set(ByVal Value As Integer)
            ' Minutes from 0 to 59 are accepted; 60 is rejected.
            If 0 <= Value AndAlso Value < 60 Then
                Dim sngLatitude As Single = EcShadow.mdlEcShadow.AngleSess2Dec(Me.Latitude_deg, Value)

                If -90.0 <= sngLatitude AndAlso sngLatitude <= 90.0 AndAlso Me.Set(mintLatitudeMins, Value, "Latitude_mm") Then
                    Me.NotifyPropertyChanged("Latitude")
                    Me.UpdateLabels()
                End If
            End If
        End Set
    End Property

    <Browsable(False)> _
    Public Property SunDateTime() As Date
        Get
            Return Me.mdatSunDateTime
        End Get
        Set(ByVal Value As Date)
            If Me.Set(mdatSunDateTime, Value, "SunDateTime") Then
                Me.UpdateLabels()
            End If
        End Set
    End Property
#End Region

#Region "Metodi Privati di gestione della UserControl e dei Controlli appartenenti"
    Private Sub picFun_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pic2106.Paint, pic2103.Paint, pic2112.Paint, picOggi.Paint

        ' The width is fixed at 0.5 for every entry; only the colour depends on which picture box
        ' is painting and whether the control is enabled.
        Dim penLine As New Pen(Color.Green, 0.5)
        If sender Is pic2106 Then
            If Me.Enabled Then
                penLine.Color = Color.Red
            Else
                penLine.Color = Color.Gray
            End If
        ElseIf sender Is pic2103 Then
            If Me.Enabled Then
                penLine.Color = Color.Green
            Else
                penLine.Color = Color.Gray
            End If
        ElseIf sender Is pic2112 Then
            If Me.Enabled Then
                penLine.Color = Color.Blue
            Else
                penLine.Color = Color.Gray
            End If
        ElseIf sender Is picOggi Then
            If Me.Enabled Then
                penLine.Color = Color.Black
            Else
                penLine.Color = Color.Gray
            End If
        End If

        Dim clientSize As Size = CType(sender, PictureBox).ClientSize

        ' Integer division puts the line at the vertical middle, e.g. a client height of 15 gives
        ' y = 7.
        e.Graphics.DrawLine(penLine, 0, clientSize.Height \ 2, clientSize.Width, clientSize.Height \ 2)

    End Sub

    Private Sub UpdateLabels()
        ' "-" is the placeholder; if SunRiseAndSet leaves a value unchanged, the matching labels
        ' below are disabled.
        Dim strSunRise As String = "-"
        Dim strSunSet As String = "-"

        EcShadow.mdlEcShadow.SunRiseAndSet(Me.Latitude, Me.SunDateTime, strSunRise, strSunSet)

        Me.lAlba.Text = strSunRise
        Me.lAlba.Enabled = (strSunRise <> "-")
        Me.lAlbaDescr.Enabled = (strSunRise <> "-")

        Me.lTramonto.Text = strSunSet
        Me.lTramonto.Enabled = (strSunSet <> "-")
        Me.lTramontoDescr.Enabled = (strSunSet <> "-")

        ' Solar time is computed from the current clock, not from SunDateTime.
        Me.lOraSolare.Text = EcShadow.mdlEcShadow.SolarTime(Now).ToString("HH:mm")
        ' The day and month name follow the UI culture of the calling thread.
        Me.lOggi.Text = Me.SunDateTime.ToString("dd MMMM", Thread.CurrentThread.CurrentUICulture.DateTimeFormat)
    End Sub
#End Region

#Region "Metodi Privati"
    Private Function [Set](Of T)(ByRef rField As T, _
                                 ByVal value As T, _
                                 ByVal propertyName As String) As Boolean
        ' Uses the default comparer for T, so Date and Integer compare by value. Returns False
        ' without raising any event when the value is unchanged, which lets callers skip dependent
        ' notifications and label refreshes.
        If EqualityComparer(Of T).Default.Equals(rField, value) Then
            Return False
        End If
        rField = value
        NotifyPropertyChanged(propertyName)
        Return True
    End Function

    Private Sub NotifyPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region

End Class
