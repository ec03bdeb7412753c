Imports System.Diagnostics.Process
''' <summary>
''' Entry points that set up and open the player window. Every visible setting is applied before the
''' window is shown.
''' </summary>
Public Module modYTPlayer

    Delegate Sub PlayCallback(ByVal videoID As String)
    Enum eYTPlayerShowMode

        ''' <summary>
        ''' Show the window modally
        ''' </summary>
        ''' <remarks></remarks>
        Modal

        ''' <summary>
        ''' Show the window non-modally
        ''' </summary>
        ''' <remarks></remarks>
        [Normal]

        ''' <summary>
        ''' Show the window non-modally and set the window to stay on top
        ''' </summary>
        ''' <remarks></remarks>
        TopMost
    End Enum
    ''' <summary>
    ''' Port passed by the short overload when the caller gives none.
    ''' </summary>
    Public Const DEFAULT_LOCAL_WEB_SERVER_PORT As Integer = 8082
    ''' <summary>
    ''' Show the YouTube Player window
    ''' </summary>
    ''' <param name="isPlaylist"></param>
    ''' <param name="vintWidth"></param>
    ''' <param name="vintHeight"></param>
    ''' <param name="vstrTitle"></param>
    ''' <param name="vblnAutostart"></param>
    ''' <param name="vobjPlayCallbackFx">A pointer to the function to call after the player has played the video</param>
    ''' <param name="veShowMode"></param>
    ''' <param name="localWebServerPort"></param>
    ''' <remarks></remarks>
    Public Sub ShowYTPlayer(ByVal videoID As String,
                            ByVal isPlaylist As Boolean,
                            ByVal vintWidth As Integer,
                            ByVal vintHeight As Integer,
                            ByVal vstrTitle As String,
                            ByVal vblnAutostart As Boolean,
                            ByVal vobjPlayCallbackFx As PlayCallback,
                            ByVal veShowMode As eYTPlayerShowMode,
                            ByVal localWebServerPort As Integer)
        ' The callback is handed to the form when it is constructed. Every property below is set
        ' before any Show call.
        Dim objfrmYTPlayer As New frmYTPlayer(vobjPlayCallbackFx)
        objfrmYTPlayer.VideoID = videoID
        objfrmYTPlayer.IsPlaylist = isPlaylist
        objfrmYTPlayer.Autostart = vblnAutostart
        objfrmYTPlayer.LocalWebServerPort = localWebServerPort
        objfrmYTPlayer.Width = vintWidth
        objfrmYTPlayer.Height = vintHeight
        ' CenterScreen takes effect when the window is first shown, using the width and height set
        ' above.
        objfrmYTPlayer.StartPosition = FormStartPosition.CenterScreen
        objfrmYTPlayer.Text = vstrTitle
        ' A value outside the three enum members matches no case, so no window is shown.
        Select Case veShowMode
            Case eYTPlayerShowMode.Modal
                objfrmYTPlayer.TopMost = False
                objfrmYTPlayer.ShowInTaskbar = False
                ' ShowDialog blocks the caller until the window closes. The other two modes return
                ' at once.
                objfrmYTPlayer.ShowDialog()
                objfrmYTPlayer.Dispose()
            Case eYTPlayerShowMode.Normal
                objfrmYTPlayer.TopMost = False
                objfrmYTPlayer.ShowInTaskbar = True
                objfrmYTPlayer.Show()
            Case eYTPlayerShowMode.TopMost
                objfrmYTPlayer.TopMost = True
                ' A window that stays on top is also kept off the taskbar.
                objfrmYTPlayer.ShowInTaskbar = False
                objfrmYTPlayer.Show()
        End Select
    End Sub

    ''' <summary>
    ''' Show the YouTube Player window modally
    ''' </summary>
    ''' <param name="videoID"></param>
    ''' <param name="isPlaylist"></param>
    ''' <param name="vintWidth"></param>
    ''' <param name="vintHeight"></param>
    ''' <param name="vstrTitle"></param>
    ''' <param name="vblnAutostart"></param>
    ''' <param name="vobjPlayCallbackFx">A pointer to the function to call after the player has played the video</param>
    ''' <remarks></remarks>
    Public Sub ShowYTPlayer(ByVal videoID As String,
                            ByVal isPlaylist As Boolean,
                            ByVal vintWidth As Integer,
                            ByVal vintHeight As Integer,
                            ByVal vstrTitle As String,
                            ByVal vblnAutostart As Boolean,
                            ByVal vobjPlayCallbackFx As PlayCallback)

        ' The short form is always modal and uses the default port.
        Call ShowYTPlayer(videoID,
                          isPlaylist,
                          vintWidth,
                          vintHeight,
                          vstrTitle,
                          vblnAutostart,
                          vobjPlayCallbackFx,
                          eYTPlayerShowMode.Modal,
                          DEFAULT_LOCAL_WEB_SERVER_PORT)
    End Sub

End Module
