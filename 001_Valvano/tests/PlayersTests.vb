Imports System.Reflection
Imports Valvano

' The video players. Their WebBrowser is inert under Mono (its Version reads 4.0, so both
' players stop at their browser check); what their own code does is tested here.
Public Class PlayersTests

    Private Shared Function Fetch(ByVal strUrl As String) As String
        Using wc As New Net.WebClient With {.Proxy = Nothing, .Encoding = Text.Encoding.UTF8}
            Dim dtEnd As Date = Now.AddSeconds(10)
            Do
                Try
                    Return wc.DownloadString(strUrl)
                Catch ex As Net.WebException When Now < dtEnd
                    Application.DoEvents() : Threading.Thread.Sleep(100)
                End Try
            Loop
        End Using
    End Function

    ' With the slip: ShowYTPlayer took a port and never handed it on.
    <Fact>
    Public Sub YouTubePlayerServesItsPageOnTheGivenPort()
        Dim intPort As Integer
        Dim tl As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        tl.Start() : intPort = CType(tl.LocalEndpoint, Net.IPEndPoint).Port : tl.Stop()

        ShowYTPlayer("dQw4abc", False, 640, 480, "Video", True, Nothing, eYTPlayerShowMode.Normal, intPort)
        Dim frm As frmYTPlayer = Application.OpenForms.OfType(Of frmYTPlayer).Single
        Try
            Assert.Equal("Video", frm.Text)
            Dim pl As ECYouTubePlayer = frm.Controls.OfType(Of ECYouTubePlayer).Single
            Dim strUrl As String = CStr(Priv(pl, "webServerURL"))
            Assert.Matches("^http://localhost:" & intPort & "/[a-z0-9]+/$", strUrl)
            Dim strPage As String = Fetch(strUrl)
            Assert.Contains("videoId: 'dQw4abc',", strPage)
            Assert.Contains("ready=true;event.target.playVideo();}", strPage)
            Assert.DoesNotContain("_PLAYLIST_", strPage)
            pl.IsPlaylist = True
            pl.Autostart = False
            strPage = Fetch(strUrl)
            Assert.Contains("playerVars: { listType: 'playlist', list: 'dQw4abc' },", strPage)
            Assert.Contains("ready=true;}", strPage)
            Assert.DoesNotContain("videoId:", strPage)
            Assert.Equal(ECYouTubePlayer.eInitError.eCantUseHTML5, pl.Initialize())
            pl.VideoID = ""
            Assert.Equal(ECYouTubePlayer.eInitError.eNeedVideoUrl, pl.Initialize())
            ' A port already in use is reported, not left to end in the timeout page.
            Dim tlBusy As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            tlBusy.Start() : pl.LocalWebServerPort = CType(tlBusy.LocalEndpoint, Net.IPEndPoint).Port
            pl.Initialize()
            Dim dtEnd As Date = Now.AddSeconds(5)
            Do While pl.GetLastError() Is Nothing AndAlso Now < dtEnd : Application.DoEvents() : Threading.Thread.Sleep(20) : Loop
            tlBusy.Stop()
            Assert.NotNull(pl.GetLastError())
        Finally
            frm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub JWPlayerBuildsItsPageFromTheTemplateAndTheSettings()
        Dim pl As New ECJWPlayer With {.VideoURL = "http://127.0.0.1/v.mp4", .Autostart = True, .InitialImageURL = "http://127.0.0.1/i.png",
                                       .PlayerHostingType = ECJWPlayer.ePlayerLibraryHostingType.eSelf}
        Assert.Equal(ECJWPlayer.eInitError.eNeedPlayerUrl, pl.Initialize())
        pl.PlayerURL = "http://127.0.0.1/jwplayer.js"
        Assert.Equal(ECJWPlayer.eInitError.eNeedLicenseKey, pl.Initialize())
        pl.PlayerLicenseKey = "LIC"
        Assert.Equal(ECJWPlayer.eInitError.eNeedIE8, pl.Initialize())
        Assert.Contains("4.0", CStr(CallPriv(pl, "GetHtmlError", ECJWPlayer.eInitError.eNeedIE8)))

        Dim strPage As String = CStr(CallPriv(pl, "GetHtml", ECJWPlayer.eRenderingMode.eHTML5))
        Assert.Contains("<script src=""http://127.0.0.1/jwplayer.js""></script>" & vbLf & "<script>jwplayer.key=""LIC"";</script>", strPage.Replace(vbCr, ""))
        Assert.Contains("setup({file: ""http://127.0.0.1/v.mp4"", autostart: true, image: ""http://127.0.0.1/i.png"", primary:""html5""", strPage.Replace("  ", " "))
        Assert.DoesNotMatch("_[A-Z]+_URL_|_PLAYLIST_|_AUTOSTART_|_LICENSE_KEY_", strPage)

        pl.Playlist = VideoPilloleEC700
        pl.ListbarPosition = "right" : pl.ListbarSize = 200 : pl.ListbarLayout = "basic"
        pl.PlayerHostingType = ECJWPlayer.ePlayerLibraryHostingType.eCluod
        pl.Autostart = False
        strPage = CStr(CallPriv(pl, "GetHtml", ECJWPlayer.eRenderingMode.eFlash))
        Assert.Contains("primary:""flash""", strPage)
        Assert.Contains("setup({ playlist: [{sources: [{file: ""RsCwQpYTKc8""}], title: """ & GetVideoPillolaEC700Desc(0) & """, description: """", image: """"},", strPage)
        Assert.Contains("""}], listbar: {position: ""right"", size: 200, layout: ""basic""},", strPage)
        Assert.Equal(24, VideoPilloleEC700.Count)
        Assert.Equal(29, VideoPilloleEC700v8.Count)
        Assert.DoesNotContain("jwplayer.key", strPage)
        Assert.DoesNotContain("file: ""http://127.0.0.1/v.mp4""", strPage)
        Assert.Equal("", GetVideoPillolaEC700Desc(VIDEOPILLOLE_EC700_100_CENED01_ID))
        ' Quotes, backslashes and line breaks in a title or description stay inside their script string.
        pl.Playlist = New List(Of ECJWPlayer.clsPlaylistItem) From {New ECJWPlayer.clsPlaylistItem("v", "Il ""ponte""", "C:\dati" & vbCrLf & "fine", "")}
        strPage = CStr(CallPriv(pl, "GetHtml", ECJWPlayer.eRenderingMode.eHTML5))
        Assert.Contains("title: ""Il \""ponte\"""", description: ""C:\\dati\r\nfine"", image", strPage)
    End Sub

    <Fact>
    Public Sub JWPlayerFormHandsItsSettingsToThePlayer()
        Dim lst As New List(Of ECJWPlayer.clsPlaylistItem) From {New ECJWPlayer.clsPlaylistItem("http://127.0.0.1/a.mp4", "A", "", "")}
        ShowJWPlayer(lst, "bottom", 90, "basic", 500, 400, "Pillole", False, Nothing, eJWPlayerShowMode.Normal)
        Dim frm As frmJWPlayer = Application.OpenForms.OfType(Of frmJWPlayer).Single
        Try
            Application.DoEvents()
            Dim pl As ECJWPlayer = frm.Controls.OfType(Of ECJWPlayer).Single
            Assert.Same(lst, pl.Playlist)
            Assert.Equal({"bottom", "90", "basic", "False"}, {pl.ListbarPosition, pl.ListbarSize.ToString, pl.ListbarLayout, pl.Autostart.ToString})
            Assert.Equal(ECJWPlayer.ePlayerLibraryHostingType.eSelf, pl.PlayerHostingType)
            Assert.True(pl.PlayerURL.Length > 0 AndAlso pl.PlayerLicenseKey.Length > 0)
            Assert.Equal(New Size(500, 400), frm.Size)
        Finally
            frm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PlayerPagesDefineWhatTheCodeFillsAndPolls()
        Dim rm As New Resources.ResourceManager("Valvano.Resources", GetType(ECJWPlayer).Assembly)
        For Each strRes In {"JWPlayerHtml5", "JWPlayerFlash"}
            Dim strPage As String = rm.GetString(strRes)
            For Each strPh In {"_PLAYER_URL_", "_LICENSE_KEY_", "_VIDEO_URL_", "_PLAYLIST_", "_AUTOSTART_", "_IMAGE_URL_",
                               "function getReady(", "function getRenderingMode(", "function getFullscreen(", "function getPlayIndex(",
                               "function getPlayError(", "function getState("}
                Assert.Contains(strPh, strPage)
            Next
        Next
        Dim strYT As String = rm.GetString("YouTubePlayerHtml")
        For Each strPh In {"_VIDEO_ID_", "_PLAYLIST_", "_AUTOSTART_", "function getReady(", "function getState(", "function getPlayError(",
                           "function getVideoUrl(", "function getPlayerWidth("}
            Assert.Contains(strPh, strYT)
        Next
    End Sub
End Class
