' Hosts a video player control (objPlayer) inside a form. Callers fill the form's properties
' first. When the form is first shown, those values are copied onto the control, the licence is
' applied and the control is initialized. While the form is open, the control's Fullscreen event
' switches the window between borderless maximized and a fixed dialog, and Escape undoes the
' maximized state. Play events go to an optional callback given to the constructor, play errors
' appear in a message box, and closing the form terminates the control.
Option Strict On
Option Explicit On

Public Class frmJWPlayer
    '**************************************************
    '   Costruttore
    '**************************************************
    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        mobjPlayCallbackFx = Nothing

    End Sub
    '****************************************************************
    '   Costruttore
    '   passando una funzione di callback che verra' richiamata
    '   quando la play comincia a suonare
    '****************************************************************
    Public Sub New(ByVal vobjPlayCallbackFx As modJWPlayer.PlayCallback)
        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        mobjPlayCallbackFx = vobjPlayCallbackFx

    End Sub
#Region "Property"
    ''' <summary>
    ''' Set only by the second constructor. It stays Nothing with the parameterless one, and then
    ''' objPlayer_Play does nothing.
    ''' </summary>
    Private mobjPlayCallbackFx As modJWPlayer.PlayCallback = Nothing

    Private _PlayerHostingType As ECJWPlayer.ePlayerLibraryHostingType = ECJWPlayer.ePlayerLibraryHostingType.eSelf
    Public Property PlayerHostingType() As ECJWPlayer.ePlayerLibraryHostingType
        Get
            Return _PlayerHostingType
        End Get
        Set(ByVal value As ECJWPlayer.ePlayerLibraryHostingType)
            _PlayerHostingType = value
        End Set
    End Property

    ''' <summary>
    ''' Single video to play. It stays empty when the form is opened through a playlist overload of
    ''' ShowJWPlayer, which sets Playlist instead.
    ''' </summary>
    Private _VideoURL As String = ""
    Public Property VideoURL() As String
        Get
            Return _VideoURL
        End Get
        Set(ByVal value As String)
            _VideoURL = value
        End Set
    End Property

    Private _Autostart As Boolean = True
    Public Property Autostart() As Boolean
        Get
            Return _Autostart
        End Get
        Set(ByVal value As Boolean)
            _Autostart = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty list. The setter keeps the caller's own list object rather than a new
    ''' one.
    ''' </summary>
    Private _Playlist As New List(Of ECJWPlayer.clsPlaylistItem)
    Public Property Playlist() As List(Of ECJWPlayer.clsPlaylistItem)
        Get
            Return _Playlist
        End Get
        Set(ByVal value As List(Of ECJWPlayer.clsPlaylistItem))
            _Playlist = value
        End Set
    End Property

    ''' <summary>
    ''' These listbar defaults ("none", 180, "extended") are what objPlayer receives from the
    ''' single-video ShowJWPlayer, which never sets them.
    ''' </summary>
    Private _ListbarPosition As String = "none"
    Public Property ListbarPosition() As String
        Get
            Return _ListbarPosition
        End Get
        Set(ByVal value As String)
            _ListbarPosition = value
        End Set
    End Property

    Private _ListbarSize As Integer = 180
    Public Property ListbarSize() As Integer
        Get
            Return _ListbarSize
        End Get
        Set(ByVal value As Integer)
            _ListbarSize = value
        End Set
    End Property


    Private _ListbarLayout As String = "extended"
    Public Property ListbarLayout() As String
        Get
            Return _ListbarLayout
        End Get
        Set(ByVal value As String)
            _ListbarLayout = value
        End Set
    End Property

#End Region ' Property

    '**************************************************
    '   Fase di Terminazione del Player
    '**************************************************
    Private Sub frmJWPlayer_FormClosing(ByVal sender As System.Object, _
                                        ByVal e As System.Windows.Forms.FormClosingEventArgs) _
                                        Handles MyBase.FormClosing
        ' Disattiva il player video.
        Me.objPlayer.Terminate()
    End Sub
    '****************************************************************
    '   Fase di Inizializzazione del Player
    '   (ad oggetto già creato e collocato su form)
    '****************************************************************
    Private Sub frmJWPlayer_Shown(ByVal sender As Object, _
                                  ByVal e As System.EventArgs) _
                                  Handles MyBase.Shown
        ' Lets the form receive key events before the focused child, so the Escape check in
        ' frmJWPlayer_KeyUp still runs while objPlayer has focus.
        Me.KeyPreview = True
        ' Imposta la Licenza del Player.
        objPlayer.VideoURL = Me.VideoURL
        ' Settings reach objPlayer only here, once, at first showing. Changing these form
        ' properties afterwards does not affect the running player.
        objPlayer.Playlist = Me.Playlist
        objPlayer.ListbarPosition = Me.ListbarPosition
        objPlayer.ListbarSize = Me.ListbarSize
        objPlayer.ListbarLayout = Me.ListbarLayout
        objPlayer.Autostart = Me.Autostart
        objPlayer.PlayerHostingType = Me.PlayerHostingType
        ' The licence is applied after every setting is copied and before Initialize.
        objPlayer.SetValvanoLicence()
        ' Inizializza il Player.
        Me.objPlayer.Initialize()
    End Sub

    Private Sub frmJWPlayer_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' Escape acts only on a maximized window, restoring the FixedDialog border and normal
        ' size. In any other state it is ignored.
        If e.KeyCode = Keys.Escape Then
            If Me.WindowState = FormWindowState.Maximized Then
                Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
                Me.WindowState = FormWindowState.Normal
            End If
        End If
    End Sub

    Private Sub objPlayer_Fullscreen(ByVal blnFull As Boolean) Handles objPlayer.Fullscreen
        ' True removes the border before maximizing, so the window fills the screen without a
        ' frame. False restores the same FixedDialog/Normal state that Escape uses.
        If blnFull Then
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
            Me.WindowState = FormWindowState.Maximized
        Else
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
            Me.WindowState = FormWindowState.Normal
        End If
    End Sub
    '**************************************************
    '   Successo del Caricamento del Video
    '**************************************************
    Private Sub objPlayer_Play(ByVal intIndex As Integer) Handles objPlayer.Play
        ' Eventuale chiamata esterna.
        If mobjPlayCallbackFx IsNot Nothing Then
            ' The index from objPlayer is passed on unchanged.
            mobjPlayCallbackFx(intIndex)
        End If
    End Sub
    '**************************************************
    '   Errore durante il Caricamento del Video
    '**************************************************
    Private Sub objPlayer_PlayError(ByVal strError As String) Handles objPlayer.PlayError
        ' ECStringFormat fills the resource template with the player's error text, and a second
        ' resource supplies the box title.
        MsgBox(ECStringFormat(My.Resources.strJWPlayerError12, strError), MsgBoxStyle.Exclamation, My.Resources.strJWPlayerError13)
    End Sub
End Class
