Imports System.Net
Imports System.IO
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports System.Globalization
Imports System.Drawing.Imaging

''' <summary>
''' Controllo per la gestione di mappe web
''' </summary>
Public Class UecMaps
#Region "Classi di supporto"

    ''' <summary>
    ''' Provider delle mappe
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum eMapProvider
        eNone = -1
        eGoogle = 0
    End Enum
    ''' <summary>
    ''' Formato immagine
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum eMapImageFormat
        ePNG8 = 0
        ePNG32 = 1
        eJPEG = 2
    End Enum
    ''' <summary>
    ''' Stato interno del controllo
    ''' </summary>
    ''' <remarks></remarks>
    Private Enum eStatus
        ''' <summary>
        ''' The values are ordered so that status checks can use &gt;= and &lt;. Each stage implies
        ''' the ones before it. Any new state must keep that order.
        ''' </summary>
        e0None = -1
        e1HTMLloaded = 0
        e2APIloaded = 1
        e3MAPloaded = 2
    End Enum

    ''' <summary>
    ''' Tipo della mappa
    ''' </summary>
    ''' <remarks></remarks>
    <FlagsAttribute()> _
    Public Enum eMapType
        eRoadmap = 1
        eTerrain = 2
        eSatellite = 4
        eHybrid = 8
        eAll = &HF
    End Enum

    ''' <summary>
    ''' Posizione dei controlli della mappa
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum eControlPosition
        HIDDEN = -1
        TOP_CENTER = 1
        TOP_LEFT
        TOP_RIGHT
        LEFT_TOP
        RIGHT_TOP
        LEFT_CENTER
        RIGHT_CENTER
        LEFT_BOTTOM
        RIGHT_BOTTOM
        BOTTOM_CENTER
        BOTTOM_LEFT
        BOTTOM_RIGHT
    End Enum

#End Region

#Region "Eventi esposti"

#Region "Eventi relativi alla visualizzazione della mappa"

    ''' <summary>
    ''' Evento generato quando lo zoom è cambiato
    ''' </summary>
    ''' <remarks></remarks>
    Public Event MapZoom_changed()

    ''' <summary>
    ''' Evento generato quando le coordinate del centro della mappa sono cambiate
    ''' </summary>
    ''' <remarks></remarks>
    Public Event MapCenter_changed()

#End Region

#Region "Eventi web"
    ''' <summary>
    ''' Evento generato quando le API delle mappe sono caricate
    ''' In questo modo è possibile lanciare la geolocalizzazione di un indirizzo
    ''' </summary>
    ''' <remarks></remarks>
    Public Event MapAPILoaded()

    ''' <summary>
    ''' Evento generato quando le API delle mappe non sono caricabili
    ''' </summary>
    ''' <remarks></remarks>
    Public Event MapAPIauthFailure()

    ''' <summary>
    ''' Evento generato quando la mappa è caricata 
    ''' </summary>
    ''' <remarks></remarks>
    Public Event MapLoaded()

    ''' <summary>
    ''' Evento generato quando si clicca sulla mappa
    ''' </summary>
    ''' <param name="vCoord"></param>
    ''' <remarks></remarks>
    Public Event MapClick(ByVal vCoord As Coordinate)

    ''' <summary>
    ''' Evento generato quando il completamento del download di una immagine statica di mappa
    ''' </summary>
    ''' <param name="vMapData"></param>
    ''' <remarks></remarks>
    Public Event StaticMapComplete(ByVal vMapData As StaticMapData)

    ''' <summary>
    ''' Evento generato in caso di errore nel download di una immagine statica
    ''' </summary>
    ''' <param name="vMapData"></param>
    ''' <param name="vstrErrorMsg"></param>
    ''' <remarks></remarks>
    Public Event StaticMapError(ByVal vMapData As StaticMapData, ByVal vstrErrorMsg As String)

    ''' <summary>
    ''' Evento generato al completamento della geolocalizzazione
    ''' </summary>
    ''' <param name="vCoord"></param>
    ''' <remarks></remarks>
    Public Event Geocoding(ByVal vCoord As Coordinate)

    ''' <summary>
    ''' Evento generato in caso di errore nella geolocalizzazione
    ''' </summary>
    ''' <param name="vstrMessage"></param>
    ''' <remarks></remarks>
    Public Event GeocodingError(ByVal vstrMessage As String)

    ''' <summary>
    ''' Evento generato quando il componente web tenta di aprire una url
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Event OpenExternalLink(ByVal e As CancelEventArgs)

    ''' <summary>
    ''' Evento generato alla variazione della connettività di rete
    ''' </summary>
    ''' <remarks></remarks>
    Public Event NetworkAvailabilityChanged()

#End Region

#End Region

#Region "Variabili private"
    ''' <summary>
    ''' Numero di decimali delle coordinate
    ''' </summary>
    ''' <remarks></remarks>
    Private Const COORD_DEC As Integer = 6

    ''' <summary>
    ''' Indica se all'interno del controllo è presente una rete attiva
    ''' </summary>
    ''' <remarks></remarks>
    Private mIsNetworkAvailable As Boolean = True

    ''' <summary>
    ''' Dati di accesso al provider delle mappe
    ''' </summary>
    ''' <remarks></remarks>
    Private mAuthData As New MapsAuthData(eMapProvider.eNone, "", "")

    ''' <summary>
    ''' Stato controllo
    ''' </summary>
    ''' <remarks></remarks>
    Private mStatus As eStatus = eStatus.e0None

    ''' <summary>
    ''' Indica se la posizione deve essere a seguito di geolocalizzazione
    ''' </summary>
    ''' <remarks></remarks>
    Private mWaitingGeocodeToLoad As Boolean = False
#End Region

#Region "Proprietà da parametrizzare"
    ''' <summary>
    ''' Indirizzo di partenza
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MapStartAddress As String = ""

    ''' <summary>
    ''' Coordinate di partenza
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MapStartCoord As Coordinate = Coordinate.Empty

    ''' <summary>
    ''' Livello iniziale di zoom
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MapStartZoom As Integer = 1

    ''' <summary>
    ''' Livello minimo di zoom
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MapMinZoom As Integer = 1

    ''' <summary>
    ''' Livello di zoom impostato durante la chiamata agli eventi di 
    ''' geolocalizzazione. Proseguendo poi normalmente con la mappa
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MapGotoZoom As Integer = -1

    ''' <summary>
    ''' Tipo della mappa di partenza
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MapType As eMapType = eMapType.eSatellite

    ''' <summary>
    ''' Elementi del controllo tipo mappa da visualizzare
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MapTypeControlItems As eMapType = eMapType.eSatellite Or eMapType.eHybrid

    ''' <summary>
    ''' Posizione del controllo del tipo della mappa
    ''' Se impostata su nessuno non viene visualizzato
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MapTypeControlPos As eControlPosition = eControlPosition.TOP_RIGHT

    ''' <summary>
    ''' Posizione del controllo dello zoom
    ''' Se impostato a nessuno non viene mostrato
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MapZoomControlPos As eControlPosition = eControlPosition.TOP_RIGHT

    ''' <summary>
    ''' Indica se deve essere mostrata la crosshair al centro della mappa
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MapShowCrossHair As Boolean = True

    ''' <summary>
    ''' Carica la mappa automaticamente se è avvenuto il caricamento delle api
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MapAutoLoad As Boolean = True

#End Region

#Region "Proprietà readonly"
    ''' <summary>
    ''' Restituisce il provider attuale della mappa
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MapProvider As eMapProvider
        Get
            Return mAuthData.Provider
        End Get
    End Property

    ''' <summary>
    ''' Indica se le API della mappa sono caricate nel componente
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public ReadOnly Property MapApiIsLoaded As Boolean
        Get
            Return (mStatus >= eStatus.e2APIloaded)
        End Get
    End Property

    ''' <summary>
    ''' Indica se la mappa è caricata
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public ReadOnly Property MapIsLoaded As Boolean
        Get
            Return (mStatus >= eStatus.e3MAPloaded)
        End Get
    End Property

    ''' <summary>
    ''' Coordinate del centro della mappa attuale
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public ReadOnly Property MapCenter As UecMaps.Coordinate
        Get
            If Not MapIsLoaded Then
                Return Coordinate.Empty
            Else
                ' Rounded to COORD_DEC decimals, the same precision used when coordinates are
                ' written into URLs.
                Return New Coordinate(Math.Round(CDbl(WebB.Document.InvokeScript("CenterLat")), COORD_DEC), _
                                      Math.Round(CDbl(WebB.Document.InvokeScript("CenterLong")), COORD_DEC))
            End If
        End Get
    End Property

    ''' <summary>
    ''' Coordinate del rettangolo che racchiude l'area visualizzata
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public ReadOnly Property MapBounds As CoordBounds
        Get
            If Not MapIsLoaded Then
                Return UecMaps.CoordBounds.Empty
            Else
                ' The script returns four values separated by "|": NE latitude, NE longitude, SO
                ' latitude, SO longitude. Fewer than four parts yields an empty bound.
                Dim strC() As String = CStr(WebB.Document.InvokeScript("MapBounds")).Split("|"c)
                If strC.Length >= 4 Then
                    Return New CoordBounds(strC(0), strC(1), strC(2), strC(3))
                End If
                Return UecMaps.CoordBounds.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' Valore di zoom attuale
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public Property MapZoom As Integer
        Get
            If Not MapIsLoaded Then
                ' Reads 0 before the map is loaded. Setting the zoom at that point is ignored.
                Return 0
            Else
                Return CInt(WebB.Document.InvokeScript("Zoom"))
            End If
        End Get
        Set(ByVal value As Integer)
            If MapIsLoaded Then
                WebB.Document.InvokeScript("SetZoom", {value})
            End If
        End Set
    End Property

    ''' <summary>
    ''' Numero di metri in un pixel nella mappa attuale
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public ReadOnly Property MapMetersPixel As Double
        Get
            If Not MapIsLoaded Then
                Return 0
            Else
                ' Uses scale 1, because the interactive map is measured in CSS pixels.
                Return CalcMetersPixel(mAuthData.Provider, MapZoom, MapCenter.Latitude, 1)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Restituisce l'ultimo errore segnalato dalle API delle mappe
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public ReadOnly Property LastError As String
        Get
            ' e0None is the only negative state, so before any page is loaded this returns ""
            ' without calling the script.
            If mStatus < 0 Then
                Return ""
            Else
                Return CStr(WebB.Document.InvokeScript("LastError"))
            End If
        End Get
    End Property

    Private mMapAPIauthFail As Boolean = False
    ''' <summary>
    ''' Se True indica che le API delle mappe non sono state caricate per fallimento di autenticazione
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public ReadOnly Property MapAPIauthFail As Boolean
        Get
            Return mMapAPIauthFail
        End Get
    End Property
#End Region

#Region "Metodi esposti"

    ''' <summary>
    ''' Geolocalizza un indirizzo sulla mappa attualmente y visualizzta
    ''' </summary>
    ''' <param name="vstrAddress"></param>
    ''' <remarks></remarks>
    Public Sub MapGeoGoto(ByVal vstrAddress As String)
        If MapIsLoaded Then
            WebB.Document.InvokeScript("GeoGoto", {vstrAddress})
        ElseIf MapApiIsLoaded Then
            ' The map is not loaded yet, so the geocode result is used to load the map at that
            ' address instead of raising Geocoding. With neither the map nor the API loaded, the
            ' call does nothing.
            mWaitingGeocodeToLoad = True
            WebB.Document.InvokeScript("GeocodeAddress", {vstrAddress})
        End If
    End Sub

    ''' <summary>
    ''' Imposta le coordinate del centro della mappa
    ''' </summary>
    ''' <param name="vCoord"></param>
    ''' <remarks></remarks>
    Public Sub MapGoTo(ByVal vCoord As Coordinate)
        If MapIsLoaded Then
            WebB.Document.InvokeScript("SetCenter", {vCoord.Latitude, vCoord.Longitude})
        ElseIf MapApiIsLoaded Then
            ' Before the map exists, the coordinate becomes the start position and the map is
            ' loaded there. This happens only once the API has loaded.
            MapStartCoord = vCoord
            MapLoad()
        End If
    End Sub

    ''' <summary>
    ''' Geocodifica un indirizzo 
    ''' Al termine generrà l'evento Geocoding o GeocodingError
    ''' Questo metotod viene utilizzato quando la mappa non è caricata
    ''' <br />Questo metodo può essere chiamato solo dopo che l'evento APILoaded è generato
    ''' </summary>
    ''' <param name="vstrAddress"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function BeginGeocodeAddress(ByVal vstrAddress As String) As Boolean
        If MapApiIsLoaded Then
            ' Clears any pending start-position wait, so the result is raised as Geocoding or
            ' GeocodingError and does not load the map.
            mWaitingGeocodeToLoad = False
            WebB.Document.InvokeScript("GeocodeAddress", {vstrAddress})
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Aggiunge al centro della mappa la crosshair predefinita
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MapAddCrossHair()
        ' Allowed as soon as the page is set, before the API loads. The image is sent to the page
        ' as base64 PNG.
        If mStatus >= eStatus.e1HTMLloaded Then
            Using mStream As New MemoryStream
                My.Resources.Crosshair.Save(mStream, Imaging.ImageFormat.Png)
                WebB.Document.InvokeScript("SetCrosshair", {Convert.ToBase64String(mStream.ToArray)})
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Rimuove dalla mappa la CrossHair se presente
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MapRemoveCrossHair()
        If mStatus >= eStatus.e1HTMLloaded Then
            ' An empty string tells the page script to clear the crosshair.
            WebB.Document.InvokeScript("SetCrosshair", {""})
        End If
    End Sub

    ''' <summary>
    ''' Aggiunge alla mappa un marker
    ''' </summary>
    ''' <param name="vCoord"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MapAddMarker(ByVal vCoord As Coordinate) As Boolean
        If MapIsLoaded Then
            WebB.Document.InvokeScript("AddMarker", {vCoord.Latitude, vCoord.Longitude})
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Pulisce la mappa da ogni marker aggiunto
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MapClearMarkers() As Boolean
        If MapIsLoaded Then
            WebB.Document.InvokeScript("ClearMarkers")
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub TestMakeEvents()
        WebB.Document.InvokeScript("TestMakeEvents")
    End Sub

    Public Sub TestClearEvents()
        WebB.Document.InvokeScript("TestClearEvents")
    End Sub

    Public Function GetPageData() As String
        Return CStr(WebB.Document.InvokeScript("GetPageData"))
    End Function

#End Region

#Region "Metodi funzioni interne"

    ''' <summary>
    ''' Gestisce gli eventi generati dallo script javascript
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub WebB_DocumentTitleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WebB.DocumentTitleChanged
        Dim mstrEvent As String = ""
        Try
            mstrEvent = CStr(WebB.Document.InvokeScript("GetEvent"))
        Catch ex As Exception
            mstrEvent = ""
        End Try
        ' The page signals pending events by changing its title, and GetEvent is read until it
        ' returns Nothing or "". Several events can therefore be handled in one title change. Each
        ' event string is split on "|", with the event name at index 1 and its arguments from
        ' index 2 on.
        Do While mstrEvent IsNot Nothing AndAlso mstrEvent.Length > 0

            Try
                Dim strData() As String = mstrEvent.Split("|"c)
                If strData.Length > 1 Then
                    Select Case strData(1)
                        Case "API_loaded"  'API caricate
                            mStatus = eStatus.e2APIloaded
                            ' A later successful API load clears any earlier authentication
                            ' failure.
                            mMapAPIauthFail = False
                            RaiseEvent MapAPILoaded()

                            ' When the start coordinate is empty (0,0) and a start address is set,
                            ' the address is geocoded first. The map is then loaded only when the
                            ' result comes back, through mWaitingGeocodeToLoad. Otherwise the map
                            ' loads right away.
                            If MapAutoLoad Then
                                With MapStartCoord
                                    If .IsEmpty AndAlso (MapStartAddress IsNot Nothing) AndAlso (MapStartAddress.Length > 0) Then
                                        MapGeoGoto(MapStartAddress)
                                    Else
                                        MapLoad()
                                    End If
                                End With
                            End If
                        Case "authFailure"  'Fallimento autenticazione
                            ' Status drops back to HTML loaded, so MapApiIsLoaded and MapIsLoaded
                            ' are False. Every map call that checks them then does nothing.
                            mStatus = eStatus.e1HTMLloaded
                            mMapAPIauthFail = True
                            RaiseEvent MapAPIauthFailure()
                        Case "map_loaded" 'Mappa caricata
                            OnMapLoaded()
                        Case "center_changed" 'Centro caricato
                            RaiseEvent MapCenter_changed()
                        Case "zoom_changed" 'Zoom cambiato
                            RaiseEvent MapZoom_changed()
                        Case "click"  'Click sulla mappa: return del punto
                            If strData.Length > 3 Then
                                Dim mCoord As New Coordinate(strData(2), strData(3))
                                RaiseEvent MapClick(mCoord)
                            End If
                        Case "geocoding" 'Geocodifica corretta del dato
                            If strData.Length > 3 Then
                                Dim mCoord As New Coordinate(strData(2), strData(3))
                                ' While waiting for the start position, a geocode result loads the
                                ' map instead of raising Geocoding. The flag stays True until
                                ' OnMapLoaded, which then raises Geocoding with the actual map
                                ' centre.
                                If mWaitingGeocodeToLoad Then
                                    MapStartCoord = mCoord
                                    MapLoad()
                                Else
                                    RaiseEvent Geocoding(mCoord)
                                End If
                            End If
                        Case "geocoding_error" 'Errore durante la geolocalizzazione
                            Dim strMsg As String = ""
                            If strData.Length > 2 Then strMsg = strData(2)
                            RaiseEvent GeocodingError(strMsg)
                            ' If the start address cannot be geocoded, the map still loads, at the
                            ' fixed fallback position and zoom from SetErrorStartPos.
                            ' GeocodingError is raised first.
                            If mWaitingGeocodeToLoad Then
                                mWaitingGeocodeToLoad = False
                                SetErrorStartPos()
                                MapLoad()
                            End If
                    End Select
                End If
            Catch ex As Exception
            End Try
            Try
                mstrEvent = CStr(WebB.Document.InvokeScript("GetEvent"))
            Catch ex As Exception
                mstrEvent = ""
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Se la browser cerca di aprire una nuova finestra solleva l'evento
    ''' OpenExternalLink
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub WebB_NewWindow(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles WebB.NewWindow
        ' The browser's own arguments are passed on, so a handler that sets Cancel stops the new
        ' window. Otherwise the browser's default behaviour applies.
        RaiseEvent OpenExternalLink(e)
    End Sub

    ''' <summary>
    ''' Se cerco di navigare verso una risorsa esterna esterna questa viene aperta col browser predefinito di windows
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub WebB_Navigating(ByVal sender As Object, ByVal e As WebBrowserNavigatingEventArgs) Handles WebB.Navigating
        ' Only URLs with a host are intercepted. The page loaded through DocumentText has no host,
        ' so it still loads in the control. A subscriber to OpenExternalLink can set Cancel to
        ' stop the link from opening in the default browser.
        If e.Url IsNot Nothing AndAlso e.Url.Host IsNot Nothing AndAlso e.Url.Host.Length > 0 Then
            e.Cancel = True

            Dim mEvent As New CancelEventArgs(False)
            RaiseEvent OpenExternalLink(mEvent)
            If Not mEvent.Cancel Then
                Process.Start(e.Url.AbsoluteUri)
            End If
        End If
    End Sub

#End Region

#Region "Metodi download statico mappa"
    ''' <summary>
    ''' Milliseconds. Zero or a negative value disables the timeout.
    ''' </summary>
    Public Shared Property HttpTimeout As Integer = 2 * 60 * 1000

    ''' <summary>
    ''' Proxy di default per le chiamate http
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared ReadOnly Property EcProxy() As System.Net.IWebProxy
        Get
            ' Created on first use and shared by every instance and every static download.
            If mEcProxy Is Nothing Then
                mEcProxy = ProxyManager.GetProxyIni
            End If
            Return mEcProxy
        End Get
    End Property
    Private Shared mEcProxy As System.Net.IWebProxy = Nothing
    ''' <summary>
    ''' Indirizzo del servizio delle mappe statiche: Ec-Menu [Options] StaticMapUrl
    ''' </summary>
    Private Shared ReadOnly Property StaticMapUrl() As String
        Get
            Return EcSystem.IniGet(ProxyManager.INI_FILE, ProxyManager.INI_OPTS, "StaticMapUrl", "https://maps.googleapis.com/maps/api/staticmap")
        End Get
    End Property
    ''' <summary>
    ''' Dimensione massima, in pixel, della mappa statica consentita da un provider
    ''' Se la modalità non è utilizzata restituisce Size.Empty
    ''' </summary>
    ''' <param name="veProvider"></param>
    ''' <param name="vintScaleValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function StaticMapMaxPixelSize(ByVal veProvider As eMapProvider, Optional ByVal vintScaleValue As Integer = 1) As Size
        Select Case veProvider
            Case eMapProvider.eGoogle
                Select Case vintScaleValue
                    Case 1
                        Return New Size(2048, 2048)
                    Case 2
                        Return New Size(1024, 1024)
                    Case 4
                        Return New Size(512, 512)
                End Select
        End Select

        Return Size.Empty
    End Function

    ''' <summary>
    ''' Restituisce le scale utilizzabili nel provider indicato
    ''' </summary>
    ''' <param name="veProvider"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function StaticMapScaleValues(ByVal veProvider As eMapProvider) As Integer()
        Select Case veProvider
            Case eMapProvider.eGoogle
                Return {1, 2, 4}
        End Select
        Return {1}
    End Function


    ''' <summary>
    ''' Avvia il download asincrono di una immagine statica corrispondente allo stato attuale della mappa
    ''' Se nella fase di chiamata viene restituito True vuol dire che il download è partito, quindi si attenderà il completamento per l'evento corrispondente
    ''' Le proprietà Pixelsize, Formato e scale non possono essere vuote e dovranno essere all'interno dei valori consentiti
    ''' </summary>
    ''' <param name="vOwner"></param>
    ''' <param name="vCallbak"></param>
    ''' <param name="veMapType"></param>
    ''' <param name="vData"></param>
    ''' <returns>Istanza di AsyncDownloadResult opportumanete valorizzata</returns>
    ''' <remarks></remarks>
    Public Function BeginGetStaticMap(ByVal vOwner As Control, ByVal vCallbak As StaticMapCompleteCallBack, ByVal veMapType As eMapType, _
                                      ByVal vData As StaticMapRequestSettings) As AsyncDownloadResult
        If MapIsLoaded Then
            ' Uses the live centre and zoom read from the page at call time. Later map moves do
            ' not affect the download.
            Return BeginGetStaticMap(vOwner, vCallbak, mAuthData, veMapType, MapCenter, MapZoom, vData)
        End If

        Return New AsyncDownloadResult(False, Nothing)
    End Function

    ''' <summary>
    ''' Avvia il download asincrono di una immagine statica corrispondente allo stato attuale della mappa
    ''' Se nella fase di chiamata viene restituito True vuol dire che il download è partito, quindi si attenderà il completamento per l'evento corrispondente
    ''' Le proprietà Pixelsize, Formato e scale non possono essere vuote e dovranno essere all'interno dei valori consentiti
    ''' </summary>
    ''' <param name="vCallbak"></param>
    ''' <param name="veMapType"></param>
    ''' <param name="vData"></param>
    ''' <returns>Istanza di AsyncDownloadResult opportumanete valorizzata</returns>
    ''' <remarks></remarks>
    Public Function BeginGetStaticMap(ByVal vCallbak As StaticMapCompleteCallBack, ByVal veMapType As eMapType, _
                                      ByVal vData As StaticMapRequestSettings) As AsyncDownloadResult
        ' Uses this control as the owner, so the callback runs on its UI thread.
        Return BeginGetStaticMap(Me, vCallbak, veMapType, vData)
    End Function

    ''' <summary>
    ''' Avvia il download asincrono di una immagine statica corrispondente allo stato attuale della mappa. Il download della notifica avviene su questo controllo
    ''' Se nella fase di chiamata viene restituito True vuol dire che il download è partito, quindi si attenderà il completamento per l'evento corrispondente
    ''' Le proprietà Pixelsize, Formato e scale non possono essere vuote e dovranno essere all'interno dei valori consentiti
    ''' </summary>
    ''' <param name="veMapType"></param>
    ''' <param name="vData"></param>
    ''' <returns>Istanza di AsyncDownloadResult opportumanete valorizzata</returns>
    ''' <remarks></remarks>
    Public Function BeginGetStaticMap(ByVal veMapType As eMapType, ByVal vData As StaticMapRequestSettings) As AsyncDownloadResult
        If MapIsLoaded Then
            ' The owner is this control and the callback is StaticMapCallBack, so the result
            ' arrives as StaticMapComplete or StaticMapError on the UI thread.
            Return BeginGetStaticMap(Me, AddressOf StaticMapCallBack, mAuthData, veMapType, MapCenter, MapZoom, vData)
        Else
            Return New AsyncDownloadResult(False, Nothing)
        End If
    End Function

    ''' <summary>
    ''' Restituisce una nuova mappa nello stato indicato senza dover influire sullo stato corrente
    ''' </summary>
    ''' <param name="vOwner">Controllo sul quale sarà indetto l'evento al ritorno della chiamata</param>
    ''' <param name="vCallbak">Callback da chiamare al termine del processo di download</param>
    ''' <param name="vAuthData"></param>
    ''' <param name="veMapType"></param>
    ''' <param name="vCoord"></param>
    ''' <param name="vintZoom"></param>
    ''' <param name="vData"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function BeginGetStaticMap(ByVal vOwner As Control, ByVal vCallbak As StaticMapCompleteCallBack, ByVal vAuthData As MapsAuthData, _
                                             ByVal veMapType As eMapType, ByVal vCoord As Coordinate, ByVal vintZoom As Integer, _
                                             ByVal vData As StaticMapRequestSettings) As AsyncDownloadResult
        If vAuthData Is Nothing OrElse vAuthData.Provider = eMapProvider.eNone OrElse vAuthData.APIkey Is Nothing OrElse _
         vAuthData.ClientID Is Nothing OrElse vData Is Nothing Then
            Return New AsyncDownloadResult(False, Nothing)
        End If

        Dim strUrl As String = ""

        'Esegue il controllo delle limitazioni di dimensioni della nuova mappa
        Dim mLimitSize As Size = StaticMapMaxPixelSize(vAuthData.Provider)
        If vData.PixelSize.Width <= 0 OrElse vData.PixelSize.Height <= 0 OrElse _
            vData.PixelSize.Width > mLimitSize.Width OrElse vData.PixelSize.Height > mLimitSize.Height Then
            ' The caller's settings object is changed in place. If either side is out of range,
            ' both sides are replaced by the provider maximum. Example: 3000x500 becomes
            ' 2048x2048, not 2048x500. The limit is always read for scale 1, whatever ScaleValue
            ' asks for.
            vData.PixelSize = mLimitSize
        End If
        'Esegue il controllo delle risoluzioni possibili
        Dim mintCheck() As Integer = StaticMapScaleValues(vAuthData.Provider)
        ' A scale the provider does not list falls back to its first value. Example: 3 with Google
        ' becomes 1.
        If Not mintCheck.Contains(vData.ScaleValue) Then vData.ScaleValue = mintCheck(0)

        Select Case vAuthData.Provider
            Case eMapProvider.eGoogle
                Dim strFormato As String = ""
                ' An unlisted ImageFormat value leaves the format empty in the URL.
                Select Case vData.ImageFormat
                    Case eMapImageFormat.ePNG8
                        strFormato = "png"
                    Case eMapImageFormat.ePNG32
                        strFormato = "png32"
                    Case eMapImageFormat.eJPEG
                        strFormato = "jpg-baseline"
                End Select

                Dim strType As String = ""
                Select Case veMapType
                    Case eMapType.eRoadmap
                        strType = "roadmap"
                    Case eMapType.eTerrain
                        strType = "terrain"
                    Case eMapType.eSatellite
                        strType = "satellite"
                    Case eMapType.eHybrid
                        strType = "hybrid"
                    Case eMapType.eRoadmap Or eMapType.eTerrain
                End Select

                strUrl = String.Format("{0}?maptype={1}", StaticMapUrl, strType) & _
                        String.Format("&center={0},{1}", Coordinate.DoubletoString(vCoord.Latitude), Coordinate.DoubletoString(vCoord.Longitude)) & _
                        String.Format("&zoom={0}&size={1}x{2}&scale={3}&format={4}", vintZoom, vData.PixelSize.Width, vData.PixelSize.Height, _
                                      vData.ScaleValue, strFormato)
                ' A non-empty ClientID takes precedence over APIkey. The same rule is used when
                ' the page is built in MapAPILoad.
                If vAuthData.ClientID.Length > 0 Then
                    strUrl &= String.Format("&client={0}", vAuthData.ClientID)
                Else
                    strUrl &= String.Format("&key={0}", vAuthData.APIkey)
                End If

                ' Signing must come last, because the signature covers the whole query built so
                ' far.
                If vAuthData.SignKey IsNot Nothing AndAlso vAuthData.SignKey.Length > 0 Then
                    strUrl = SignGoogleURL(strUrl, vAuthData.SignKey)
                End If
        End Select

        ' strUrl is still empty when the provider has no URL builder. It is also empty when
        ' SignGoogleURL fails, because that function returns "" on any error. Either way no
        ' request is sent.
        If strUrl.Length <= 0 OrElse vCallbak Is Nothing OrElse vOwner Is Nothing Then Return New AsyncDownloadResult(False, Nothing)

        Try
            Dim mNewData As New StaticMapData(vAuthData.Provider, veMapType, vCoord, vintZoom, vData.ScaleValue)
            Dim mReq As HttpWebRequest = DirectCast(WebRequest.Create(strUrl), HttpWebRequest)
            mReq.Proxy = EcProxy
            Dim mRetResult As New AsyncDownloadResult(True, mReq)

            Dim mstate As New WebStatus(vOwner, mReq, mNewData, vCallbak, mRetResult)

            Dim mResult As IAsyncResult = mReq.BeginGetResponse(New AsyncCallback(AddressOf WebRequestCalback), mstate)
            If HttpTimeout > 0 Then
                ' The wait is tied to the handle of the response request, and executeOnlyOnce is
                ' True. The timer therefore covers only the wait for the response headers, not the
                ' reading of the body. With the default timeout it fires after 120000 ms.
                ThreadPool.RegisterWaitForSingleObject(mResult.AsyncWaitHandle, New WaitOrTimerCallback(AddressOf TimeoutCallback), mReq, _
                                                       HttpTimeout, True)
            End If

            Return mRetResult

        Catch ex As Exception
        End Try

        Return New AsyncDownloadResult(False, Nothing)
    End Function

    ''' <summary>
    ''' Avvia il download asincrono di una immagine statica corrispondente allo stato attuale della mappa. La callback della notifica esterna non è valorizzata
    ''' Se nella fase di chiamata viene restituito True vuol dire che il download è partito, quindi si attenderà il completamento per l'evento corrispondente
    ''' Le proprietà Pixelsize, Formato e scale non possono essere vuote e dovranno essere all'interno dei valori consentiti
    ''' Le coordinate dell'area della mappa devono essere impostate
    ''' </summary>
    ''' <param name="vOwner"></param>
    ''' <param name="vCallbak"></param>
    ''' <param name="veMapType"></param>
    ''' <param name="vData"></param>
    ''' <returns>Istanza di AsyncDownloadResult opportumanete valorizzata</returns>
    ''' <remarks></remarks>
    Public Function BeginGetStaticMapArea(ByVal vOwner As Control, ByVal vCallbak As StaticMapCompleteCallBack, ByVal veMapType As eMapType, _
                                      ByVal vData As StaticMapRequestSettings) As AsyncDownloadResult
        If MapIsLoaded Then
            Dim mArea As CoordBounds = MapBounds
            If Not mArea.IsEmpty Then
                ' Returns a failed result when the page reports no usable bounds.
                Return BeginGetStaticMapArea(vOwner, vCallbak, mAuthData, veMapType, mArea, vData)
            End If
        End If

        Return New AsyncDownloadResult(False, Nothing)
    End Function


    ''' <summary>
    ''' Crea una nuova mappa nello stato indicato senza dover influire sullo stato corrente. L'immagine della mappa sarà compresa nella area delimitata
    ''' dalle coordinate indicate
    ''' </summary>
    ''' <param name="vOwner">Controllo sul quale sarà indetto l'evento al ritorno della chiamata</param>
    ''' <param name="vCallbak">Callback da chiamare al termine del processo di download</param>
    ''' <param name="vAuthData"></param>
    ''' <param name="veMapType"></param>
    ''' <param name="vBounds"></param>
    ''' <param name="vData"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function BeginGetStaticMapArea(ByVal vOwner As Control, ByVal vCallbak As StaticMapCompleteCallBack, ByVal vAuthData As MapsAuthData, _
                                             ByVal veMapType As eMapType, ByVal vBounds As CoordBounds, ByVal vData As StaticMapRequestSettings) As AsyncDownloadResult
        If vAuthData Is Nothing OrElse vAuthData.Provider = eMapProvider.eNone OrElse vAuthData.APIkey Is Nothing OrElse _
         vAuthData.ClientID Is Nothing OrElse vData Is Nothing Then
            Return New AsyncDownloadResult(False, Nothing)
        End If

        Dim strUrl As String = ""

        'Esegue il controllo delle limitazioni di dimensioni della nuova mappa
        Dim mLimitSize As Size = StaticMapMaxPixelSize(vAuthData.Provider)
        If vData.PixelSize.Width <= 0 OrElse vData.PixelSize.Height <= 0 OrElse _
            vData.PixelSize.Width > mLimitSize.Width OrElse vData.PixelSize.Height > mLimitSize.Height Then
            vData.PixelSize = mLimitSize
        End If
        'Esegue il controllo delle risoluzioni possibili
        Dim mintCheck() As Integer = StaticMapScaleValues(vAuthData.Provider)
        If Not mintCheck.Contains(vData.ScaleValue) Then vData.ScaleValue = mintCheck(0)

        Select Case vAuthData.Provider
            Case eMapProvider.eGoogle
                Dim strFormato As String = ""
                Select Case vData.ImageFormat
                    Case eMapImageFormat.ePNG8
                        strFormato = "png"
                    Case eMapImageFormat.ePNG32
                        strFormato = "png32"
                    Case eMapImageFormat.eJPEG
                        strFormato = "jpg-baseline"
                End Select

                Dim strType As String = ""
                Select Case veMapType
                    Case eMapType.eRoadmap
                        strType = "roadmap"
                    Case eMapType.eTerrain
                        strType = "terrain"
                    Case eMapType.eSatellite
                        strType = "satellite"
                    Case eMapType.eHybrid
                        strType = "hybrid"
                    Case eMapType.eRoadmap Or eMapType.eTerrain
                End Select

                ' The area is sent as two corners, NE first, separated by "|". Example:
                ' visible=45.000000,10.000000|44.000000,9.000000. No centre or zoom is sent, so
                ' the provider picks them to fit the area.
                strUrl = String.Format("{0}?maptype={1}", StaticMapUrl, strType) & _
                        String.Format("&visible={0},{1}|", Coordinate.DoubletoString(vBounds.NE.Latitude), Coordinate.DoubletoString(vBounds.NE.Longitude)) & _
                        String.Format("{0},{1}", Coordinate.DoubletoString(vBounds.SO.Latitude), Coordinate.DoubletoString(vBounds.SO.Longitude))
                strUrl &= String.Format("&size={0}x{1}&scale={2}&format={3}", vData.PixelSize.Width, vData.PixelSize.Height, _
                                        vData.ScaleValue, strFormato)
                If vAuthData.ClientID.Length > 0 Then
                    strUrl &= String.Format("&client={0}", vAuthData.ClientID)
                Else
                    strUrl &= String.Format("&key={0}", vAuthData.APIkey)
                End If

                If vAuthData.SignKey IsNot Nothing AndAlso vAuthData.SignKey.Length > 0 Then
                    strUrl = SignGoogleURL(strUrl, vAuthData.SignKey)
                End If
        End Select

        If strUrl.Length <= 0 OrElse vCallbak Is Nothing OrElse vOwner Is Nothing Then Return New AsyncDownloadResult(False, Nothing)

        Try
            Dim mNewData As New StaticMapData(vAuthData.Provider, veMapType, vBounds, vData.ScaleValue)
            Dim mReq As HttpWebRequest = DirectCast(WebRequest.Create(strUrl), HttpWebRequest)
            mReq.Proxy = EcProxy
            Dim mRetResult As New AsyncDownloadResult(True, mReq)

            Dim mstate As New WebStatus(vOwner, mReq, mNewData, vCallbak, mRetResult)

            Dim mResult As IAsyncResult = mReq.BeginGetResponse(New AsyncCallback(AddressOf WebRequestCalback), mstate)
            If HttpTimeout > 0 Then
                ThreadPool.RegisterWaitForSingleObject(mResult.AsyncWaitHandle, New WaitOrTimerCallback(AddressOf TimeoutCallback), mReq, _
                                                       HttpTimeout, True)
            End If

            Return mRetResult

        Catch ex As Exception
        End Try

        Return New AsyncDownloadResult(False, Nothing)
    End Function

    ''' <summary>
    ''' Chiamata di calback di default per le chiamate asincrone
    ''' </summary>
    ''' <param name="vOwner"></param>
    ''' <param name="vMapData"></param>
    ''' <param name="vstrError"></param>
    ''' <remarks></remarks>
    Private Sub StaticMapCallBack(ByVal vOwner As Object, ByVal vMapData As StaticMapData, ByVal vstrError As String)
        ' A missing bitmap is the only sign of failure, so StaticMapError gets the message passed
        ' in.
        If vMapData.Bmp IsNot Nothing Then
            RaiseEvent StaticMapComplete(vMapData)
        Else
            RaiseEvent StaticMapError(vMapData, vstrError)
        End If
    End Sub

    ''' <summary>
    ''' Effettua il download degli stream asincrono
    ''' </summary>
    ''' <param name="result"></param>
    ''' <remarks></remarks>
    Private Shared Sub WebRequestCalback(ByVal result As IAsyncResult)
        ' Handles both phases of one download. While Response is still Nothing, the result belongs
        ' to BeginGetResponse. Once Response is set, every later call comes from a BeginRead on
        ' the response stream. Response must therefore be assigned before the first BeginRead is
        ' issued.
        If TypeOf (result.AsyncState) Is WebStatus Then
            Dim mstate As WebStatus = DirectCast(result.AsyncState, WebStatus)

            If mstate.Response IsNot Nothing Then
                Dim mStreamResponse As Stream = mstate.Response.GetResponseStream()
                Dim mintReadBytes As Integer = 0
                Try
                    mintReadBytes = mStreamResponse.EndRead(result)
                Catch ex As Exception
                    mintReadBytes = 0
                End Try
                If mintReadBytes > 0 Then
                    Try
                        mstate.MemStream.Write(mstate.buffer, 0, mintReadBytes)

                        If mstate.DownloadResult IsNot Nothing Then
                            Try
                                ' Raised on the thread-pool thread, not the UI thread. The total
                                ' is the response's ContentLength and can be -1 when the length is
                                ' not known.
                                mstate.DownloadResult.NotifyProgress(mstate.MemStream.Position, mstate.Response.ContentLength)
                            Catch ex As Exception
                            End Try
                        End If


                        ' The next read is chained from inside this callback. The loop keeps
                        ' going, callback after callback, until EndRead returns 0 or throws. If
                        ' BeginRead itself throws, the read count is forced to 0 and the download
                        ' ends right here.
                        mStreamResponse.BeginRead(mstate.buffer, 0, mstate.buffer.Length, New AsyncCallback(AddressOf WebRequestCalback), mstate)
                    Catch ex As Exception
                        mintReadBytes = 0
                    End Try
                End If
                If mintReadBytes <= 0 Then
                    Dim mDownloadBmp As Bitmap = Nothing
                    Dim mintErrorMsg As String = ""
                    ' The image is decoded only when the bytes received equal the declared
                    ' ContentLength. Any other total, including a response that reports no length,
                    ' ends with the download error message and no bitmap.
                    If mstate.MemStream IsNot Nothing AndAlso mstate.MemStream.Position = mstate.Response.ContentLength Then
                        Try
                            ' Writing left the stream at its end, and the image is read from its start.
                            mstate.MemStream.Position = 0
                            ' A Bitmap built on a stream needs that stream for its whole life. The
                            ' copy made next is detached from MemStream, so the stream can be
                            ' closed a few lines below.
                            Dim mStreamBmp As Bitmap = New Bitmap(mstate.MemStream)
                            mDownloadBmp = New Bitmap(mStreamBmp)
                            Dim mGraph As Graphics = Graphics.FromImage(mDownloadBmp)
                            mGraph.DrawImageUnscaled(mStreamBmp, New Point(0, 0))
                            mGraph.Dispose()
                            mStreamBmp.Dispose()

                            mstate.MapData.SetBmp(mDownloadBmp)
                        Catch ex As Exception
                            mDownloadBmp = Nothing
                            mintErrorMsg = My.Resources.strMapsErrorDownload
                        End Try
                    Else
                        mintErrorMsg = My.Resources.strMapsErrorDownload
                    End If
                    If mstate.MemStream IsNot Nothing Then mstate.MemStream.Close()
                    If mStreamResponse IsNot Nothing Then mStreamResponse.Close()
                    mstate.Response.Close()
                    Try
                        ' Invoke runs the callback on the owner's UI thread and waits for it, so
                        ' this thread-pool thread stays blocked until the handler returns. If
                        ' Invoke throws, for example because the owner has no handle, the callback
                        ' is not run and no completion is reported.
                        mstate.Owner.Invoke(mstate.CallBack, mstate.Owner, mstate.MapData, mintErrorMsg)
                    Catch ex As Exception
                    End Try
                End If
            ElseIf mstate.Request IsNot Nothing Then
                Try
                    ' If the request is aborted by TimeoutCallback or CancelDownload,
                    ' EndGetResponse throws. That lands in the Catch below, which reports the
                    ' download error through the callback.
                    mstate.Response = mstate.Request.EndGetResponse(result)
                    ' Any status other than 200 is turned into an exception, so it takes the same
                    ' cleanup and error path as a network failure.
                    If Not (TypeOf (mstate.Response) Is HttpWebResponse AndAlso _
                        DirectCast(mstate.Response, HttpWebResponse).StatusCode = HttpStatusCode.OK) Then
                        Throw New WebException
                    End If
                    Dim mStreamResponse As Stream = mstate.Response.GetResponseStream()
                    mstate.MemStream = New MemoryStream
                    ' ReDim takes an upper bound, so the buffer holds 10241 bytes.
                    ReDim mstate.buffer(10240)
                    mStreamResponse.BeginRead(mstate.buffer, 0, mstate.buffer.Length, New AsyncCallback(AddressOf WebRequestCalback), mstate)
                Catch ex As Exception
                    ' Cleanup runs before the callback, so the callback never sees a live response
                    ' or stream in the state.
                    If mstate.Response IsNot Nothing Then
                        mstate.Response.Close()
                        mstate.Response = Nothing
                    End If
                    If mstate.MemStream IsNot Nothing Then
                        mstate.MemStream.Close()
                        mstate.MemStream = Nothing
                    End If
                    mstate.buffer = Nothing
                    Try
                        mstate.Owner.Invoke(mstate.CallBack, mstate.Owner, mstate.MapData, My.Resources.strMapsErrorDownload)
                    Catch ex2 As Exception
                    End Try
                End Try
            End If
        End If
    End Sub

    Private Shared Sub TimeoutCallback(ByVal [state] As [Object], ByVal timedOut As [Boolean])
        ' Fires only on a real timeout. When the response arrives first, the wait ends with
        ' timedOut False and nothing is aborted.
        If timedOut AndAlso TypeOf [state] Is HttpWebRequest Then
            Dim request As HttpWebRequest = CType([state], HttpWebRequest)
            If request IsNot Nothing Then
                request.Abort()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Firma una url google
    ''' </summary>
    ''' <param name="vstrUrl"></param>
    ''' <param name="vstrKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function SignGoogleURL(ByVal vstrUrl As String, ByVal vstrKey As String) As String
        ' A Nothing argument throws before the Try, so it reaches the caller instead of returning
        ' "".
        If vstrUrl Is Nothing OrElse vstrKey Is Nothing Then Throw New ArgumentNullException

        Try
            Dim encoding As New ASCIIEncoding
            'converti key in formato bytes, filtra eventuali differenze tra base64 e base64-url
            Dim key As Byte() = Convert.FromBase64String(vstrKey.Replace("-", "+").Replace("_", "/"))
            'estrai il path e la query string dell'url
            Dim uri As New Uri(vstrUrl)
            ' Only the path and query are signed; scheme and host are not part of the signature.
            Dim pathAndQuery As Byte() = encoding.GetBytes(uri.LocalPath + uri.Query)
            'calcola HMAC-SHA1 hash del path e della query string
            Dim sha1 As New HMACSHA1(key)
            Dim hash As String = Convert.ToBase64String(sha1.ComputeHash(pathAndQuery))
            'converte da base64 a base64-url
            hash = hash.Replace("+", "-").Replace("/", "_")
            'restituisce l'url completa della firma 
            Return uri.Scheme & "://" & uri.Authority & uri.LocalPath & uri.Query & "&signature=" & hash

        Catch ex As Exception
        End Try
        ' Any failure, such as a key that is not valid base64, returns "". Callers treat that as a
        ' request that cannot start.
        Return ""
    End Function

    ''' <summary>
    ''' Coordinate dell'area da visualizzare
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure CoordBounds
        Public NE As Coordinate
        Public SO As Coordinate


        ''' <summary>True se entrambe le coordinate sono empty</summary>
        Public ReadOnly Property IsEmpty() As Boolean
            Get
                ' Empty only when both corners are (0,0). A bound with one real corner is not
                ' empty.
                Return NE.IsEmpty AndAlso SO.IsEmpty
            End Get
        End Property


        Public Sub New(ByVal NElat As Double, ByVal NElon As Double, ByVal SOlat As Double, ByVal SOlon As Double)
            NE.Latitude = NElat
            NE.Longitude = NElon
            SO.Latitude = SOlat
            SO.Longitude = SOlon
        End Sub

        Public Sub New(ByVal NElat As String, ByVal NElon As String, ByVal SOlat As String, ByVal SOlon As String)
            NE.Latitude = Coordinate.StringToDouble(NElat)
            NE.Longitude = Coordinate.StringToDouble(NElon)
            SO.Latitude = Coordinate.StringToDouble(SOlat)
            SO.Longitude = Coordinate.StringToDouble(SOlon)
        End Sub

        ''' <summary>Restituisce una variabile Coordinate con valori azzerati</summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Empty() As CoordBounds
            Return New CoordBounds
        End Function

        ''' <summary>
        ''' Restituisce la stringa rappresentativa nord/est - sud/ovest
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function ToString() As String
            Return String.Format("{0}-{1}", NE.ToString(), SO.ToString())
        End Function
    End Structure

    ''' <summary>
    ''' Oggetto di risposta della chiamata asincrona
    ''' DownloadProgress è un evento che viene generato durante il download ad intervalli di tempo pseudo casuali. E' possibile 
    ''' aggangiarlo dopo la restituzione della funzione
    ''' <br />Per impostazione DownloadStartResult è vero, indica cioè che il download è iniziato regolarmente: CancelDownload
    ''' non viene chiamato e le richieste hanno un tempo massimo impostato da HttpTimeout. Attendere l'evento di completamento
    ''' Se invece DownloadStartResult risulta impostato a False significa che il download non andrà a buon fine e non sarà generato
    ''' alcun evento di completamento. In questo caso CancelDownload non fa alcune effetto.
    ''' <br />Se il risultato è True ed il download è in corso è possibile bloccarlo con CancelDownload
    ''' </summary>
    ''' <remarks></remarks>
    Public Class AsyncDownloadResult
        ''' <summary>
        ''' funzione rappresentativa dell'evento di progress del download
        ''' </summary>
        ''' <param name="vintCurrentPos"></param>
        ''' <param name="vintTotalSize"></param>
        ''' <remarks></remarks>
        Public Delegate Sub DownloadProgressEventHandler(ByVal vintCurrentPos As Long, ByVal vintTotalSize As Long)

        ''' <summary>
        ''' Evento generato durante il download ad intervalli di tempo casuali
        ''' </summary>
        ''' <remarks></remarks>
        Public Event DownloadProgress As DownloadProgressEventHandler

        ''' <summary>
        ''' Gestione richiesta
        ''' </summary>
        ''' <remarks></remarks>
        Private mRequest As HttpWebRequest = Nothing

        ''' <summary>
        ''' Indica se il download è partito correttamente
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private mDownloadStartResult As Boolean = False

        ReadOnly Property DownloadStartResult() As Boolean
            Get
                Return mDownloadStartResult
            End Get
        End Property

        ''' <summary>
        ''' Annulla il download in corso di una immagine statica. Se il download è annullato non sarà generato
        ''' alcun evento di completamento.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub CancelDownload()
            ' A result created with DownloadStartResult False has no request, so cancelling it
            ' does nothing.
            If mRequest IsNot Nothing Then
                Try
                    mRequest.Abort()
                Catch ex As Exception
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Viene chiamata internamente per notificare un progress del download
        ''' </summary>
        ''' <param name="vintCurrentPos"></param>
        ''' <param name="vintTotalSize"></param>
        ''' <remarks></remarks>
        Friend Sub NotifyProgress(ByVal vintCurrentPos As Long, ByVal vintTotalSize As Long)
            RaiseEvent DownloadProgress(vintCurrentPos, vintTotalSize)
        End Sub

        Public Sub New(ByVal vblnResult As Boolean, ByVal vObjRequest As HttpWebRequest)
            mDownloadStartResult = vblnResult
            mRequest = vObjRequest
        End Sub
    End Class

    ''' <summary>
    ''' Callback di completamento del download di una immagine statica
    ''' </summary>
    ''' <remarks></remarks>
    Public Delegate Sub StaticMapCompleteCallBack(ByVal vobjOwner As Object, ByVal vMapData As StaticMapData, ByVal vstrErrorMsg As String)

    ''' <summary>
    ''' Dati di autenticazione dell'utilizzo delle mappe
    ''' </summary>
    ''' <remarks></remarks>
    Public Class MapsAuthData
        Public Property Provider As eMapProvider = eMapProvider.eNone
        Public Property APIkey As String = ""
        Public Property ClientID As String = ""
        Public Property SignKey As String = ""

        ''' <summary>
        ''' The two constructors differ only in parameter order. This one fills APIkey and leaves
        ''' ClientID as "".
        ''' </summary>
        Public Sub New(ByVal veProvider As eMapProvider, ByVal vstrAPIkey As String, ByVal vstrSignKey As String)
            Provider = veProvider
            APIkey = vstrAPIkey
            SignKey = vstrSignKey
        End Sub

        ''' <summary>
        ''' Fills ClientID and leaves APIkey as "", so URLs and the page use "client=".
        ''' </summary>
        Public Sub New(ByVal vstrClientID As String, ByVal vstrSignKey As String, ByVal veProvider As eMapProvider)
            Provider = veProvider
            ClientID = vstrClientID
            SignKey = vstrSignKey
        End Sub
    End Class

    ''' <summary>
    ''' Coordinata riferita alla mappa
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure Coordinate
        Public Latitude As Double
        Public Longitude As Double

        Public Sub New(ByVal lat As Double, ByVal lon As Double)
            Latitude = lat
            Longitude = lon
        End Sub

        Public Sub New(ByVal lat As String, ByVal lon As String)
            Latitude = StringToDouble(lat)
            Longitude = StringToDouble(lon)
        End Sub

        ''' <summary>True se le coordinate sono vuote</summary>
        Public ReadOnly Property IsEmpty() As Boolean
            Get
                ' (0,0) counts as empty, so a real point at zero latitude and longitude is treated
                ' as no coordinate. This affects MapStartCoord and MetersPixel.
                Return Latitude = 0 AndAlso Longitude = 0
            End Get
        End Property

        ''' <summary>
        ''' Rappresentazione stringa delle coordinate
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function ToString() As String
            Return String.Format("{0}, {1}", DoubletoString(Latitude), DoubletoString(Longitude))
        End Function

        ''' <summary>Restituisce una variabile Coordinate con valori azzerati</summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Empty() As Coordinate
            Return New Coordinate(0, 0)
        End Function

        ''' <summary>
        ''' Converte le coordinate dalla rappresentazione stringa a quella valore
        ''' NOTA: le coordinate devono essere rappresentate in formato en-US, quindi separate da punto
        ''' </summary>
        ''' <param name="vstrCoord"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function StringToDouble(ByVal vstrCoord As String) As Double
            Dim mdblCoord As Double
            ' On a failed parse TryParse leaves 0, so unparsable text yields 0. Parsing uses the
            ' invariant culture, so a string with a comma decimal such as "45,5" also yields 0.
            Double.TryParse(vstrCoord, NumberStyles.AllowDecimalPoint Or NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, mdblCoord)
            Return mdblCoord
        End Function

        ''' <summary>
        ''' Rappresentazione stringa di una coordinata, in formato en-US dove il decimale è rappresentato dal punto,
        ''' che è l'unica notazione accettata dalle api delle mappe
        ''' </summary>
        ''' <param name="vdblCoord"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function DoubletoString(ByVal vdblCoord As Double) As String
            ' Invariant "N" format with COORD_DEC decimals. Example: 45.1234567 gives "45.123457".
            ' "N" inserts group separators only from 1000 upward, which latitude and longitude
            ' never reach.
            Return vdblCoord.ToString("N" & COORD_DEC, CultureInfo.InvariantCulture)
        End Function
    End Structure

    ''' <summary>
    ''' Classe per la gestione della richiesta di una immagine statica
    ''' </summary>
    ''' <remarks></remarks>
    Public Class StaticMapRequestSettings
        Public Property PixelSize As Size
        Public Property ImageFormat As eMapImageFormat = eMapImageFormat.eJPEG
        Public Property ScaleValue As Integer = 1

        Public Sub New(ByVal vPixelSize As Size, ByVal veImageformat As eMapImageFormat, Optional ByVal vintScaleValue As Integer = 1)
            PixelSize = vPixelSize
            ImageFormat = veImageformat
            ScaleValue = vintScaleValue
        End Sub

        Public Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Dati restituiti dalla chiamata asincrona di generazione dell'immagine statica della mappa
    ''' </summary>
    ''' <remarks></remarks>
    Public Class StaticMapData
        Private mBmp As Bitmap = Nothing
        Private mProvider As eMapProvider = eMapProvider.eNone

        ''' <summary>
        ''' Mappa scaricata
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Bmp() As Bitmap
            Get
                Return mBmp
            End Get
        End Property

        ''' <summary>
        ''' Imposta la mappa caricata.
        ''' </summary>
        ''' <param name="vBmp"></param>
        ''' <remarks></remarks>
        Friend Sub SetBmp(ByVal vBmp As Bitmap)
            mBmp = vBmp
        End Sub

        ''' <summary>
        ''' Provider utilizzato per lo scaricamento della mappa
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Provider As eMapProvider
            Get
                Return mProvider
            End Get
        End Property

        ''' <summary>
        ''' Coordinate del centro della mappa
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Center As UecMaps.Coordinate
            Get
                Return mCenter
            End Get
        End Property
        Private mCenter As Coordinate

        ''' <summary>
        ''' Livello di zoom
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Zoom As Integer
            Get
                Return mZoom
            End Get
        End Property
        Private mZoom As Integer

        ''' <summary>
        ''' Coordinate dei bordi della mappa. Saranno utilizzate solo se presenti
        ''' ed il centro della mappa risulta empty
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Bounds As UecMaps.CoordBounds
            Get
                Return mBounds
            End Get
        End Property
        Private mBounds As CoordBounds

        ''' <summary>
        ''' Tipo della mappa
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property MapType As eMapType
            Get
                Return mMapType
            End Get
        End Property
        Private mMapType As eMapType

        ''' <summary>
        ''' Valore di scala utilizzata per generare l'immagine statica
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ScaleValue As Integer
            Get
                Return mScaleValue
            End Get
        End Property
        Private mScaleValue As Integer = 1

        ''' <summary>
        ''' Risoluzione della mappa, in numero di metri per pixel
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property MetersPixel As Double
            Get
                ' Area requests have no centre or zoom, so their resolution is reported as 0.
                If mProvider = eMapProvider.eNone OrElse Center.IsEmpty Then
                    Return 0
                End If

                Return CalcMetersPixel(mProvider, mZoom, mCenter.Latitude, mScaleValue)
            End Get
        End Property

        Public Sub New(ByVal veProvider As eMapProvider, ByVal veMapType As eMapType, ByVal vCoord As Coordinate, ByVal vintZoom As Integer, ByVal vintScaleValue As Integer)
            mProvider = veProvider
            mMapType = veMapType
            mCenter = vCoord
            mZoom = vintZoom
            mScaleValue = vintScaleValue
        End Sub

        Public Sub New(ByVal veProvider As eMapProvider, ByVal veMapType As eMapType, ByVal vBounds As CoordBounds, ByVal vintScaleValue As Integer)
            mProvider = veProvider
            mMapType = veMapType
            mBounds = vBounds
            ' Centre and zoom stay empty for area requests, which is why MetersPixel returns 0 for
            ' them.
            mScaleValue = vintScaleValue
        End Sub
    End Class

    ''' <summary>
    ''' Variabile di stato durante l'utilizzo delle chiamate asincrone
    ''' </summary>
    ''' <remarks></remarks>
    Private Class WebStatus
        Public Property Owner As Control = Nothing
        Public Property Request As WebRequest = Nothing
        Public Property Response As WebResponse = Nothing
        Public Property CallBack As StaticMapCompleteCallBack = Nothing
        Public Property MapData As StaticMapData = Nothing
        Public Property DownloadResult As AsyncDownloadResult = Nothing
        Public Property MemStream As MemoryStream = Nothing
        Public buffer() As Byte = New Byte() {}

        Public Sub New(ByVal vobjOwner As Control, ByVal vobjRequest As WebRequest, ByVal vMapData As StaticMapData, ByVal vCallBack As StaticMapCompleteCallBack, _
                       ByVal vDwndResult As AsyncDownloadResult)
            Owner = vobjOwner
            Request = vobjRequest
            MapData = vMapData
            CallBack = vCallBack
            DownloadResult = vDwndResult
        End Sub
    End Class

#End Region

#Region "Metodi privati"

    ''' <summary>
    ''' Inizializza il controllo che conterrà la mappa
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UecMaps_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Not Me.DesignMode Then
            mIsNetworkAvailable = System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable
            ' Raised once at load, so subscribers get the initial state before any change
            ' notification.
            RaiseEvent NetworkAvailabilityChanged()
            AddHandler Net.NetworkInformation.NetworkChange.NetworkAvailabilityChanged, AddressOf OnNetworkAvailabilityChanged
        End If
    End Sub

    ''' <summary>
    ''' Al cambio dello stato delle rete
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnNetworkAvailabilityChanged(ByVal sender As Object, ByVal e As System.Net.NetworkInformation.NetworkAvailabilityEventArgs)
        Try
            mIsNetworkAvailable = System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable

            If Me.Visible Then
                ' NetworkChange raises its event on a background thread, so the event is
                ' marshalled to the UI thread. It is raised only while the control is visible, but
                ' the stored availability is updated either way.
                Me.Invoke(New MethodInvoker(Sub()
                                                RaiseEvent NetworkAvailabilityChanged()
                                            End Sub))
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>Indica se all'interno del controllo è presente una rete attiva</summary>
    ReadOnly Property IsNetworkAvailable() As Boolean
        Get
            Return mIsNetworkAvailable
        End Get
    End Property

    ''' <summary>Indica se il computer è connesso ad internet</summary>
    Public ReadOnly Property IsInternetAvailable() As Boolean
        Get
            If Not IsNetworkAvailable Then Return False
            Dim mblnRes As Boolean = False
            Try
                ' A blocking ping. Any exception, including no name resolution, reads as no
                ' internet.
                mblnRes = My.Computer.Network.Ping("www.Google.com")
            Catch ex As Exception
                mblnRes = False
            End Try
            Return mblnRes
        End Get
    End Property
#End Region

#Region "Metodi privati gestione web"

    ''' <summary>
    ''' Gestisce l'evento di mappa caricata
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnMapLoaded()
        mStatus = eStatus.e3MAPloaded

        RaiseEvent MapLoaded()
        If mWaitingGeocodeToLoad Then
            mWaitingGeocodeToLoad = False
            ' The coordinate reported is the map centre after loading, rounded to COORD_DEC
            ' decimals, not the raw geocoder value.
            RaiseEvent Geocoding(MapCenter)
        End If
        ' Raised once after loading, so subscribers can read the initial centre and zoom without
        ' waiting for a user change.
        RaiseEvent MapCenter_changed()
        RaiseEvent MapZoom_changed()
    End Sub

    ''' <summary>
    ''' Imposta le stringhe di default in caso di errore
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetErrorStartPos()
        ' Fixed fallback start position and zoom, used when the start address cannot be geocoded.
        MapStartCoord = New Coordinate(41.9, 12.5)
        MapStartZoom = 5
    End Sub
#End Region

#Region "Inizializzazione componente"
    ''' <summary>
    ''' Carichiel API per il caricamento delle mappe in background
    ''' L'azione è asincrona
    ''' </summary>
    ''' <param name="vAuthData"></param>
    ''' <remarks></remarks>
    Public Sub MapAPILoad(ByVal vAuthData As MapsAuthData)
        If vAuthData Is Nothing OrElse vAuthData.APIkey Is Nothing OrElse vAuthData.ClientID Is Nothing Then Throw New ArgumentNullException
        mAuthData = vAuthData
        ' Keeps script error dialogs from the page from showing to the user.
        WebB.ScriptErrorsSuppressed = True

        Dim strHtml As String = ""
        Dim strClient As String = ""
        Select Case mAuthData.Provider
            Case eMapProvider.eGoogle
                strHtml = My.Resources.GoogleMapsApi
                ' Builds the query fragment that replaces $APIKEY$ in the page, either
                ' "client=..." or "key=...".
                strClient = If(mAuthData.ClientID.Length > 0, "client=" & mAuthData.ClientID, "key=" & mAuthData.APIkey)
        End Select

        If strHtml IsNot Nothing AndAlso strHtml.Length > 0 Then
            strHtml = strHtml.Replace("$APIKEY$", strClient)

            WebB.DocumentText = strHtml
            ' The page is only set here. e2APIloaded is reached only when the page later reports
            ' API_loaded.
            mStatus = eStatus.e1HTMLloaded
        Else
            ' A provider without a page leaves the control blank and un-initialised, so every map
            ' call does nothing.
            mStatus = eStatus.e0None
            WebB.DocumentText = ""
        End If
    End Sub
#End Region

#Region "Richiesta caricamento della mappa"
    ''' <summary>
    ''' Caricamento della mappa
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MapLoad()
        ' Runs only when the API is loaded and the map is not yet loaded. After map_loaded the
        ' status becomes e3MAPloaded, so calling MapLoad again does nothing.
        If mStatus <> eStatus.e2APIloaded Then Exit Sub
        WebB.Document.InvokeScript("SetStartPos", {MapStartCoord.Latitude, MapStartCoord.Longitude})
        WebB.Document.InvokeScript("SetStartZoom", {MapStartZoom})
        WebB.Document.InvokeScript("SetMapType", {MapType})
        WebB.Document.InvokeScript("SetMapTypeControlItems", {MapTypeControlItems})
        WebB.Document.InvokeScript("SetMapTypeControlPos", {MapTypeControlPos})
        WebB.Document.InvokeScript("SetZoomControlPos", {MapZoomControlPos})
        WebB.Document.InvokeScript("SetMinZoom", {MapMinZoom})
        WebB.Document.InvokeScript("SetGotoZoom", {MapGotoZoom})

        If MapShowCrossHair Then
            MapAddCrossHair()
        Else
            MapRemoveCrossHair()
        End If
        ' InitMap is called last, after every start setting has been passed to the page. Enum
        ' settings are passed as their integer values, and MapType flags combine as bits, e.g.
        ' eSatellite Or eHybrid = 12.
        WebB.Document.InvokeScript("InitMap")
    End Sub

    ''' <summary>
    ''' Vai alle coordinate iniziali
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MapGotoStartPosAndZoom()
        If mStatus <> eStatus.e3MAPloaded Then Exit Sub

        If MapStartCoord.IsEmpty AndAlso (MapStartAddress IsNot Nothing) AndAlso (MapStartAddress.Length > 0) Then
            MapGeoGoto(MapStartAddress)
        Else
            MapGoTo(MapStartCoord)
        End If
        ' The zoom is applied right away. When the start position comes from an address, the
        ' geocoded move arrives later, after this zoom has been set.
        MapZoom = MapStartZoom
    End Sub
#End Region

#Region "Metodi pubblici"

    ''' <summary>
    ''' Aggorna le dimensioni della mappa dopo eventuali modifiche
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RefreshMap()
        If MapIsLoaded Then
            WebB.Document.InvokeScript("RefreshMap")
        End If
    End Sub

    ''' <summary>
    ''' Calcola i metri fisici contenuti in un pixel considerando la scala attualmente in uso
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CalcMetersPixel(ByVal veProvider As eMapProvider, ByVal vintZoom As Double, ByVal vdblLatitude As Double, Optional ByVal vintScaleValue As Integer = 1) As Double
        Dim mdblScalePixel As Double = 0
        Select Case veProvider
            Case eMapProvider.eGoogle
                ' The constant is the metres per pixel at zoom 0 on the equator. Each zoom step
                ' halves it, and it shrinks with the cosine of the latitude. Example: zoom 10 at
                ' latitude 60 gives 156543.03392 * 0.5 / 1024 ≈ 76.44 m/px, and 38.22 with scale
                ' 2.
                mdblScalePixel = 156543.03392 * Math.Cos(vdblLatitude * Math.PI / 180) / Math.Pow(2, vintZoom)
                ' A larger scale packs more pixels into the same ground area, so each pixel covers
                ' proportionally fewer metres. Values of 1 or less leave the result unchanged.
                If vintScaleValue > 1 Then
                    mdblScalePixel /= vintScaleValue
                End If
        End Select
        Return mdblScalePixel
    End Function
#End Region

End Class
