' Stand-in for the static map web service that UecMaps.BeginGetStaticMap/BeginGetStaticMapArea
' download from (base address: Ec-Menu [Options] StaticMapUrl), and for the HTTP proxy that
' ProxyManager.TestProxy goes through. Listens on 127.0.0.1 only.
' A static map request (path ending in /staticmap) gets a PNG or JPEG of size x scale pixels drawn
' from its query (maptype colour, center/zoom or visible area as text), with 200 and Content-Length;
' a request without a valid size gets 400. A proxy request (absolute URI) needs Proxy-Authorization
' Basic login:password when a login is given, else 407; it is then answered as above (static map)
' or with 200 "OK". Run alone: MapServer.exe [port [login password]], Enter stops it.
Public Class Server
    Private mListener As TcpListener
    Private mLogin As String, mPassword As String
    ' Mono's System.Drawing is not safe for drawing on several threads at once: maps are drawn one at a time.
    Private Shared ReadOnly mDrawLock As New Object
    ''' <summary>Request lines received, newest last.</summary>
    Public ReadOnly Requests As New Collections.Generic.List(Of String)

    Public Sub New(Optional ByVal vintPort As Integer = 0, Optional ByVal vstrLogin As String = "", Optional ByVal vstrPassword As String = "")
        mLogin = vstrLogin : mPassword = vstrPassword
        mListener = New TcpListener(IPAddress.Loopback, vintPort)
        mListener.Start()
        Dim t As New Threading.Thread(AddressOf AcceptLoop) With {.IsBackground = True}
        t.Start()
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return CType(mListener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Public Sub [Stop]()
        mListener.Stop()
    End Sub

    Private Sub AcceptLoop()
        Try
            Do
                Dim c As TcpClient = mListener.AcceptTcpClient()
                Threading.ThreadPool.QueueUserWorkItem(Sub() Serve(c))
            Loop
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Serve(ByVal c As TcpClient)
        Try
            Using c
                c.ReceiveTimeout = 10000
                Dim s As NetworkStream = c.GetStream()
                Dim r As New StreamReader(s, Text.Encoding.ASCII)
                Do
                    Dim strLine As String = r.ReadLine()
                    If String.IsNullOrEmpty(strLine) Then Exit Do
                    Dim strAuth As String = ""
                    Do
                        Dim h As String = r.ReadLine()
                        If String.IsNullOrEmpty(h) Then Exit Do
                        If h.StartsWith("Proxy-Authorization:", StringComparison.OrdinalIgnoreCase) Then strAuth = h.Substring(20).Trim()
                    Loop
                    SyncLock Requests
                        Requests.Add(strLine)
                    End SyncLock
                    Handle(s, strLine.Split(" "c)(1), strAuth)
                Loop
            End Using
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Handle(ByVal s As Stream, ByVal strTarget As String, ByVal strAuth As String)
        If strTarget.StartsWith("http://", StringComparison.OrdinalIgnoreCase) Then
            If mLogin.Length > 0 AndAlso strAuth <> "Basic " & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(mLogin & ":" & mPassword)) Then
                Answer(s, "407 Proxy Authentication Required", "text/plain", Text.Encoding.ASCII.GetBytes("Proxy authentication required"), "Proxy-Authenticate: Basic realm=""MapServer""")
                Return
            End If
            strTarget = New Uri(strTarget).PathAndQuery
            If Not strTarget.Split("?"c)(0).EndsWith("/staticmap") Then
                Answer(s, "200 OK", "text/plain", Text.Encoding.ASCII.GetBytes("OK"))
                Return
            End If
        End If
        Dim q As Specialized.NameValueCollection = Web.HttpUtility.ParseQueryString(If(strTarget.Contains("?"), strTarget.Substring(strTarget.IndexOf("?"c) + 1), ""))
        Dim bytImg As Byte()
        SyncLock mDrawLock
            bytImg = DrawMap(q)
        End SyncLock
        If Not strTarget.Split("?"c)(0).EndsWith("/staticmap") OrElse bytImg Is Nothing Then
            Answer(s, "400 Bad Request", "text/plain", Text.Encoding.ASCII.GetBytes("Bad request"))
        Else
            Answer(s, "200 OK", If(q("format") IsNot Nothing AndAlso q("format").StartsWith("jpg"), "image/jpeg", "image/png"), bytImg)
        End If
    End Sub

    Private Shared Sub Answer(ByVal s As Stream, ByVal strStatus As String, ByVal strType As String, ByVal bytBody As Byte(), Optional ByVal strHeader As String = "")
        Dim strHead As String = "HTTP/1.1 " & strStatus & vbCrLf & "Content-Type: " & strType & vbCrLf & _
            "Content-Length: " & bytBody.Length & vbCrLf & If(strHeader.Length > 0, strHeader & vbCrLf, "") & vbCrLf
        Dim bytHead As Byte() = Text.Encoding.ASCII.GetBytes(strHead)
        s.Write(bytHead, 0, bytHead.Length)
        s.Write(bytBody, 0, bytBody.Length)
        s.Flush()
    End Sub

    ''' <summary>The image for a static map query, or Nothing when its size is missing or invalid.</summary>
    Private Shared Function DrawMap(ByVal q As Specialized.NameValueCollection) As Byte()
        Dim w, h As Integer, intScale As Integer = 1
        Dim strSize() As String = If(q("size"), "").Split("x"c)
        If strSize.Length <> 2 OrElse Not Integer.TryParse(strSize(0), w) OrElse Not Integer.TryParse(strSize(1), h) OrElse w <= 0 OrElse h <= 0 Then Return Nothing
        If q("scale") IsNot Nothing Then Integer.TryParse(q("scale"), intScale)
        If intScale < 1 Then intScale = 1
        Dim colBack As Color
        Select Case q("maptype")
            Case "roadmap" : colBack = Color.Beige
            Case "terrain" : colBack = Color.DarkKhaki
            Case "satellite" : colBack = Color.DarkGreen
            Case Else : colBack = Color.SlateGray
        End Select
        Using bmp As New Bitmap(w * intScale, h * intScale)
            Using g As Graphics = Graphics.FromImage(bmp), f As New Font(FontFamily.GenericSansSerif, 8 * intScale)
                g.Clear(colBack)
                g.DrawLine(Pens.Red, 0, bmp.Height \ 2, bmp.Width, bmp.Height \ 2)
                g.DrawLine(Pens.Red, bmp.Width \ 2, 0, bmp.Width \ 2, bmp.Height)
                Dim strText As String = If(q("center") IsNot Nothing, "center " & q("center") & " zoom " & q("zoom"), "visible " & q("visible"))
                g.DrawString(strText, f, Brushes.White, 2, 2)
            End Using
            Using m As New MemoryStream
                bmp.Save(m, If(q("format") IsNot Nothing AndAlso q("format").StartsWith("jpg"), Imaging.ImageFormat.Jpeg, Imaging.ImageFormat.Png))
                Return m.ToArray()
            End Using
        End Using
    End Function
End Class

Module Program
    Sub Main(ByVal args() As String)
        Dim srv As New Server(If(args.Length > 0, CInt(args(0)), 8089), If(args.Length > 2, args(1), ""), If(args.Length > 2, args(2), ""))
        Console.WriteLine("MapServer on http://127.0.0.1:" & srv.Port & "/maps/api/staticmap (Enter stops it)")
        Console.ReadLine()
        srv.Stop()
    End Sub
End Module
