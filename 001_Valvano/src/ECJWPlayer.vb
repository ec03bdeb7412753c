Imports System.Windows.Forms

''' <summary>
''' Hosts a WebBrowser child that Initialize creates and docks into this control's Controls
''' collection. The browser loads a player page built from resource templates. A 250 ms timer then
''' polls script functions in that page and turns their answers into the Fullscreen, Play and
''' PlayError events.
''' </summary>
Public Class ECJWPlayer
    ''' <summary>
    ''' Initialize turns eAuto into eHTML5 or eFlash. eNone is what the query methods return when
    ''' the page has not reported a mode, and the timer treats it as not yet known.
    ''' </summary>
    Public Enum eRenderingMode
        eAuto
        eHTML5
        eFlash
        eNone
    End Enum

    ''' <summary>
    ''' Initialize returns every value except eTimeout. eTimeout only comes from the timer path
    ''' through TimeOut. Each non-OK value selects a message in GetHtmlError.
    ''' </summary>
    Public Enum eInitError
        eOK
        eNeedIE8
        eNeedFlash
        eCantUseHTML5
        eNeedVideoUrl
        eNeedPlayerUrl
        eNeedLicenseKey
        eTimeout
        eGeneric
    End Enum

    ''' <summary>
    ''' With eSelf, Initialize requires PlayerLicenseKey and GetHtml injects the key as a script.
    ''' </summary>
    Public Enum ePlayerLibraryHostingType
        eCluod
        eSelf
    End Enum

    ''' <summary>
    ''' Raised only while the page runs in HTML5 mode, and only when the polled state changes.
    ''' </summary>
    Public Event Fullscreen(ByVal vblnFull As Boolean)
    ''' <summary>
    ''' Raised with the new playlist index each time the polled index changes to a value of 0 or
    ''' more.
    ''' </summary>
    Public Event Play(ByVal vintIndex As Integer)
    ''' <summary>
    ''' Raised on every timer tick for as long as the page's getPlayError returns a non-empty
    ''' string.
    ''' </summary>
    Public Event PlayError(ByVal vstrError As String)

    ''' <summary>
    ''' Stays Nothing until the first Initialize. Initialize and TimeOut each replace it with a new
    ''' instance, and Terminate disposes it.
    ''' </summary>
    Private mobjBrowser As WebBrowser
    ''' <summary>
    ''' Set only by the catch block of the checks in Initialize. It is kept across calls, returned
    ''' by GetLastError and shown by the eGeneric error page.
    ''' </summary>
    Private mobjLastError As Exception = Nothing
    ''' <summary>
    ''' The timer subtracts this from Now to measure elapsed seconds against InitTimeOut.
    ''' </summary>
    Private mdtInitStart As Date 'Momento di avvio dell'inizializzazione del player
    ''' <summary>
    ''' Before the player is ready, each tick checks the timeout and polls IsReady. After that, each
    ''' tick polls the player's events.
    ''' </summary>
    Private WithEvents mobjEventsTimer As Timer 'Timer utilizzato sia per l'inizializzazione sia per intercettare gli eventi

    ''' <summary>
    ''' Once the timer sets this to True it is not polled again, so it stays True until Initialize
    ''' resets it.
    ''' </summary>
    Private mblnReady As Boolean = False 'Il player è stato inizializzato
    ''' <summary>
    ''' Latched on the first ready tick where the page reports a mode. While it is eNone, every tick
    ''' asks again.
    ''' </summary>
    Private meActualRenderingMode As eRenderingMode = eRenderingMode.eNone 'Modalità di rendering attiva
    ''' <summary>
    ''' Holds the last fullscreen state seen, so Fullscreen fires only on a transition.
    ''' </summary>
    Private mblnFullscreen As Boolean = False
    ''' <summary>
    ''' -1 means no index has been seen. Play fires only when the polled index differs from this
    ''' value.
    ''' </summary>
    Private mintLastPlaylistIndex As Integer = -1

    ''' <summary>
    ''' GetHtml turns each item into one JavaScript playlist object. title and description pass
    ''' through JsString, while file and image are placed between double quotes as they are.
    ''' </summary>
    Class clsPlaylistItem
        Public Property file As String = "" 'URL del video
        Public Property title As String = "" 'Titolo del video
        Public Property description As String = "" 'Descrizione del video
        Public Property image As String = "" 'URL dell'immagine centrale da visualizzare prima della riproduzione

        Sub New(ByVal file As String, ByVal title As String, ByVal description As String, ByVal image As String)
            Me.file = file
            Me.title = title
            Me.description = description
            Me.image = image
        End Sub
    End Class

#Region "Proprietà di configurazione"

    ''' <summary>
    ''' Used only when Playlist is empty. If it contains the YouTube host, eAuto resolves to Flash
    ''' and Flash 10.1 or later becomes a requirement.
    ''' </summary>
    <System.ComponentModel.Description("URL del filmato da riprodurre")> _
    <System.ComponentModel.DefaultValue("")> _
    <System.ComponentModel.Category("ECProperties")> _
    Public Property VideoURL As String = ""

    <System.ComponentModel.Description("URL dell'immagine da utilizzare inizialmente come sfondo del player quando il filmato non è ancora in riproduzione")> _
    <System.ComponentModel.DefaultValue("")> _
    <System.ComponentModel.Category("ECProperties")> _
    Public Property InitialImageURL As String = ""

    <System.ComponentModel.Description("Modalità di rendering richiesta per la riproduzione del filmato")> _
    <System.ComponentModel.DefaultValue(0)> _
   <System.ComponentModel.Category("ECProperties")> _
    Public Property RequestedRenderingMode As eRenderingMode = eRenderingMode.eAuto

    ''' <summary>
    ''' When True, GetHtml adds "autostart: true," to the player configuration.
    ''' </summary>
    <System.ComponentModel.Description("Se True la riproduzione del filmato inizia automaticamente dopo l'inizializzazione")> _
    <System.ComponentModel.DefaultValue(False)> _
   <System.ComponentModel.Category("ECProperties")> _
    Public Property Autostart As Boolean = False

    ''' <summary>
    ''' Decides whether Initialize demands a license key, whether GetHtml injects it, and which
    ''' branch SetValvanoLicence takes.
    ''' </summary>
    <System.ComponentModel.Description("Se True la riproduzione del filmato inizia automaticamente dopo l'inizializzazione")> _
    <System.ComponentModel.DefaultValue(0)> _
   <System.ComponentModel.Category("ECProperties")> _
    Public Property PlayerHostingType As ePlayerLibraryHostingType = ePlayerLibraryHostingType.eCluod

    ''' <summary>
    ''' Replaces _PLAYER_URL_ in the page template. If it is empty, Initialize returns
    ''' eNeedPlayerUrl.
    ''' </summary>
    <System.ComponentModel.Description("URL della libreria JW Player")> _
    <System.ComponentModel.DefaultValue("")> _
   <System.ComponentModel.Category("ECProperties")> _
    Public Property PlayerURL As String = ""

    <System.ComponentModel.Description("Codice licenza JW Player, serve solo se hosting type è Self-Hosted")> _
    <System.ComponentModel.DefaultValue("")> _
   <System.ComponentModel.Category("ECProperties")> _
    Public Property PlayerLicenseKey As String = ""

    ''' <summary>
    ''' Becomes the href of the link that replaces _LINK_IE_ in the eNeedIE8, eCantUseHTML5 and
    ''' eTimeout messages.
    ''' </summary>
    <System.ComponentModel.Description("URL per il download dell'ultima versione di Internet Explorer. Serve per la personalizzazione di eventuali messaggi di errore")> _
    <System.ComponentModel.DefaultValue("http://windows.microsoft.com/it-it/internet-explorer/download-ie")> _
   <System.ComponentModel.Category("ECProperties")> _
    Public Property IEDownloadURL As String = "http://windows.microsoft.com/it-it/internet-explorer/download-ie"

    ''' <summary>
    ''' Becomes the href of the link that replaces _LINK_FLASH_ in the eNeedFlash and eTimeout
    ''' messages.
    ''' </summary>
    <System.ComponentModel.Description("URL per il download dell'ultima versione di Flash Player. Serve per la personalizzazione di eventuali messaggi di errore")> _
    <System.ComponentModel.DefaultValue("http://get.adobe.com/flashplayer/")> _
   <System.ComponentModel.Category("ECProperties")> _
    Public Property FlashDownloadURL As String = "http://get.adobe.com/flashplayer/"

    ''' <summary>
    ''' Checked only on timer ticks, so the timeout page appears on the first tick after the limit.
    ''' With 15 and a 250 ms interval, that is at about 15.25 seconds.
    ''' </summary>
    <System.ComponentModel.Description("Time out, in secondi, dopo il quale viene visualizzato un messaggio di errore se l'inizializzazione di JW Player non va a buon fine")> _
    <System.ComponentModel.DefaultValue(15)> _
   <System.ComponentModel.Category("ECProperties")> _
    Public Property InitTimeOut As Integer = 15

    ''' <summary>
    ''' When not empty, it replaces VideoURL in the page configuration. Initialize replaces a
    ''' Nothing value with an empty list.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property Playlist As New List(Of clsPlaylistItem)

    ''' <summary>
    ''' Written into the listbar object, inside double quotes, only when Playlist has items.
    ''' </summary>
    <System.ComponentModel.Description("Da documentazione JW Player: Position of the listbar relative to the video display. Can be bottom (below the display), none (no bar; the default) or right (to the right of the display).")> _
    <System.ComponentModel.DefaultValue("none")> _
   <System.ComponentModel.Category("ECProperties")> _
    Public Property ListbarPosition As String = "none"

    ''' <summary>
    ''' Written as a bare number into the listbar object, only when Playlist has items.
    ''' </summary>
    <System.ComponentModel.Description("Da documentazione JW Player: Width (if position is right) or height (if position is bottom) of the listbar. This is basically the amount of pixels the bar ""steals"" from the video window. Is 180 by default.")> _
    <System.ComponentModel.DefaultValue(180)> _
   <System.ComponentModel.Category("ECProperties")> _
    Public Property ListbarSize As Integer = 180

    ''' <summary>
    ''' Written into the listbar object, inside double quotes, only when Playlist has items.
    ''' </summary>
    <System.ComponentModel.Description("Da documentazione JW Player: Layout of the playlist items in the listbar. Can be basic (only title) or extended (image, title and description). The default is extended.")> _
    <System.ComponentModel.DefaultValue("extended")> _
   <System.ComponentModel.Category("ECProperties")> _
    Public Property ListbarLayout As String = "extended"

#End Region

#Region "Proprietà di sola lettura"

    ''' <summary>
    ''' Nothing before the first Initialize. Initialize creates the browser before running its
    ''' checks, so the checks can read this value.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property BrowserVersion As Version
        Get
            If mobjBrowser IsNot Nothing Then
                Return mobjBrowser.Version
            Else
                Return Nothing
            End If
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property FlashVersion As Version
        Get
            Return GetFlashVersion()
        End Get
    End Property

#End Region

#Region "Metodi pubblici"

    ''' <summary>
    ''' Overwrites PlayerURL, and for eSelf also PlayerLicenseKey, based on PlayerHostingType at the
    ''' time of the call. Set the hosting type first and call this before Initialize.
    ''' </summary>
    Public Sub SetValvanoLicence()
        Select Case PlayerHostingType

            Case ePlayerLibraryHostingType.eCluod
                PlayerURL = "http://jwpsrv.com/library/YOUR_LIBRARY_ID.js"

            Case ePlayerLibraryHostingType.eSelf
                PlayerURL = "https://www.vendor.example/themes/site2014/js/jwplayer/jwplayer.js"
                PlayerLicenseKey = "YOUR_JWPLAYER_LICENSE_KEY"

        End Select
    End Sub

    ''' <summary>
    ''' Asks the page's getReady function. CBool turns a Nothing result into False, so a page that
    ''' has not loaded yet reads as not ready.
    ''' </summary>
    Public Function IsReady() As Boolean
        Dim blnRes As Boolean = False
        If mobjBrowser IsNot Nothing Then
            If mobjBrowser.Document IsNot Nothing Then
                blnRes = CBool(mobjBrowser.Document.InvokeScript("getReady"))
            End If
        End If
        Return blnRes
    End Function

    ''' <summary>
    ''' Maps the page's getRenderingMode answer case-insensitively: "flash" or "html5". Any other
    ''' answer, a non-string or a missing document gives eNone.
    ''' </summary>
    Public Function GetActualRenderingMode() As eRenderingMode
        Dim objRes As eRenderingMode = eRenderingMode.eNone
        If mobjBrowser IsNot Nothing Then
            If mobjBrowser.Document IsNot Nothing Then
                Dim objInvokeRes As Object = mobjBrowser.Document.InvokeScript("getRenderingMode")
                If objInvokeRes IsNot Nothing AndAlso TypeOf objInvokeRes Is String Then
                    Select Case CStr(objInvokeRes).ToLower
                        Case "flash" : objRes = eRenderingMode.eFlash
                        Case "html5" : objRes = eRenderingMode.eHTML5
                    End Select
                End If
            End If
        End If
        Return objRes
    End Function

    ''' <summary>
    ''' Returns the page's getState string as is, or "" when there is no document or no string comes
    ''' back.
    ''' </summary>
    Public Function GetState() As String
        Dim strRes As String = ""
        If mobjBrowser IsNot Nothing Then
            If mobjBrowser.Document IsNot Nothing Then
                Dim objInvokeRes As Object = mobjBrowser.Document.InvokeScript("getState")
                If objInvokeRes IsNot Nothing AndAlso TypeOf objInvokeRes Is String Then
                    strRes = CStr(objInvokeRes)
                End If
            End If
        End If
        Return strRes
    End Function

    ''' <summary>
    ''' Defaults to -1. A result that CInt cannot convert is swallowed and also gives -1.
    ''' </summary>
    Public Function GetPlayIndex() As Integer
        Dim intRes As Integer = -1
        If mobjBrowser IsNot Nothing Then
            If mobjBrowser.Document IsNot Nothing Then
                Dim objInvokeRes As Object = mobjBrowser.Document.InvokeScript("getPlayIndex")
                If objInvokeRes IsNot Nothing Then
                    Try
                        intRes = CInt(objInvokeRes)
                    Catch ex As Exception

                    End Try
                End If
            End If
        End If
        Return intRes
    End Function

    ''' <summary>
    ''' Returns "" when there is no error, and that empty string is what the timer takes as no
    ''' error.
    ''' </summary>
    Public Function GetPlayError() As String
        Dim strRes As String = ""
        If mobjBrowser IsNot Nothing Then
            If mobjBrowser.Document IsNot Nothing Then
                Dim objInvokeRes As Object = mobjBrowser.Document.InvokeScript("getPlayError")
                If objInvokeRes IsNot Nothing AndAlso TypeOf objInvokeRes Is String Then
                    strRes = CStr(objInvokeRes)
                End If
            End If
        End If
        Return strRes
    End Function

    ''' <summary>
    ''' Only an actual Boolean from the page counts. Any other type reads as not fullscreen.
    ''' </summary>
    Public Function GetFullscreen() As Boolean
        Dim blnRes As Boolean = False
        If mobjBrowser IsNot Nothing Then
            If mobjBrowser.Document IsNot Nothing Then
                Dim objInvokeRes As Object = mobjBrowser.Document.InvokeScript("getFullscreen")
                If objInvokeRes IsNot Nothing AndAlso TypeOf objInvokeRes Is Boolean Then
                    blnRes = CBool(objInvokeRes)
                End If
            End If
        End If
        Return blnRes
    End Function

    Public Function GetLastError() As Exception
        Return mobjLastError
    End Function


    ''' <summary>
    ''' Order matters. It first tears down any earlier browser and timer and resets the flags. It
    ''' then creates the browser, so BrowserVersion is available to the checks. Last, it loads
    ''' either the player page or an error page. eOK only means the player page was loaded;
    ''' readiness is detected later by the timer or ends in the timeout page.
    ''' </summary>
    Public Function Initialize() As eInitError
        Dim objRes As eInitError = eInitError.eOK

        'Effettua il reset della struttura, nel caso l'utente richieda una seconda tentativo di inizializzazione dopo il presentarsi di problemi o condizioni uscite di limite
        Terminate()

        'Annulla tutti i flag
        mblnReady = False
        meActualRenderingMode = eRenderingMode.eNone
        mblnFullscreen = False
        ' Removes only the first cached player SWF found under the Internet cache folder.
        ClearCache()  'Questa operazione elimina la cache dell'SWF (se presente) e previene così problemi di inizializzazione a vuoto

        'Istanzia l'oggetto browser
        mobjBrowser = New WebBrowser
        ' Scroll bars and the context menu are off, and script errors are suppressed so the page's
        ' script failures do not open dialogs.
        mobjBrowser.AllowNavigation = False
        mobjBrowser.Margin = New System.Windows.Forms.Padding(0)
        mobjBrowser.Dock = DockStyle.Fill
        mobjBrowser.ScrollBarsEnabled = False
        mobjBrowser.IsWebBrowserContextMenuEnabled = False
        mobjBrowser.ScriptErrorsSuppressed = True
        ' Adding the browser to Controls is what lets Dock Fill make it cover this control.
        Me.Controls.Add(mobjBrowser)

        If Playlist Is Nothing Then Playlist = New List(Of clsPlaylistItem)

        'Eventuali verifiche preliminari
        Dim blnIsYouTube As Boolean = VideoURL.ToLower.Contains("www.youtube.com")
        ' Any exception thrown by the checks below becomes eGeneric, and the exception is kept in
        ' mobjLastError.
        Try
            ' The first failing check wins. For example, IE 8 with Flash 10.0 gives eNeedFlash. IE
            ' 8 with Flash 11 and a requested eHTML5 gives eCantUseHTML5.
            If VideoURL.Length = 0 AndAlso Playlist.Count = 0 Then
                objRes = eInitError.eNeedVideoUrl
            ElseIf PlayerURL.Length = 0 Then
                objRes = eInitError.eNeedPlayerUrl
            ElseIf PlayerHostingType = ePlayerLibraryHostingType.eSelf AndAlso PlayerLicenseKey.Length = 0 Then
                objRes = eInitError.eNeedLicenseKey
                'Verifica la presenza delle condizioni minime
                'NOTE: Internet Explorer fino alla versione 11 non supporta la gestione delle pagine di riferimento via AppCache
                '      (cioè la funzionalità che permette il caricamento delle risorse dalla cache del browser, anziché dalla rete; difatti, quando si prova a navigare offline verso una pagina che
                '      è stata precedentemente caricata dalla rete, il browser propone una pagina che invita a ricollegarsi a Internet). Questo significa che i filmati restano in cache solo se
                '      vengono recuperati da Internet Explorer 9 (o superiore) inizializzato sul modello Metro-Style (cioè tutte le versioni tranne quella da Desktop classico), però questo 
                '      modello è incompatibiile con l'hosting dei controlli (quindi non l'ho forzato qui, anche se sarebbe possibile agendo sul Manifest dell'applicazione):
                '      SEE http://blogs.msdn.com/b/ie/archive/2011/02/22/appcache-no-longer-supported-by-internet-explorer.aspx
            ElseIf BrowserVersion.Major < 8 Then
                ' IE 7 or earlier fails before any Flash check is made.
                objRes = eInitError.eNeedIE8
            ElseIf (BrowserVersion.Major < 9 OrElse blnIsYouTube) AndAlso (FlashVersion.Major < 10 OrElse (FlashVersion.Major = 10 AndAlso FlashVersion.Minor < 1)) Then
                'Ricordo che se si utilizzano i filmati con URL di YouTube occorre sempre avere Flash 10.1 o superiore
                objRes = eInitError.eNeedFlash
            ElseIf BrowserVersion.Major < 9 AndAlso RequestedRenderingMode = eRenderingMode.eHTML5 Then
                ' Reached only with IE 8 or later and enough Flash for any case that needs it. IE
                ' 8 cannot host the HTML5 player even when Flash is fine.
                objRes = eInitError.eCantUseHTML5
            ElseIf RequestedRenderingMode = eRenderingMode.eFlash Then
                ' Flash must be 10.1 or later. For example, 10.0.45 fails, 10.1.0 passes and 9.x
                ' fails. This is the same test as the IE 8 and YouTube branch above.
                If FlashVersion.Major < 10 OrElse (FlashVersion.Major = 10 AndAlso FlashVersion.Minor < 1) Then
                    objRes = eInitError.eNeedFlash
                End If
            End If
        Catch ex As Exception
            mobjLastError = ex
            objRes = eInitError.eGeneric
        End Try

        If objRes = eInitError.eOK Then
            'In questo punto si è sicuri che esistono le condizioni per l'inizializzazione, quindi non resta che cominciare
            Dim enRenderingMode As eRenderingMode
            ' eAuto picks HTML5 only for IE 9 or later with a non-YouTube URL. For example, IE 11
            ' with a YouTube URL gets Flash.
            If RequestedRenderingMode = eRenderingMode.eAuto Then
                If BrowserVersion.Major >= 9 AndAlso Not blnIsYouTube Then
                    enRenderingMode = eRenderingMode.eHTML5
                Else
                    enRenderingMode = eRenderingMode.eFlash
                End If
            Else
                enRenderingMode = RequestedRenderingMode
            End If
            ' The page loads asynchronously, which is why readiness is polled by the timer rather
            ' than checked here.
            mobjBrowser.DocumentText = GetHtml(enRenderingMode)
        Else
            ' No timer is started on this path, so an error page raises no events and never times
            ' out.
            mobjBrowser.DocumentText = GetHtmlError(objRes)
        End If

        If objRes = eInitError.eOK Then
            'Impostala gestione del Timer per intercettare gli eventi del player
            mdtInitStart = Now
            mobjEventsTimer = New Timer
            ' Every 250 ms, which also sets the resolution of the InitTimeOut check.
            mobjEventsTimer.Interval = 250
            mobjEventsTimer.Enabled = True
        End If

        Return objRes
    End Function

    ''' <summary>
    ''' Removes and disposes the browser and stops and disposes the timer. It leaves the flags
    ''' alone, since Initialize resets them. The IsDisposed check makes repeated calls harmless, and
    ''' any exception is swallowed.
    ''' </summary>
    Public Sub Terminate()
        Try
            If mobjBrowser IsNot Nothing AndAlso Not mobjBrowser.IsDisposed Then
                If Me.Controls.Contains(mobjBrowser) Then Me.Controls.Remove(mobjBrowser)
                mobjBrowser.Dispose()
            End If
            If mobjEventsTimer IsNot Nothing Then
                mobjEventsTimer.Enabled = False
                mobjEventsTimer.Dispose()
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Metodi privati"

    Private Function GetFlashVersion() As Version
        'Controllo della versione di Flash
        'Il web setup verifica Flash in base al controllo di alcune chiavi di registro
        'NOTE codice di test su http://www.codeproject.com/KB/aspnet/checkflashversion.aspx
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim strVersion As String
        Dim objRes As Version = Nothing
        Try
            regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Macromedia\FlashPlayerActiveX")
            If regKey IsNot Nothing Then
                Dim objVersion As Object = regKey.GetValue("Version")
                If objVersion IsNot Nothing Then
                    strVersion = objVersion.ToString
                    If strVersion.Length > 0 Then
                        'La stringa della versione ha il seguente formato: 10,1,85,3 oppure 10.1.85.3 che significa 10.1.85.3
                        strVersion = strVersion.Replace(","c, "."c)
                        ' Split always returns at least one element, so for a non-empty string the
                        ' Length check below holds.
                        Dim strVerPar() As String = strVersion.Split(CChar("."))
                        If strVerPar.Length > 0 Then
                            ' Declares four elements, indexes 0 to 3, each starting at zero. A
                            ' part that fails to parse therefore stays 0.
                            Dim intVerPar(3) As Integer
                            intVerPar.Initialize()
                            Integer.TryParse(strVerPar(0), intVerPar(0))
                            If strVerPar.Length > 1 Then Integer.TryParse(strVerPar(1), intVerPar(1))
                            If strVerPar.Length > 2 Then Integer.TryParse(strVerPar(2), intVerPar(2))
                            If strVerPar.Length > 3 Then Integer.TryParse(strVerPar(3), intVerPar(3))
                            ' The Version constructor throws on a negative part such as "-1". The
                            ' catch then leaves objRes Nothing, which yields 0.0.0.0.
                            objRes = New Version(intVerPar(0), intVerPar(1), intVerPar(2), intVerPar(3))
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
        If objRes Is Nothing Then objRes = New Version(0, 0, 0, 0)

        Return objRes
    End Function

    ''' <summary>
    ''' Picks the resource message for the error and turns the link placeholders into anchors with
    ''' the download URLs. It then wraps the message in the CantPlay template with the title and the
    ''' IE and Flash version lines. Both callers create mobjBrowser first, so BrowserVersion is set
    ''' here.
    ''' </summary>
    Private Function GetHtmlError(ByVal veError As eInitError) As String
        Dim strRes As String = ""

        Select Case veError
            Case eInitError.eNeedVideoUrl : strRes = My.Resources.strJWPlayerError01
            Case eInitError.eNeedPlayerUrl : strRes = My.Resources.strJWPlayerError02
            Case eInitError.eNeedLicenseKey : strRes = My.Resources.strJWPlayerError03
            Case eInitError.eNeedIE8 : strRes = My.Resources.strJWPlayerError04.Replace("_LINK_IE_", String.Format("<a href=""{0}"" target=""_blank"">{1}</a>", IEDownloadURL, My.Resources.strLink))
            Case eInitError.eNeedFlash : strRes = My.Resources.strJWPlayerError05.Replace("_LINK_FLASH_", String.Format("<a href=""{0}"" target=""_blank"">{1}</a>", FlashDownloadURL, My.Resources.strLink))
            Case eInitError.eCantUseHTML5 : strRes = My.Resources.strJWPlayerError06.Replace("_LINK_IE_", String.Format("<a href=""{0}"" target=""_blank"">{1}</a>", IEDownloadURL, My.Resources.strLink))
            ' The timeout message gets both the IE link and the Flash link.
            Case eInitError.eTimeout : strRes = My.Resources.strJWPlayerError07.Replace("_LINK_IE_", String.Format("<a href=""{0}"" target=""_blank"">{1}</a>", IEDownloadURL, My.Resources.strLink)).Replace("_LINK_FLASH_", String.Format("<a href=""{0}"" target=""_blank"">{1}</a>", FlashDownloadURL, My.Resources.strLink))
            ' Prefers the caught exception's message and falls back to a generic resource text.
            Case eInitError.eGeneric
                If mobjLastError IsNot Nothing Then
                    strRes = mobjLastError.Message
                Else
                    strRes = My.Resources.strJWPlayerError08
                End If
        End Select

        Return My.Resources.CantPlay.Replace("_ERROR_MESSAGE_", strRes).Replace("_ERROR_TITLE_", My.Resources.strJWPlayerError09).Replace("_IE_VERSION_", My.Resources.strJWPlayerError10 & ": " & BrowserVersion.ToString).Replace("_FLASH_VERSION_", My.Resources.strJWPlayerError11 & ": " & FlashVersion.ToString)
    End Function

    ''' <summary>
    ''' Fills the mode's page template. Each optional fragment ends with a comma so it fits into the
    ''' player's configuration object, and a fragment is left empty when it is not needed. Modes
    ''' other than HTML5 and Flash leave the template empty.
    ''' </summary>
    Private Function GetHtml(ByVal veRenderingMode As eRenderingMode) As String
        Dim strRes As String = ""

        If veRenderingMode = eRenderingMode.eHTML5 Then
            strRes = My.Resources.JWPlayerHtml5
        ElseIf veRenderingMode = eRenderingMode.eFlash Then
            strRes = My.Resources.JWPlayerFlash
        End If

        'Verifica la necessità di integrare nel codice della pagina la licenza del player
        Dim strLicense As String = ""
        If PlayerHostingType = ePlayerLibraryHostingType.eSelf Then
            ' The key goes in its own script tag, which replaces _LICENSE_KEY_.
            strLicense = String.Format("<script>jwplayer.key=""{0}"";</script>", PlayerLicenseKey)
        End If

        'Verifica la necessità dell'autoplay
        Dim strAutostart As String = ""
        If Autostart Then strAutostart = "autostart: true,"

        'Verifica la necessità di impostare l'immagine iniziale
        Dim strImageUrl As String = ""
        If InitialImageURL.Length > 0 Then strImageUrl = String.Format("image: ""{0}"",", InitialImageURL)

        Dim strPlaylist As String = ""
        Dim strFile As String = ""
        ' A non-empty Playlist takes precedence. strFile then stays empty, so VideoURL is ignored
        ' even when it is set.
        If Playlist.Count > 0 Then
            strPlaylist = "playlist: ["
            For Each itm As clsPlaylistItem In Playlist
                ' Each item gets a single-source array. For example, a title Say "Hi" becomes
                ' title: "Say \"Hi\"".
                strPlaylist &= String.Format("{{sources: [{{file: ""{0}""}}], title: ""{1}"", description: ""{2}"", image: ""{3}""}},", itm.file, JsString(itm.title), JsString(itm.description), itm.image)
            Next
            ' TrimEnd drops the comma after the last item before the array is closed. Two items
            ' give "playlist: [{...},{...}], listbar: {position: "none", size: 180, layout:
            ' "extended"},".
            strPlaylist = strPlaylist.TrimEnd(","c) & String.Format("], listbar: {{position: ""{0}"", size: {1}, layout: ""{2}""}},", ListbarPosition, ListbarSize, ListbarLayout)
        Else
            If VideoURL.Length > 0 Then strFile = String.Format("file: ""{0}"",", VideoURL)
        End If

        ' Each placeholder is replaced wherever the template puts it. An empty fragment simply
        ' removes the placeholder.
        Return strRes.Replace("_VIDEO_URL_", strFile).Replace("_PLAYLIST_", strPlaylist).Replace("_AUTOSTART_", strAutostart).Replace("_PLAYER_URL_", PlayerURL).Replace("_LICENSE_KEY_", strLicense).Replace("_IMAGE_URL_", strImageUrl)
    End Function

    'Rende il testo utilizzabile all'interno di una stringa JavaScript tra doppi apici
    Private Shared Function JsString(ByVal vstrText As String) As String
        ' Backslashes are doubled first so the backslashes added by later replacements are not
        ' doubled again. For example, a\b"c becomes a\\b\"c. CR and LF become \r and \n, which
        ' keeps the literal on one line.
        Return vstrText.Replace("\", "\\").Replace("""", "\""").Replace(vbCr, "\r").Replace(vbLf, "\n")
    End Function

    ''' <summary>
    ''' Runs in two phases. Before ready, it checks the timeout and polls IsReady. After ready, it
    ''' latches the rendering mode and polls fullscreen, play index and errors.
    ''' </summary>
    Private Sub mobjTimer_Tick(sender As Object, e As EventArgs) Handles mobjEventsTimer.Tick
        If mblnReady Then
            'Il player è già inizializzato e pertanto qui è possibile impostare la gestione degli eventi
            If meActualRenderingMode = eRenderingMode.eNone Then meActualRenderingMode = GetActualRenderingMode()

            ' Fullscreen is polled only in HTML5 mode. In Flash mode Fullscreen is never raised.
            If meActualRenderingMode = eRenderingMode.eHTML5 Then
                'Qui gli unici eventi che possono presentarsi sono quelli di fullscreen
                Dim blnIsFull As Boolean = GetFullscreen()
                If blnIsFull AndAlso Not mblnFullscreen Then
                    'Da non fullscreen a fullscreen
                    mblnFullscreen = blnIsFull
                    RaiseEvent Fullscreen(True)
                ElseIf Not blnIsFull AndAlso mblnFullscreen Then
                    'Da fullscreen a non fullscreen
                    mblnFullscreen = blnIsFull
                    RaiseEvent Fullscreen(False)
                End If
            End If

            'Verifica se si è iniziata la riproduzione di un video
            Dim intPlayIndex As Integer = GetPlayIndex()
            ' For polled values -1, 0, 0, 1, Play is raised for 0 and then for 1. A return to -1
            ' updates the value silently, so replaying index 0 afterwards raises Play again.
            If intPlayIndex <> mintLastPlaylistIndex Then
                mintLastPlaylistIndex = intPlayIndex
                If intPlayIndex > -1 Then
                    RaiseEvent Play(intPlayIndex)
                End If
            End If

            'Verifica se è sopraggiunto un errore di caricamento
            Dim strError As String = GetPlayError()
            ' Nothing records that an error was already reported, so the same error is raised
            ' again every 250 ms while the page reports it.
            If strError.Length > 0 Then
                RaiseEvent PlayError(strError)
            End If
        Else
            'Verifica il time-out
            If (Now - mdtInitStart).TotalSeconds > InitTimeOut Then
                ' The timer is disabled before TimeOut, and Terminate inside TimeOut then disposes
                ' it. From here only a new Initialize restarts the player.
                mobjEventsTimer.Enabled = False
                TimeOut()
            Else
                ' Once True, this branch is never reached again.
                mblnReady = IsReady()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Disposes the current browser and timer and shows the timeout page in a new browser without
    ''' starting a timer. Calling Initialize again replaces this browser.
    ''' </summary>
    Private Sub TimeOut()
        Terminate()
        mobjBrowser = New WebBrowser
        mobjBrowser.AllowNavigation = False
        mobjBrowser.Dock = DockStyle.Fill
        mobjBrowser.ScrollBarsEnabled = False
        mobjBrowser.IsWebBrowserContextMenuEnabled = False
        Me.Controls.Add(mobjBrowser)

        mobjBrowser.DocumentText = GetHtmlError(eInitError.eTimeout)
    End Sub

    Private Sub ClearCache()
        ClearCache(True)
    End Sub

    ''' <summary>
    ''' The search starts at the user's Internet cache folder.
    ''' </summary>
    Private Function ClearCache(ByVal vblnStopAtFirst As Boolean) As Boolean
        'Cerca e rimuove ricorsivamente tutti i file in cache di JW Player in versione Flash.
        'Questo serve per evitare problemi in fase di inizializzazione
        Return ClearCache(System.Environment.GetFolderPath(System.Environment.SpecialFolder.InternetCache), vblnStopAtFirst)
    End Function

    ''' <summary>
    ''' Depth-first. It deletes the matching files in this folder, either only the first or all of
    ''' them, then recurses into the subfolders. With vblnStopAtFirst it returns True as soon as one
    ''' file is deleted anywhere below. In delete-all mode it always returns False after the full
    ''' walk. An exception ends the scan of that folder only, and the parent goes on with its next
    ''' subfolder.
    ''' </summary>
    Private Function ClearCache(ByVal strFolder As String, ByVal vblnStopAtFirst As Boolean) As Boolean
        Try
            If System.IO.Directory.Exists(strFolder) Then
                Dim astrFiles() As String = System.IO.Directory.GetFiles(strFolder, "jwplayer.flash*.swf")
                If astrFiles.Length > 0 Then
                    If vblnStopAtFirst Then
                        System.IO.File.Delete(astrFiles(0))
                        Return True
                    Else
                        For Each strFile As String In astrFiles
                            System.IO.File.Delete(strFile)
                        Next
                    End If
                End If
                For Each strFold As String In System.IO.Directory.GetDirectories(strFolder)
                    ' Returns early only when the subfolder deleted a file and the stop-at-first
                    ' mode is on.
                    If Me.ClearCache(strFold, vblnStopAtFirst) Then If vblnStopAtFirst Then Return True
                Next
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function

#End Region

End Class
