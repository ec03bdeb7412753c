''' <summary>
''' Dialog that hosts ECYouTubePlayer. It forwards Play to an optional callback, shows PlayError as
''' a message box and enters fullscreen by maximizing without a border.
''' </summary>
Public Class frmYTPlayer
	Private mobjPlayCallbackFx As modYTPlayer.PlayCallback = Nothing	'Callback per l'intercettazione del filmato corrente durante il playback

	''' <summary>
	''' Video ID da riprodurre
	''' </summary>
	Public Property VideoID() As String = ""

	''' <summary>
	''' True se VideoID è l'ID di una playlist
	''' </summary>
	Public Property IsPlaylist() As Boolean = False

	''' <summary>
	''' Porta su cui il web server interno di servizio sta in ascolto.
	''' </summary>
	Public Property LocalWebServerPort() As Integer = DEFAULT_LOCAL_WEB_SERVER_PORT

	''' <summary>
	''' Avvia automaticamente la riproduzione dopo l'inizializzazione
	''' </summary>
	Public Property Autostart() As Boolean = True

	''' <summary>
	''' Costruttore senza parametri 
	''' </summary>
	Public Sub New()
		MyBase.New()
		' Chiamata richiesta da Progettazione Windows Form.
		InitializeComponent()
		' Aggiungere il codice di inizializzazione dopo la chiamata a InitializeComponent
		mobjPlayCallbackFx = Nothing
	End Sub

	''' <summary>
	''' Costruttore a un parametro
	''' </summary>
	''' <param name="vobjPlayCallbackFx">Callback per l'intercettazione del filmato corrente durante il playback</param>
	Public Sub New(ByVal vobjPlayCallbackFx As modYTPlayer.PlayCallback)
		MyBase.New()
		' Chiamata richiesta da Progettazione Windows Form.
		InitializeComponent()
		' Aggiungere il codice di inizializzazione dopo la chiamata a InitializeComponent
		mobjPlayCallbackFx = vobjPlayCallbackFx
	End Sub

	''' <summary>
	''' Gestisce la chiusura della form
	''' </summary>
	''' <param name="sender">Provider dell'evento</param>
	''' <param name="e">Parametri dell'evento</param>
	Private Sub frmJWPlayer_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		' Stops the timer and browser of the player and tells its listener loop to end.
		objPlayer.Terminate()
	End Sub

	''' <summary>
	''' Gestisce l'apertura della form.
	''' </summary>
	''' <param name="sender">Provider dell'evento</param>
	''' <param name="e">Parametri dell'evento</param>
	Private Sub frmJWPlayer_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
		' Properties are copied once, when the form is shown. Changes made after that do not reach
		' the player.
		objPlayer.VideoID = VideoID
		objPlayer.IsPlaylist = IsPlaylist
		objPlayer.LocalWebServerPort = LocalWebServerPort
		objPlayer.Autostart = Autostart
		objPlayer.Initialize()
	End Sub

	''' <summary>
	''' Gestisce l'evento Fullscreen del player
	''' </summary>
	''' <param name="blnFull">True se in modalità schermo intero, false in modalità standard</param>
	Private Sub objPlayer_Fullscreen(ByVal blnFull As Boolean) Handles objPlayer.Fullscreen
		' Fullscreen removes the border and maximizes. Leaving it restores the dialog border and
		' normal size.
		If blnFull Then
			Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
			Me.WindowState = Windows.Forms.FormWindowState.Maximized
		Else
			Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
			Me.WindowState = Windows.Forms.FormWindowState.Normal
		End If
	End Sub

	''' <summary>
	''' Gestisce l'evento
	''' </summary>
	''' <param name="videoID">Video ID del filmato riprodotto</param>
	Private Sub objPlayer_Play(ByVal videoID As String) Handles objPlayer.Play
		' The callback is Nothing when the parameterless constructor was used.
		If mobjPlayCallbackFx IsNot Nothing Then mobjPlayCallbackFx(videoID)
	End Sub

	Private Sub objPlayer_PlayError(ByVal err As Integer) Handles objPlayer.PlayError
		' The control raises PlayError on every tick while an error is reported, so this box can
		' appear repeatedly.
		MsgBox(EcBase.ECStringFormat(My.Resources.strJWPlayerError12, err), MsgBoxStyle.Exclamation, My.Resources.strJWPlayerError13)
	End Sub

End Class
