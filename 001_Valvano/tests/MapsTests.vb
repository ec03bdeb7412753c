Imports System.Security.Cryptography
Imports Valvano

' The local stand-in (stubs/MapServer) for the static map service and the HTTP proxy, started for
' this class on 127.0.0.1 with proxy login "utente"/"segreta", and stopped after it.
Public Class MapServerFixture
    Implements IDisposable
    Public ReadOnly Srv As New MapServer.Server(0, "utente", "segreta")
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "maps-" & Guid.NewGuid.ToString("N"))

    ''' <summary>Points the settings at a temp folder and writes Ec-Menu [Options] through the code.</summary>
    Public Sub Settings(ByVal strMapPath As String)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Dir)
        Dim pm As New ProxyManager With {.Type = ProxyManager.eProxyType.eUserProxy, .Address = "127.0.0.1", .Port = Srv.Port,
                                         .NeedCredentials = True, .Login = "utente", .Password = "segreta"}
        Assert.True(pm.SaveToIni())
        EcSystem.IniSet(ProxyManager.INI_FILE, ProxyManager.INI_OPTS, "StaticMapUrl", "http://127.0.0.1:" & Srv.Port & strMapPath)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Srv.Stop()
        Try : IO.Directory.Delete(Dir, True) : Catch : End Try
    End Sub
End Class

' UecMaps and ProxyManager's proxy test.
Public Class MapsTests
    Implements IClassFixture(Of MapServerFixture)
    Private ReadOnly mFx As MapServerFixture

    Public Sub New(ByVal fx As MapServerFixture)
        mFx = fx
    End Sub

    Private Function Download(ByVal blnArea As Boolean, ByVal auth As UecMaps.MapsAuthData, ByVal req As UecMaps.StaticMapRequestSettings,
                              ByRef strError As String) As UecMaps.StaticMapData
        Dim frm As New Form
        frm.CreateControl()
        Dim handle = frm.Handle
        Dim res As UecMaps.StaticMapData = Nothing, blnDone As Boolean, strErr As String = Nothing
        Dim cb As New UecMaps.StaticMapCompleteCallBack(Sub(o, d, s)
                                                             res = d : strErr = s : blnDone = True
                                                         End Sub)
        Dim ar As UecMaps.AsyncDownloadResult
        If blnArea Then
            ar = UecMaps.BeginGetStaticMapArea(frm, cb, auth, UecMaps.eMapType.eRoadmap, New UecMaps.CoordBounds("45.5", "9.25", "45.4", "-9.1"), req)
        Else
            ar = UecMaps.BeginGetStaticMap(frm, cb, auth, UecMaps.eMapType.eSatellite, New UecMaps.Coordinate(45.4642, 9.19), 12, req)
        End If
        Assert.True(ar.DownloadStartResult)
        Dim dtEnd As Date = Now.AddSeconds(30)
        Do While Not blnDone AndAlso Now < dtEnd
            Application.DoEvents() : Threading.Thread.Sleep(10)
        Loop
        frm.Dispose()
        Assert.True(blnDone)
        strError = strErr
        Return res
    End Function

    Private Function LastRequest() As String
        SyncLock mFx.Srv.Requests
            Return mFx.Srv.Requests.Last
        End SyncLock
    End Function

    <Fact>
    Public Sub StaticMapIsSignedAndDownloadedFromTheLocalServer()
        mFx.Settings("/maps/api/staticmap")
        Dim strKey As String = "c2VncmV0by1kaS1maXJtYQ_-"
        Dim strErr As String = Nothing
        Dim data = Download(False, New UecMaps.MapsAuthData(UecMaps.eMapProvider.eGoogle, "CHIAVE", strKey),
                            New UecMaps.StaticMapRequestSettings(New Size(320, 200), UecMaps.eMapImageFormat.ePNG32, 2), strErr)
        Assert.Equal("", strErr)
        Assert.Equal(New Size(640, 400), data.Bmp.Size)
        Assert.Equal(Color.DarkGreen.ToArgb, data.Bmp.GetPixel(600, 380).ToArgb)
        Assert.Equal(UecMaps.CalcMetersPixel(UecMaps.eMapProvider.eGoogle, 12, 45.4642, 2), data.MetersPixel)
        Dim strLine As String = LastRequest()
        Dim strPath As String = "/maps/api/staticmap?maptype=satellite&center=45.464200,9.190000&zoom=12&size=320x200&scale=2&format=png32&key=CHIAVE"
        ' The proxy setting is read, but the runtime sends loopback addresses past any proxy.
        Assert.StartsWith("GET " & strPath & "&signature=", strLine)
        Dim hmac As New HMACSHA1(Convert.FromBase64String(strKey.Replace("-", "+").Replace("_", "/")))
        Dim strSig As String = Convert.ToBase64String(hmac.ComputeHash(Text.Encoding.ASCII.GetBytes(strPath))).Replace("+", "-").Replace("/", "_")
        Assert.Contains("&signature=" & strSig & " ", strLine)

        ' Area request, client id, size and scale out of range: clamped to 2048 x 2048 at scale 1.
        data = Download(True, New UecMaps.MapsAuthData("CLIENTE", "", UecMaps.eMapProvider.eGoogle),
                        New UecMaps.StaticMapRequestSettings(New Size(3000, 100), UecMaps.eMapImageFormat.eJPEG, 3), strErr)
        Assert.Equal(New Size(2048, 2048), data.Bmp.Size)
        Assert.Equal(0.0, data.MetersPixel)
        Assert.Contains("maptype=roadmap&visible=45.500000,9.250000%7C45.400000,-9.100000&size=2048x2048&scale=1&format=jpg-baseline&client=CLIENTE ", LastRequest().Replace("|", "%7C"))
    End Sub

    <Fact>
    Public Sub StaticMapErrorsComeBackThroughTheCallback()
        mFx.Settings("/maps/api/nomap")
        Dim strErr As String = Nothing
        Dim data = Download(False, New UecMaps.MapsAuthData(UecMaps.eMapProvider.eGoogle, "CHIAVE", ""),
                            New UecMaps.StaticMapRequestSettings(New Size(100, 100), UecMaps.eMapImageFormat.ePNG8), strErr)
        Assert.Null(data.Bmp)
        Assert.Equal("Errore durante lo scaricamento della mappa.", strErr)
        Dim frm As New Form
        Dim ar = UecMaps.BeginGetStaticMap(frm, Sub(o, d, s)
                                                End Sub, New UecMaps.MapsAuthData(UecMaps.eMapProvider.eGoogle, "CHIAVE", "non base64!"),
                                           UecMaps.eMapType.eRoadmap, New UecMaps.Coordinate(1, 1), 3, New UecMaps.StaticMapRequestSettings(New Size(10, 10), UecMaps.eMapImageFormat.ePNG8))
        Assert.False(ar.DownloadStartResult)
        ar = UecMaps.BeginGetStaticMap(frm, Nothing, New UecMaps.MapsAuthData(UecMaps.eMapProvider.eNone, "CHIAVE", ""),
                                       UecMaps.eMapType.eRoadmap, New UecMaps.Coordinate(1, 1), 3, New UecMaps.StaticMapRequestSettings())
        Assert.False(ar.DownloadStartResult)
    End Sub

    ' Through the local proxy: 200 with the right credentials, 407 without.
    <Fact>
    Public Sub ProxyTestGoesThroughTheLocalProxy()
        Dim pm As New ProxyManager With {.Type = ProxyManager.eProxyType.eUserProxy, .Address = "127.0.0.1", .Port = mFx.Srv.Port,
                                         .NeedCredentials = True, .Login = "utente", .Password = "segreta"}
        Assert.True(pm.TestProxy())
        Assert.Equal("OK", pm.LastTestResult)
        Assert.Equal("GET http://www.google.com/ HTTP/1.1", LastRequest())
        pm.Password = "sbagliata"
        Assert.False(pm.TestProxy())
        Assert.Equal("Le credenziali di accesso specificate non sono valide!", pm.LastTestResult)
        pm.NeedCredentials = False
        Assert.False(pm.TestProxy())
        Assert.Equal("Il server proxy richiede le credenziali di accesso.", pm.LastTestResult)
    End Sub

    ' Coordinates text and metres per pixel, with the slip: a leading sign was dropped.
    <Fact>
    Public Sub CoordinatesAndMetersPerPixel()
        Assert.Equal(-12.5, UecMaps.Coordinate.StringToDouble("-12.5"))
        Assert.Equal(0.0, UecMaps.Coordinate.StringToDouble("45,5"))
        Dim c As New UecMaps.Coordinate("45.1234567", "-9")
        Assert.Equal("45.123457, -9.000000", c.ToString)
        Dim b As New UecMaps.CoordBounds("1", "2", "-3", "-4")
        Assert.Equal("1.000000, 2.000000--3.000000, -4.000000", b.ToString)
        Assert.False(b.IsEmpty)
        Assert.True(UecMaps.Coordinate.Empty.IsEmpty)
        Assert.Equal(76.437, UecMaps.CalcMetersPixel(UecMaps.eMapProvider.eGoogle, 10, 60), 3)
        Assert.Equal(38.219, UecMaps.CalcMetersPixel(UecMaps.eMapProvider.eGoogle, 10, -60, 2), 3)
        Assert.Equal(156543.03392, UecMaps.CalcMetersPixel(UecMaps.eMapProvider.eGoogle, 0, 0), 5)
        Assert.Equal(0.0, UecMaps.CalcMetersPixel(UecMaps.eMapProvider.eNone, 10, 60))
        Assert.Equal(New Size(512, 512), UecMaps.StaticMapMaxPixelSize(UecMaps.eMapProvider.eGoogle, 4))
    End Sub

    ' The interactive map: the page it loads and what the control does before the page reports in,
    ' with the slip: MapAPILoad tested the old ClientID instead of the argument's.
    <Fact>
    Public Sub InteractiveMapWaitsForThePageAndChecksItsArguments()
        Dim m As New UecMaps
        Assert.Throws(Of ArgumentNullException)(Sub() m.MapAPILoad(New UecMaps.MapsAuthData(UecMaps.eMapProvider.eGoogle, "CHIAVE", "") With {.ClientID = Nothing}))
        Assert.Throws(Of ArgumentNullException)(Sub() m.MapAPILoad(New UecMaps.MapsAuthData(UecMaps.eMapProvider.eGoogle, Nothing, "")))
        Dim frm As New Form
        frm.Controls.Add(m)
        frm.Show()
        Try
            m.MapAPILoad(New UecMaps.MapsAuthData(UecMaps.eMapProvider.eGoogle, "CHIAVE", ""))
            Assert.Equal(UecMaps.eMapProvider.eGoogle, m.MapProvider)
            Assert.False(m.MapApiIsLoaded)
            Assert.False(m.MapIsLoaded)
            Assert.True(m.MapCenter.IsEmpty)
            Assert.Equal(0, m.MapZoom)
            Assert.Equal(0.0, m.MapMetersPixel)
            Assert.False(m.MapAddMarker(New UecMaps.Coordinate(1, 1)))
            Assert.False(m.BeginGeocodeAddress("Roma"))
            Assert.False(m.BeginGetStaticMap(UecMaps.eMapType.eRoadmap, New UecMaps.StaticMapRequestSettings()).DownloadStartResult)
        Finally
            frm.Close()
        End Try

        Dim strPage As String = New Resources.ResourceManager("Valvano.Resources", GetType(UecMaps).Assembly).GetString("GoogleMapsApi")
        Assert.Contains("?$APIKEY$&amp;callback=ApiLoaded", strPage)
        For Each strFx In {"SetStartPos", "SetStartZoom", "SetMapType", "SetMapTypeControlItems", "SetMapTypeControlPos", "SetZoomControlPos",
                           "SetMinZoom", "SetGotoZoom", "SetCrosshair", "InitMap", "GeoGoto", "GeocodeAddress", "SetCenter", "SetZoom", "AddMarker",
                           "ClearMarkers", "RefreshMap", "CenterLat", "CenterLong", "Zoom", "MapBounds", "LastError", "GetPageData", "GetEvent",
                           "TestMakeEvents", "TestClearEvents"}
            Assert.Contains("function " & strFx & "(", strPage)
        Next
        For Each strEv In {"API_loaded", "authFailure", "map_loaded", "center_changed", "zoom_changed", "click|", "geocoding|", "geocoding_error|"}
            Assert.Contains(strEv, strPage)
        Next
    End Sub
End Class
