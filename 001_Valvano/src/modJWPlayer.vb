' Opens frmJWPlayer windows and supplies the fixed video lists shown in them. Each ShowJWPlayer
' overload creates a new form, copies its arguments into the form's properties and shows it. In
' modal mode the call blocks until the window closes and then disposes the form; in modeless mode
' it returns at once. The two playlist properties build their lists on first read, taking each
' title from a description array indexed by the VIDEOPILLOLE_EC700_*_ID constants, and return the
' same list object afterwards. GetVideoPillolaEC700Desc reads that array with a range check, and
' PlayCallback is the delegate the form uses to report playback starts.
Option Strict On
Option Explicit On

Public Module modJWPlayer

    ' Costanti che identificano le pillole EC700 (mailing ottobre 2014).
    Public Const VIDEOPILLOLE_EC700_PLAYLIST_ID As Integer = -1
    ''' <summary>
    ''' IDs 0 to 28 are zero-based positions in mastrVideoPilloleEC700Desc, so ID n selects
    ''' strVideoPill(n+1)Desc. For example, ID 0 gives strVideoPill01Desc and ID 28 gives
    ''' strVideoPill29Desc. Renumbering a constant changes the title of every playlist item that
    ''' uses it.
    ''' </summary>
    Public Const VIDEOPILLOLE_EC700_01_PONTI_TERMICI_ID As Integer = 0
    Public Const VIDEOPILLOLE_EC700_02_RES_LIM_ID As Integer = 1
    Public Const VIDEOPILLOLE_EC700_03_SERRE_ID As Integer = 2
    Public Const VIDEOPILLOLE_EC700_04_CAP_TERM_ID As Integer = 3
    Public Const VIDEOPILLOLE_EC700_05_CORR_POTENZA_ID As Integer = 4
    Public Const VIDEOPILLOLE_EC700_06_MATERIALI_ARC_US_ID As Integer = 5
    Public Const VIDEOPILLOLE_EC700_07_CONDENSA_ID As Integer = 6
    Public Const VIDEOPILLOLE_EC700_08_VENTILAZIONE_ID As Integer = 7
    Public Const VIDEOPILLOLE_EC700_09_VICINI_ID As Integer = 8
    Public Const VIDEOPILLOLE_EC700_10_STAGIONE_CALCOLO_ID As Integer = 9
    Public Const VIDEOPILLOLE_EC700_11_IMPIANTO_ID As Integer = 10
    Public Const VIDEOPILLOLE_EC700_12_CONTABILIZZAZIONE_ID As Integer = 11
    Public Const VIDEOPILLOLE_EC700_13_TEMP_MEDIA_ID As Integer = 12
    Public Const VIDEOPILLOLE_EC700_14_CARICHI_ID As Integer = 13
    Public Const VIDEOPILLOLE_EC700_15_PCAL_SORG_FREDDA_ID As Integer = 14
    Public Const VIDEOPILLOLE_EC700_16_PCAL_SORG_CALDA_ID As Integer = 15
    Public Const VIDEOPILLOLE_EC700_17_PCAL_CALCOLO_ID As Integer = 16
    Public Const VIDEOPILLOLE_EC700_18_VENTILAZIONE_PORTATE_ID As Integer = 17
    Public Const VIDEOPILLOLE_EC700_19_RENDIMENTO_MEDIO_ID As Integer = 18
    Public Const VIDEOPILLOLE_EC700_20_PCAL_RINNOVABILE_ID As Integer = 19
    Public Const VIDEOPILLOLE_EC700_21_FABBISOGNO_UTILE_ID As Integer = 20
    Public Const VIDEOPILLOLE_EC700_22_FATTORE_CONV_ID As Integer = 21
    Public Const VIDEOPILLOLE_EC700_23_TOTALI_ENERGIA_PRIMARIA_ID As Integer = 22
    ''' <summary>
    ''' IDs 0 to 23 are the ones VideoPilloleEC700 uses. IDs 24 to 28 appear only in
    ''' VideoPilloleEC700v8.
    ''' </summary>
    Public Const VIDEOPILLOLE_EC700_24_COGENERATORE_ID As Integer = 23
    Public Const VIDEOPILLOLE_EC700_25_INTEGRAZIONE_ID As Integer = 24
    Public Const VIDEOPILLOLE_EC700_26_TRASPORTO_ID As Integer = 25
    Public Const VIDEOPILLOLE_EC700_27_ENERGIA_PRIMARIA_ID As Integer = 26
    Public Const VIDEOPILLOLE_EC700_28_EDIFICI_NO_IMPIANTO_ID As Integer = 27
    ''' <summary>
    ''' This is the highest valid index, since the array has exactly 29 entries. An ID of 29 used to
    ''' index the array directly, as the playlist properties do, would throw
    ''' IndexOutOfRangeException.
    ''' </summary>
    Public Const VIDEOPILLOLE_EC700_29_MOLD_SIMULATOR_ID As Integer = 28

    ' Costanti che identificano le pillole CENED (maggio 2018).
    Public Const VIDEOPILLOLE_EC700_100_CENED01_ID As Integer = 100
    ''' <summary>
    ''' The CENED IDs 100 to 102 are not positions in the description array, so
    ''' GetVideoPillolaEC700Desc returns an empty string for them. Each one carries its own URL and
    ''' description constant instead.
    ''' </summary>
    Public Const VIDEOPILLOLE_EC700_100_CENED01_URL As String = "https://www.videos.example/assets/Uploads/videopillole/EC700/CENED-01.mp4"
    Public Const VIDEOPILLOLE_EC700_100_CENED01_DESC As String = "Impostazione del lavoro di EC700 e compilazione dei dati aggiuntivi per CENED"
    Public Const VIDEOPILLOLE_EC700_101_CENED02_ID As Integer = 101
    Public Const VIDEOPILLOLE_EC700_101_CENED02_URL As String = "https://www.videos.example/assets/Uploads/videopillole/EC700/CENED-02.mp4"
    Public Const VIDEOPILLOLE_EC700_101_CENED02_DESC As String = "Trasferimento del lavoro a ExampleSoft e ricezione del file XML"
    Public Const VIDEOPILLOLE_EC700_102_CENED03_ID As Integer = 102
    Public Const VIDEOPILLOLE_EC700_102_CENED03_URL As String = "https://www.videos.example/assets/Uploads/videopillole/EC700/CENED-03.mp4"
    Public Const VIDEOPILLOLE_EC700_102_CENED03_DESC As String = "Importazione del file XML in CENED e corrispondenza dei dati tra i due software"

    ''' <summary>
    ''' Titles are listed in the same order as ID constants 0 to 28. The resource strings are read
    ''' once, when the module's fields are initialized on first use of the module, and kept from
    ''' then on.
    ''' </summary>
    Private mastrVideoPilloleEC700Desc() As String = {My.Resources.strVideoPill01Desc, _
                                                      My.Resources.strVideoPill02Desc, _
                                                      My.Resources.strVideoPill03Desc, _
                                                      My.Resources.strVideoPill04Desc, _
                                                      My.Resources.strVideoPill05Desc, _
                                                      My.Resources.strVideoPill06Desc, _
                                                      My.Resources.strVideoPill07Desc, _
                                                      My.Resources.strVideoPill08Desc, _
                                                      My.Resources.strVideoPill09Desc, _
                                                      My.Resources.strVideoPill10Desc, _
                                                      My.Resources.strVideoPill11Desc, _
                                                      My.Resources.strVideoPill12Desc, _
                                                      My.Resources.strVideoPill13Desc, _
                                                      My.Resources.strVideoPill14Desc, _
                                                      My.Resources.strVideoPill15Desc, _
                                                      My.Resources.strVideoPill16Desc, _
                                                      My.Resources.strVideoPill17Desc, _
                                                      My.Resources.strVideoPill18Desc, _
                                                      My.Resources.strVideoPill19Desc, _
                                                      My.Resources.strVideoPill20Desc, _
                                                      My.Resources.strVideoPill21Desc, _
                                                      My.Resources.strVideoPill22Desc, _
                                                      My.Resources.strVideoPill23Desc, _
                                                      My.Resources.strVideoPill24Desc, _
                                                      My.Resources.strVideoPill25Desc, _
                                                      My.Resources.strVideoPill26Desc, _
                                                      My.Resources.strVideoPill27Desc, _
                                                      My.Resources.strVideoPill28Desc, _
                                                      My.Resources.strVideoPill29Desc}

    ' Playlist con le pillole EC700 (mailing ottobre 2014).
    Private mlstPilloleEC700 As List(Of ECJWPlayer.clsPlaylistItem) = Nothing
    ' Playlist con le pillole EC700 V8.
    Private mlstPilloleEC700v8 As List(Of ECJWPlayer.clsPlaylistItem) = Nothing
#Region "Visualizza video con nuova istanza di Form"
    ' ***********************************************************************
    '   Visualizza un video tramite l'avvio di un nuovo Form.
    ' ***********************************************************************
    Public Sub ShowJWPlayer(ByVal vstrVideoURL As String, _
                            ByVal vintWidth As Integer, _
                            ByVal vintHeight As Integer, _
                            ByVal vstrTitle As String, _
                            ByVal vblnAutostart As Boolean, _
                            ByVal vobjPlayCallbackFx As PlayCallback)
        ' Apre il video in una finestra dedicata (in modo modale)
        Dim mfrmJWPlayer As New frmJWPlayer(vobjPlayCallbackFx)

        ' Imposta il link da visualizzare.
        mfrmJWPlayer.VideoURL = vstrVideoURL

        ' Imposta se inizia subito a leggere oppure no.
        mfrmJWPlayer.Autostart = vblnAutostart

        ' Configura le dimesioni dello Form.
        mfrmJWPlayer.Width = vintWidth
        ' Size and start position are set before showing, so the window opens at this size,
        ' centred on the screen.
        mfrmJWPlayer.Height = vintHeight
        mfrmJWPlayer.StartPosition = FormStartPosition.CenterScreen

        ' Configura il titolo dello Form.
        mfrmJWPlayer.Text = vstrTitle

        ' Visualizza in modo modale.
        mfrmJWPlayer.ShowDialog()
        ' A form shown with ShowDialog is only hidden when closed, not disposed, so it is disposed
        ' here after ShowDialog returns. The form's FormClosing handler has already terminated the
        ' player by that point.
        mfrmJWPlayer.Dispose()

    End Sub
    ' ***********************************************************************
    '   Visualizza un playlist tramite l'avvio di un nuovo Form.
    ' ***********************************************************************
    Public Sub ShowJWPlayer(ByVal vlstPlaylist As List(Of ECJWPlayer.clsPlaylistItem), _
                            ByVal vstrListbarPosition As String, _
                            ByVal vintListbarSize As Integer, _
                            ByVal vstrListbarLayout As String, _
                            ByVal vintWidth As Integer, _
                            ByVal vintHeight As Integer, _
                            ByVal vstrTitle As String, _
                            ByVal vblnAutostart As Boolean, _
                            ByVal vobjPlayCallbackFx As PlayCallback)
        ' Forwards every argument unchanged and adds Modal as the show mode.
        ShowJWPlayer(vlstPlaylist, _
                     vstrListbarPosition, vintListbarSize, vstrListbarLayout, _
                     vintWidth, vintHeight, vstrTitle, vblnAutostart, _
                     vobjPlayCallbackFx, eJWPlayerShowMode.Modal)
    End Sub
    ''' <summary>
    ''' Modal blocks the caller until the window closes. Normal and TopMost return immediately, and
    ''' TopMost keeps the window above non-topmost windows.
    ''' </summary>
    Public Enum eJWPlayerShowMode
        Modal
        Normal
        TopMost
    End Enum
    ''' <summary>
    ''' The caller's list is handed to the form as is, and the form keeps that same object.
    ''' veShowMode decides whether the call blocks, whether the window gets a taskbar entry and who
    ''' disposes the form.
    ''' </summary>
    Public Sub ShowJWPlayer(ByVal vlstPlaylist As List(Of ECJWPlayer.clsPlaylistItem), _
                            ByVal vstrListbarPosition As String, _
                            ByVal vintListbarSize As Integer, _
                            ByVal vstrListbarLayout As String, _
                            ByVal vintWidth As Integer, _
                            ByVal vintHeight As Integer, _
                            ByVal vstrTitle As String, _
                            ByVal vblnAutostart As Boolean, _
                            ByVal vobjPlayCallbackFx As PlayCallback, _
                            ByVal veShowMode As eJWPlayerShowMode)

        ' Apre il video in una finestra dedicata
        Dim mfrmJWPlayer As New frmJWPlayer(vobjPlayCallbackFx)

        ' Imposta la Playlist.
        mfrmJWPlayer.Playlist = vlstPlaylist

        ' Imposta il posizionamento della Listbar.
        mfrmJWPlayer.ListbarPosition = vstrListbarPosition
        ' Listbar values are not checked here. The form forwards them to objPlayer when it is
        ' first shown.
        mfrmJWPlayer.ListbarSize = vintListbarSize
        mfrmJWPlayer.ListbarLayout = vstrListbarLayout

        ' Imposta se inizia subito a leggere oppure no.
        mfrmJWPlayer.Autostart = vblnAutostart

        ' Configura le dimesioni dello Form.
        mfrmJWPlayer.Width = vintWidth
        mfrmJWPlayer.Height = vintHeight
        ' CenterScreen takes effect only because it is set before Show or ShowDialog.
        mfrmJWPlayer.StartPosition = FormStartPosition.CenterScreen

        ' Configura il titolo dello Form.
        mfrmJWPlayer.Text = vstrTitle

        ' Effettua la visualizzazione del Form secondo il tipo scelto.
        Select Case veShowMode
            ' Modal windows are kept off the taskbar, block until closed and are disposed here
            ' afterwards.
            Case eJWPlayerShowMode.Modal
                mfrmJWPlayer.TopMost = False
                mfrmJWPlayer.ShowInTaskbar = False
                mfrmJWPlayer.ShowDialog()
                mfrmJWPlayer.Dispose()
            ' Normal windows get their own taskbar entry and Show returns at once. Windows Forms
            ' disposes a modeless form when it is closed, so there is no Dispose here.
            Case eJWPlayerShowMode.Normal
                mfrmJWPlayer.TopMost = False
                mfrmJWPlayer.ShowInTaskbar = True
                mfrmJWPlayer.Show()
            ' TopMost windows stay above other windows and are kept off the taskbar; like Normal,
            ' the call returns at once. A veShowMode outside these three cases matches no branch,
            ' so the form is created but never shown.
            Case eJWPlayerShowMode.TopMost
                mfrmJWPlayer.TopMost = True
                mfrmJWPlayer.ShowInTaskbar = False
                mfrmJWPlayer.Show()
        End Select


    End Sub
#End Region
#Region "VideoPillole"
    ' ***********************************************************************
    '   Ritorna la Playlist con le Video-Pillole EC700 (2014).
    ' ***********************************************************************
    Public ReadOnly Property VideoPilloleEC700() As List(Of ECJWPlayer.clsPlaylistItem)
        Get
            ' Verifica se deve inizializzare la posizione (lo fa solo la prima volta).
            If mlstPilloleEC700 Is Nothing Then
                ' The list is built only on the first read, and later reads return this same
                ' object. An item a caller adds or removes therefore stays changed for every later
                ' caller.
                mlstPilloleEC700 = New List(Of ECJWPlayer.clsPlaylistItem)
                ' Each item takes an identifier string, a title looked up by ID constant, and two
                ' empty strings. The order of the Add calls is the order of the list.
                mlstPilloleEC700.Add(New ECJWPlayer.clsPlaylistItem("RsCwQpYTKc8", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_01_PONTI_TERMICI_ID), "", ""))
                mlstPilloleEC700.Add(New ECJWPlayer.clsPlaylistItem("qXROx2NeKFg", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_02_RES_LIM_ID), "", ""))
                mlstPilloleEC700.Add(New ECJWPlayer.clsPlaylistItem("FmRf8wGdCp4", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_03_SERRE_ID), "", ""))
                mlstPilloleEC700.Add(New ECJWPlayer.clsPlaylistItem("UcAiTzTgk1w", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_04_CAP_TERM_ID), "", ""))
                mlstPilloleEC700.Add(New ECJWPlayer.clsPlaylistItem("54AZjAPoHCY", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_05_CORR_POTENZA_ID), "", ""))
                mlstPilloleEC700.Add(New ECJWPlayer.clsPlaylistItem("0uNFsAVbbig", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_06_MATERIALI_ARC_US_ID), "", ""))
                mlstPilloleEC700.Add(New ECJWPlayer.clsPlaylistItem("yaEjTQGldl8", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_07_CONDENSA_ID), "", ""))
                mlstPilloleEC700.Add(New ECJWPlayer.clsPlaylistItem("rzGb2y5VBcw", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_08_VENTILAZIONE_ID), "", ""))
                mlstPilloleEC700.Add(New ECJWPlayer.clsPlaylistItem("_0Cloe47kD4", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_09_VICINI_ID), "", ""))
                mlstPilloleEC700.Add(New ECJWPlayer.clsPlaylistItem("jLwShVq-Ydc", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_10_STAGIONE_CALCOLO_ID), "", ""))
                mlstPilloleEC700.Add(New ECJWPlayer.clsPlaylistItem("sgs7zMyl99k", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_11_IMPIANTO_ID), "", ""))
                mlstPilloleEC700.Add(New ECJWPlayer.clsPlaylistItem("rdr8l4SMg1E", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_12_CONTABILIZZAZIONE_ID), "", ""))
                mlstPilloleEC700.Add(New ECJWPlayer.clsPlaylistItem("Lx5CIRHHb5s", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_13_TEMP_MEDIA_ID), "", ""))
                mlstPilloleEC700.Add(New ECJWPlayer.clsPlaylistItem("53ABWUe2M4Y", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_14_CARICHI_ID), "", ""))
                mlstPilloleEC700.Add(New ECJWPlayer.clsPlaylistItem("ZIZBbFwCPWk", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_15_PCAL_SORG_FREDDA_ID), "", ""))
                mlstPilloleEC700.Add(New ECJWPlayer.clsPlaylistItem("UMusmYUV2cg", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_16_PCAL_SORG_CALDA_ID), "", ""))
                mlstPilloleEC700.Add(New ECJWPlayer.clsPlaylistItem("uCsaGw_DooE", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_17_PCAL_CALCOLO_ID), "", ""))
                mlstPilloleEC700.Add(New ECJWPlayer.clsPlaylistItem("XgHJC2-IRV4", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_18_VENTILAZIONE_PORTATE_ID), "", ""))
                mlstPilloleEC700.Add(New ECJWPlayer.clsPlaylistItem("iVFCgp5sXxs", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_19_RENDIMENTO_MEDIO_ID), "", ""))
                mlstPilloleEC700.Add(New ECJWPlayer.clsPlaylistItem("XbIY5lEGmQU", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_20_PCAL_RINNOVABILE_ID), "", ""))
                mlstPilloleEC700.Add(New ECJWPlayer.clsPlaylistItem("pJjoWVZmq54", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_21_FABBISOGNO_UTILE_ID), "", ""))
                mlstPilloleEC700.Add(New ECJWPlayer.clsPlaylistItem("dvz4Xn37PBs", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_22_FATTORE_CONV_ID), "", ""))
                mlstPilloleEC700.Add(New ECJWPlayer.clsPlaylistItem("4Be5EIxMBrk", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_23_TOTALI_ENERGIA_PRIMARIA_ID), "", ""))
                ' This is the 24th and last item, ID 23. The titles for IDs 24 to 28 are not used
                ' in this list.
                mlstPilloleEC700.Add(New ECJWPlayer.clsPlaylistItem("ctI24pAGFiE", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_24_COGENERATORE_ID), "", ""))
            End If

            ' Ritorna la playlist.
            Return mlstPilloleEC700

        End Get
    End Property
    ' ***********************************************************************
    '   Ritorna la Playlist con le Video-Pillole EC700 V8
    ' ***********************************************************************
    Public ReadOnly Property VideoPilloleEC700v8() As List(Of ECJWPlayer.clsPlaylistItem)
        Get
            ' Verifica se deve inizializzare la posizione (lo fa solo la prima volta).
            If mlstPilloleEC700v8 Is Nothing Then
                ' Built lazily like VideoPilloleEC700, but with all 29 IDs in order from 0 to 28.
                mlstPilloleEC700v8 = New List(Of ECJWPlayer.clsPlaylistItem)
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("y5d4MfHLlUU", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_01_PONTI_TERMICI_ID), "", ""))
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("6kzCk2UugGI", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_02_RES_LIM_ID), "", ""))
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("Fjkb5dj1F6I", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_03_SERRE_ID), "", ""))
                ' Some identifiers match the older list and others differ. The two properties
                ' still build separate List objects and separate item objects, so changing one
                ' list leaves the other untouched.
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("UcAiTzTgk1w", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_04_CAP_TERM_ID), "", ""))
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("54AZjAPoHCY", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_05_CORR_POTENZA_ID), "", ""))
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("0uNFsAVbbig", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_06_MATERIALI_ARC_US_ID), "", ""))
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("22ga1pUJC-8", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_07_CONDENSA_ID), "", ""))
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("rzGb2y5VBcw", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_08_VENTILAZIONE_ID), "", ""))
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("_0Cloe47kD4", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_09_VICINI_ID), "", ""))
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("jLwShVq-Ydc", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_10_STAGIONE_CALCOLO_ID), "", ""))
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("wNVirhEbjKw", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_11_IMPIANTO_ID), "", ""))
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("AhwwicZYTHk", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_12_CONTABILIZZAZIONE_ID), "", ""))
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("Lx5CIRHHb5s", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_13_TEMP_MEDIA_ID), "", ""))
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("53ABWUe2M4Y", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_14_CARICHI_ID), "", ""))
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("ZIZBbFwCPWk", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_15_PCAL_SORG_FREDDA_ID), "", ""))
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("UMusmYUV2cg", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_16_PCAL_SORG_CALDA_ID), "", ""))
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("uCsaGw_DooE", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_17_PCAL_CALCOLO_ID), "", ""))
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("XgHJC2-IRV4", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_18_VENTILAZIONE_PORTATE_ID), "", ""))
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("iVFCgp5sXxs", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_19_RENDIMENTO_MEDIO_ID), "", ""))
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("tQeACij0QeI", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_20_PCAL_RINNOVABILE_ID), "", ""))
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("pJjoWVZmq54", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_21_FABBISOGNO_UTILE_ID), "", ""))
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("Y5AF6K9uaS4", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_22_FATTORE_CONV_ID), "", ""))
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("L2Dc4dAZBIA", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_23_TOTALI_ENERGIA_PRIMARIA_ID), "", ""))
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("RKyx8Lqis8I", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_24_COGENERATORE_ID), "", ""))
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("n6hzcxWg5W4", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_25_INTEGRAZIONE_ID), "", ""))
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("XT0QDd0Y3Ao", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_26_TRASPORTO_ID), "", ""))
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("eGGbAkpiCOY", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_27_ENERGIA_PRIMARIA_ID), "", ""))
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("-KwsD0Ppk8s", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_28_EDIFICI_NO_IMPIANTO_ID), "", ""))
                ' ID 28 is the array's upper bound, so this list uses every description entry
                ' exactly once.
                mlstPilloleEC700v8.Add(New ECJWPlayer.clsPlaylistItem("slAo5QviJXA", mastrVideoPilloleEC700Desc(VIDEOPILLOLE_EC700_29_MOLD_SIMULATOR_ID), "", ""))
            End If

            ' Ritorna la playlist.
            Return mlstPilloleEC700v8

        End Get
    End Property
    ''' <summary>
    ''' Returns the title for an ID, or an empty string when the ID is not a valid array index. It
    ''' never throws for out-of-range input.
    ''' </summary>
    Public Function GetVideoPillolaEC700Desc(ByVal vintIDPillola As Integer) As String

        ' Verifica la correttezza dell'argomento proposto.
        Dim mstrDesc As String = ""

        ' The bounds come from the array itself (0 and 28), so the check follows the array if
        ' entries are added. For example, 5 gives strVideoPill06Desc, while
        ' VIDEOPILLOLE_EC700_PLAYLIST_ID (-1) and CENED ID 100 both fail the check and return "".
        If vintIDPillola >= mastrVideoPilloleEC700Desc.GetLowerBound(0) AndAlso
            vintIDPillola <= mastrVideoPilloleEC700Desc.GetUpperBound(0) Then
            ' Ritorna la descrizione della Video-Pillola.
            mstrDesc = mastrVideoPilloleEC700Desc(vintIDPillola)
        End If

        ' Ritorna la il risultato calcolato.
        Return mstrDesc

    End Function

#End Region ' VideoPillole

    ''' <summary>
    ''' The form calls this with the index objPlayer reports when playback starts. Passing Nothing
    ''' to ShowJWPlayer means no call is made.
    ''' </summary>
    Public Delegate Sub PlayCallback(ByVal vintIndex As Integer)

End Module
