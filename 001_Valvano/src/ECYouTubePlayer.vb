Imports System.IO
Imports System.Web
Imports System.Net

''' <summary>
''' User control that plays a video or playlist in an embedded WebBrowser. The page comes from a
''' private HttpListener, and state is read by polling page script functions with a timer.
''' </summary>
Public Class ECYouTubePlayer
	'Enumerazione dei possibili errori durante l'inizializzazione del player
	Public Enum eInitError
		eOK = 0                                                                 'Nessun errore
		eCantUseHTML5                                                           'Impossibile utilizzare HTML5
		eNeedVideoUrl                                                           'Devo passare la Url di un filmato
		eTimeout                                                                'Time out nell'inizializzazione
		eGeneric                                                                'Errore generico
	End Enum

	'Eventi
	Public Event Fullscreen(ByVal vblnFull As Boolean)                          'Cambiamento di stato per la modalità schermo intero. IsFull = False->schema normale, True->schermo intero
	Public Event Play(ByVal videoID As String)                                  'Playback di un nuovo filmato
	Public Event PlayError(ByVal err As Integer)                                'Errore durante la riproduzione

	Private mobjBrowser As WebBrowser                                           'Oggetto browser utilizzato per le elaborazioni
	Private mobjLastError As Exception = Nothing                                'Ultimo errore
	Private mdtInitStart As Date                                                'Instante di inizio dell'inizializzazione
	Private WithEvents mobjEventsTimer As Timer                                 'Timer che gestisce gli eventi
	Private mblnReady As Boolean = False                                        'True se il player è pronto
	Private mblnFullscreen As Boolean = False                                   'True se il player è in modalità schermo intero
	''' <summary>
	''' Starts empty so the first video played always raises Play.
	''' </summary>
	Private mstrLastPlayVideoID As String = ""                                  'Ultimo Video ID che è stato riprodotto
	''' <summary>
	''' Starts at -1 so the first playing state seen counts as a transition.
	''' </summary>
	Private lastState As Integer = -1                                           'Ultimo stato del player
	Private mintLastPlayerWidth As Integer = 0                                  'Ultima larghezza del player
	Private mintControlInitialWidth As Integer = 0                              'Larghezza iniziale del control
	Private webServer As System.ComponentModel.BackgroundWorker                 'Web Server interno necessario al player
	Private webServerURL As String = ""                                         'Url del web server interno
	Private closeListener As Boolean = False                                    'True se voglio chiudere il listener del web server

	'Classe che descrive ognuno degli elementi della playlist
	Public Class clsPlaylistItem
		Public Property file() As String = ""                                       'Identificativo del filmato nella fonte dai (Video ID in YouTube)
		Public Property title() As String = ""                                      'Titolo del filmato
		Public Property description() As String = ""                                'Descrizione del filmato
		Public Property image() As String = ""                                      'Copertino o immagine (banner) del filmato

		Public Sub New(ByVal file As String, ByVal title As String, ByVal description As String, ByVal image As String)
			Me.file = file
			Me.title = title
			Me.description = description
			Me.image = image
		End Sub
	End Class

	''' <summary>
	''' Video ID da riprodurre
	''' </summary>
	<System.ComponentModel.Description("ID del filmato o della playlist da riprodurre")> _
	<System.ComponentModel.Category("ECProperties")> _
	<System.ComponentModel.DefaultValue("")> _
	Public Property VideoID() As String = ""

	''' <summary>
	''' True se VideoID è l'ID di una playlist
	''' </summary>
	<System.ComponentModel.Description("True se VideoID è l'ID di una playlist")> _
	<System.ComponentModel.Category("ECProperties")> _
	<System.ComponentModel.DefaultValue(False)> _
	Public Property IsPlaylist() As Boolean = False

	''' <summary>
	''' Avvia la riproduzione dopo l'inizializzazione
	''' </summary>
	<System.ComponentModel.Description("Se True la riproduzione del filmato inizia automaticamente dopo l'inizializzazione")> _
	<System.ComponentModel.Category("ECProperties")> _
	<System.ComponentModel.DefaultValue(False)> _
	Public Property Autostart() As Boolean = False

	''' <summary>
	''' URL per il download dell'ultima versione di Internet Explorer
	''' </summary>
	<System.ComponentModel.Description("URL per il download dell'ultima versione di Internet Explorer. Serve per la personalizzazione di eventuali messaggi di errore")> _
	<System.ComponentModel.Category("ECProperties")> _
	<System.ComponentModel.DefaultValue("http://windows.microsoft.com/it-it/internet-explorer/download-ie")> _
	Public Property IEDownloadURL() As String = "http://windows.microsoft.com/it-it/internet-explorer/download-ie"

	''' <summary>
	''' Porta su cui il web server interno di servizio sta in ascolto.
	''' </summary>
	<System.ComponentModel.Description("Porta su cui il web server interno di servizio sta in ascolto. Da cambiare solo in caso di problemi con la porta")> _
	<System.ComponentModel.Category("ECProperties")> _
	<System.ComponentModel.DefaultValue(DEFAULT_LOCAL_WEB_SERVER_PORT)> _
	Public Property LocalWebServerPort() As Integer = DEFAULT_LOCAL_WEB_SERVER_PORT

	''' <summary>
	''' Versione del browser
	''' </summary>
	<System.ComponentModel.Browsable(False)> _
	Public ReadOnly Property BrowserVersion() As Version
		Get
			If mobjBrowser IsNot Nothing Then Return mobjBrowser.Version
			Return Nothing
		End Get
	End Property

	''' <summary>
	''' Time out, in secondi, dopo il quale viene visualizzato un messaggio di errore se 
	''' l'inizializzazione del player non va a buon fine
	''' </summary>
	<System.ComponentModel.Description("Time out, in secondi, dopo il quale viene visualizzato un messaggio di errore se l'inizializzazione del player non va a buon fine")> _
	<System.ComponentModel.Category("ECProperties")> _
	<System.ComponentModel.DefaultValue(15)> _
	Public Property InitTimeOut() As Integer = 15

	''' <summary>
	''' Ritorna la condizione pronto/non pronto
	''' </summary>
	Public Function IsReady() As Boolean
		Dim blnRet As Boolean = False

		' When the document is missing or the script returns Nothing, CBool(Nothing) gives False,
		' so the player counts as not ready.
		If mobjBrowser IsNot Nothing AndAlso mobjBrowser.Document IsNot Nothing Then blnRet = CBool(mobjBrowser.Document.InvokeScript("getReady"))
		Return blnRet
	End Function

	''' <summary>
	''' Ritorna lo stato del player
	''' </summary>
	Public Function GetState() As Integer
		' Returns -1 when there is no document or the script result is not an Integer. The tick
		' treats state 1 as playing.
		Dim vintRet As Integer = -1

		If mobjBrowser IsNot Nothing AndAlso mobjBrowser.Document IsNot Nothing Then
			Dim objRet As Object = mobjBrowser.Document.InvokeScript("getState")
			If objRet IsNot Nothing AndAlso TypeOf (objRet) Is Integer Then vintRet = CInt(objRet)
		End If
		Return vintRet
	End Function

	''' <summary>
	''' Ritorna l'eventuale stato di errore durante la riproduzione
	''' </summary>
	Public Function GetPlayError() As Integer
		' 0 means no error. Any other value is raised as PlayError.
		Dim vintRet As Integer = 0

		If mobjBrowser IsNot Nothing AndAlso mobjBrowser.Document IsNot Nothing Then
			Dim objRet As Object = mobjBrowser.Document.InvokeScript("getPlayError")
			If objRet IsNot Nothing AndAlso TypeOf (objRet) Is Integer Then vintRet = CInt(objRet)
		End If
		Return vintRet
	End Function

	''' <summary>
	''' Ritorna la modalità dello schermo: Fullscreen (True) o Standard (false) 
	''' </summary>
	Public Function GetFullscreen() As Boolean
		Return mblnFullscreen
	End Function

	''' <summary>
	''' Ritorna la Url del filmato corrente
	''' </summary>
	Public Function GetVideoUrl() As String
		Dim strRet As String = ""

		If mobjBrowser IsNot Nothing AndAlso mobjBrowser.Document IsNot Nothing Then
			Dim objRet As Object = mobjBrowser.Document.InvokeScript("getVideoUrl")
			If objRet IsNot Nothing AndAlso TypeOf (objRet) Is String Then strRet = CStr(objRet)
		End If
		Return strRet
	End Function

	''' <summary>
	''' Ritorna il Video ID attualmente riprodotto 
	''' </summary>
	Public Function GetCurrentVideoID() As String
		Dim strRet As String = ""
		Dim strVideoUrl As String = GetVideoUrl()
		' Takes the text after the last '='. A URL ending in "?v=XYZ" gives "XYZ", and a URL with
		' no '=' gives "".
		Dim vintPos As Integer = strVideoUrl.LastIndexOf("="c)

		If vintPos >= 0 Then strRet = strVideoUrl.Substring(vintPos + 1)
		Return strRet
	End Function

	''' <summary>
	''' Ritorna la larghezza corrente del player 
	''' </summary>
	Private Function GetPlayerWidth() As Integer
		Dim vintRet As Integer = 0

		If mobjBrowser IsNot Nothing AndAlso mobjBrowser.Document IsNot Nothing Then
			Dim objRet As Object = mobjBrowser.Document.InvokeScript("getPlayerWidth")
			If objRet IsNot Nothing AndAlso TypeOf (objRet) Is Integer Then vintRet = CInt(objRet)
		End If
		Return vintRet
	End Function

	''' <summary>
	''' Ritorna un riferimento all'ultimo errore occorso
	''' </summary>
	Public Function GetLastError() As Exception
		Return mobjLastError
	End Function

	''' <summary>
	''' Inizializza il player
	''' </summary>
	''' <returns>0 se l'inizializzazione è andata a buon fine altrimenti codice di errore</returns>
	Public Function Initialize() As eInitError
		Dim veRet As eInitError = eInitError.eOK

		' Disposes any previous browser and timer and asks the previous listener loop to stop
		' before new ones are created.
		Terminate()								                            'Chiudo e pulisco da eventuali playback precedenti
		mblnReady = False                                                   'Player non pronto
		mblnFullscreen = False												'Schermo normale
		'Creo la web server url
		webServerURL = String.Format("http://localhost:{0}/{1}/", LocalWebServerPort, System.IO.Path.GetFileNameWithoutExtension(System.IO.Path.GetRandomFileName()))
		'Web Server
		webServer = New System.ComponentModel.BackgroundWorker
		AddHandler webServer.DoWork, AddressOf webServer_DoWork
		AddHandler webServer.ProgressChanged, AddressOf webServer_ProgressChanged
		AddHandler webServer.RunWorkerCompleted, AddressOf webServer_RunWorkerCompleted
        ' Reset just before the new worker starts, since Terminate above set it to True.
        closeListener = False
        webServer.RunWorkerAsync()

		mobjBrowser = New WebBrowser                                        'Creo un nuovo browser
		mobjBrowser.Margin = New Padding(0)
		mobjBrowser.Dock = DockStyle.Fill                                   'Occupa l'intero controllo
		mobjBrowser.ScrollBarsEnabled = False								'Niente scroll bar sul browser
		mobjBrowser.IsWebBrowserContextMenuEnabled = False					'Niente menu di sistema
		mobjBrowser.ScriptErrorsSuppressed = True							'Non mostro eventuali errori di browsing
		Me.Controls.Add(mobjBrowser)										'Lo aggiungo al control

		' Any exception from these checks becomes eGeneric and is kept in mobjLastError, which the
		' error page then shows.
		Try
			If VideoID.Length = 0 Then
				veRet = eInitError.eNeedVideoUrl
			Else
				If BrowserVersion.Major < 9 Then veRet = eInitError.eCantUseHTML5
			End If
		Catch ex As Exception								                'Errore generico
			mobjLastError = ex
			veRet = eInitError.eGeneric
		End Try

		If veRet = eInitError.eOK Then
			mobjBrowser.Url = New System.Uri(webServerURL)
		Else
			' The error page is set directly as DocumentText, so it does not depend on the local
			' server.
			mobjBrowser.DocumentText = GetHtmlError(veRet)                                      'Mostro la pagina contenente l'errore
		End If


		' The timer only runs after a successful start. On an init error there is no readiness
		' polling and no timeout page.
		If veRet = eInitError.eOK Then
			mdtInitStart = Now()                                                                'Salvo il momento di inizializzazione
			' With the default InitTimeOut of 15 s, this gives about 60 ticks before TimeOut.
			mobjEventsTimer = New Timer With {.Interval = 250}                                  'Faccio partire il timer che gestisce gli eventi
			mobjEventsTimer.Enabled = True
		End If

		Return veRet
	End Function

	''' <summary>
	''' Chiude e pulisce da eventuali playback precedenti. Va chiamata prima di ridistruggere il control
	''' </summary>
	Public Sub Terminate()
		Try
			' Does nothing when no browser was ever created or it is already disposed, so it can
			' be called repeatedly.
			If mobjBrowser IsNot Nothing AndAlso Not mobjBrowser.IsDisposed Then
				If Me.Controls.Contains(mobjBrowser) Then Me.Controls.Remove(mobjBrowser)
				mobjBrowser.Dispose()
			End If
			If mobjEventsTimer IsNot Nothing Then
				mobjEventsTimer.Enabled = False
				mobjEventsTimer.Dispose()
			End If
            ' The worker sees this at its next check, within about 300 ms, and stops the listener.
            closeListener = True   'Chiudo il listener
        Catch ex As Exception
        End Try
	End Sub

	''' <summary>
	''' Ritorna il contenuto della pagina di errore
	''' </summary>
	''' <param name="veError">Identificativo del tipo di errore</param>
	''' <returns>Contenuto della pagina di errore</returns>
	Private Function GetHtmlError(ByVal veError As eInitError) As String
		Dim strMsgError As String = ""

		Select Case veError
			Case eInitError.eNeedVideoUrl
				strMsgError = My.Resources.strYouTubePlayerError01
			Case eInitError.eCantUseHTML5
				' _LINK_IE_ in the resource text becomes a link to IEDownloadURL.
				strMsgError = My.Resources.strYouTubePlayerError06.Replace("_LINK_IE_", String.Format("<a href=""{0}"" target=""_blank"">{1}</a>", IEDownloadURL, My.Resources.strLink))
			Case eInitError.eTimeout
				strMsgError = My.Resources.strYouTubePlayerError07.Replace("_LINK_IE_", String.Format("<a href=""{0}"" target=""_blank"">{1}</a>", IEDownloadURL, My.Resources.strLink))
			Case eInitError.eGeneric
				If mobjLastError IsNot Nothing Then
					strMsgError = mobjLastError.Message
				Else
					strMsgError = My.Resources.strYouTubePlayerError08
				End If
		End Select

		Return My.Resources.CantPlay.Replace("_ERROR_MESSAGE_", strMsgError).Replace("_ERROR_TITLE_", My.Resources.strYouTubePlayerError09).Replace("_IE_VERSION_", My.Resources.strYouTubePlayerError10 + ": " + BrowserVersion.ToString)
	End Function

	''' <summary>
	''' Ritorna il contenuto della pagina html contenente il player
	''' </summary>
	Private Function GetHtml() As String
		Dim strTemp As String = My.Resources.YouTubePlayerHtml
		Dim strSubst1 As String = ""
		Dim strSubst2 As String = ""
		Dim strAutoStart As String = ""

		If Autostart = True Then strAutoStart = "event.target.playVideo();"
		' Only one of the two placeholders gets content. The other is replaced with "", so the
		' template receives either a playlist or a single video ID.
		If IsPlaylist = True Then
			strSubst1 = String.Format("playerVars: {{ listType: 'playlist', list: '{0}' }},", VideoID)
		Else
			strSubst2 = String.Format("videoId: '{0}',", VideoID)
		End If
		Return strTemp.Replace("_VIDEO_ID_", strSubst2).Replace("_PLAYLIST_", strSubst1).Replace("_AUTOSTART_", strAutoStart)
	End Function

	''' <summary>
	''' Verifica gli eventi: stato, errori, larghezza player 
	''' </summary>
	Private Sub mobjTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mobjEventsTimer.Tick
		If mblnReady Then
			'Verifico se la larghezza del player è cambiata
			Dim intPlayerWidth As Integer = GetPlayerWidth()

			'Se la nuova larghezza coincide con quella iniziale del control e la versione 
			'precedente era più piccola, passa alla modalità schermo intero
			If intPlayerWidth = mintControlInitialWidth AndAlso mintLastPlayerWidth = mintControlInitialWidth - 2 Then
				mblnFullscreen = True
				RaiseEvent Fullscreen(True)
			ElseIf intPlayerWidth = mintControlInitialWidth - 2 AndAlso mintLastPlayerWidth >= mintControlInitialWidth Then
				'Se la nuova larghezza coincide con la larghezza massima del filmato e precedentemente
				'ero in modalità schermo intero
				mblnFullscreen = False
				RaiseEvent Fullscreen(False)
			End If
			' Saved after the comparison, so each width change raises at most one event.
			mintLastPlayerWidth = intPlayerWidth   'Salvo la larghezza ultima
			Dim intState As Integer = GetState()   'Valuto lo stato
			' Play is raised only on entering state 1 with a video ID different from the last one
			' raised. Pausing and resuming the same video does not raise it again.
			If intState = 1 AndAlso lastState <> 1 Then  'Controllo se il player ha iniziato a riprodurre un nuovo filmato
				Dim strNewVideoID As String = GetCurrentVideoID()
				If strNewVideoID <> mstrLastPlayVideoID Then
					mstrLastPlayVideoID = strNewVideoID
					RaiseEvent Play(strNewVideoID)
				End If
			End If
			lastState = intState
			'Controllo eventuali errori di riproduzione
			Dim intPlayError As Integer = GetPlayError()
			' Raised on every tick while the page reports a nonzero error.
			If intPlayError <> 0 Then RaiseEvent PlayError(intPlayError)        'C'è stato un errore
		Else
			' Measured from mdtInitStart, which Initialize sets.
			If (Now() - mdtInitStart).TotalSeconds > InitTimeOut Then
				' Stopped before TimeOut so no further tick runs while the browser is replaced.
				mobjEventsTimer.Enabled = False
				TimeOut()		 			                       					'Sono in time out
			Else
				mblnReady = IsReady()                           				    'Verifico se il player è pronto
				' Written on every tick before readiness. The value kept is the control width at
				' the tick when the player became ready, and later resizes do not change it.
				mintControlInitialWidth = Me.Width                                   'Se è pronto, salvo la larghezza originale del control
			End If
		End If
	End Sub

	''' <summary>
	''' Gestisce gli errori in caso di time out di inizializzazione
	''' </summary>
	Private Sub TimeOut()
		' Terminate also stops the listener loop and disposes the timer.
		Terminate()			  		  			  						'Chiudo
		mobjBrowser = New WebBrowser                                    'Creo un nuovo browser
		' With navigation disabled, the browser stays on the error page set below.
		mobjBrowser.AllowNavigation = False 							'Non permetto navigazione
		mobjBrowser.Dock = DockStyle.Fill 				  				'Occupa l'intero controllo
		mobjBrowser.ScrollBarsEnabled = False                           'Niente scroll bar
		mobjBrowser.IsWebBrowserContextMenuEnabled = False              'Niente menu di sistema

		Me.Controls.Add(mobjBrowser)                                    'Lo aggiungo al control
		mobjBrowser.DocumentText = GetHtmlError(eInitError.eTimeout)	'Mostro la pagina contenente l'errore
	End Sub

	''' <summary>
	''' Gestisce il web server che serve alcuni contenuti del player (primo stadio di caricamento)
	''' </summary>
	Private Sub webServer_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
		' Without HttpListener support the worker returns at once and nothing serves webServerURL.
		' The player then never becomes ready, and the timeout page appears after InitTimeOut.
		If Net.HttpListener.IsSupported Then
			' HttpListener
			Dim vobjListener As New Net.HttpListener

			vobjListener.Prefixes.Add(webServerURL)

			vobjListener.Start()
			' Polls closeListener every 300 ms. The loop also ends when a newer worker has replaced this one.
			Dim vobjPending As IAsyncResult = Nothing
			Do
				If vobjPending Is Nothing OrElse vobjPending.IsCompleted Then vobjPending = vobjListener.BeginGetContext(New AsyncCallback(AddressOf ListenerCallBack), vobjListener)
				Threading.Thread.Sleep(300)
			Loop Until closeListener = True OrElse sender IsNot webServer

			vobjListener.Stop()
		End If
	End Sub

	''' <summary>
	''' Callback di log per il web server
	''' </summary>
	Private Sub ListenerCallBack(result As IAsyncResult)
		Try
			Dim listener As Net.HttpListener = CType(result.AsyncState, Net.HttpListener)
			Dim context As HttpListenerContext = listener.EndGetContext(result)
			Dim request As HttpListenerRequest = context.Request
			Dim response As HttpListenerResponse = context.Response
			' Every request gets the same page, built from VideoID, IsPlaylist and Autostart as
			' they are when the request arrives.
			Dim strHtml As String = GetHtml()
			Dim buffer As Byte() = System.Text.Encoding.UTF8.GetBytes(strHtml)

			' Set before any body bytes are written to the output stream.
			response.ContentLength64 = buffer.Length

			Dim output As IO.Stream = response.OutputStream

			output.Write(buffer, 0, buffer.Length)
			output.Close()
		Catch ex As Exception

		End Try
	End Sub

	Private Sub webServer_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs)

	End Sub

	Private Sub webServer_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
		If e.Error IsNot Nothing AndAlso sender Is webServer AndAlso mobjBrowser IsNot Nothing AndAlso Not mobjBrowser.IsDisposed Then
			mobjLastError = e.Error
			If mobjEventsTimer IsNot Nothing Then mobjEventsTimer.Enabled = False
			mobjBrowser.DocumentText = GetHtmlError(eInitError.eGeneric)
		End If
	End Sub

End Class
