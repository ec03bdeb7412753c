Imports System.Reflection

''' <summary>Shared helpers of the calculation and solar-chart tests.</summary>
Public Module SolarTestHelpers
    Private Const cFlags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    ''' <summary>Shows the control on a host form and lets it paint.</summary>
    Public Function Host(ctl As Control, w As Integer, h As Integer) As Form
        Dim frm As New Form With {.ClientSize = New Size(w, h), .StartPosition = FormStartPosition.Manual, .Location = New Point(0, 0)}
        ctl.Dock = DockStyle.Fill
        frm.Controls.Add(ctl)
        ' Leftovers of earlier tests are finalized while the display is still open.
        AddHandler frm.Disposed, Sub()
                                     GC.Collect()
                                     GC.WaitForPendingFinalizers()
                                 End Sub
        frm.Show()
        Pump()
        Return frm
    End Function

    Public Sub Pump()
        For i As Integer = 1 To 5
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Next
    End Sub

    ''' <summary>A real pointer click at a screen point of the test's display (xdotool).</summary>
    Public Sub ClickAt(p As Point)
        Diagnostics.Process.Start("xdotool", "mousemove " & p.X & " " & p.Y & " click 1").WaitForExit()
        Pump()
    End Sub

    ''' <summary>Real keys to the focused window of the test's display (xdotool "type abc", "key Escape").</summary>
    Public Sub PressKeys(args As String)
        Diagnostics.Process.Start("xdotool", args).WaitForExit()
        Pump()
    End Sub

    Public Function Find(Of T As Control)(root As Control, name As String) As T
        Return CType(root.Controls.Find(name, True)(0), T)
    End Function

    Public Function Snap(ctl As Control) As Bitmap
        Dim bmp As New Bitmap(ctl.Width, ctl.Height)
        ctl.DrawToBitmap(bmp, New Rectangle(0, 0, ctl.Width, ctl.Height))
        Return bmp
    End Function

    Public Function SameImage(a As Bitmap, b As Bitmap) As Boolean
        If a.Size <> b.Size Then Return False
        For x As Integer = 0 To a.Width - 1
            For y As Integer = 0 To a.Height - 1
                If a.GetPixel(x, y) <> b.GetPixel(x, y) Then Return False
            Next
        Next
        Return True
    End Function

    Public Function Priv(obj As Object, name As String) As Object
        Return obj.GetType().GetField(name, cFlags).GetValue(obj)
    End Function

    Public Sub SetPriv(obj As Object, name As String, value As Object)
        obj.GetType().GetField(name, cFlags).SetValue(obj, value)
    End Sub

    Public Function CallPriv(obj As Object, name As String, ParamArray args() As Object) As Object
        Return obj.GetType().GetMethod(name, cFlags).Invoke(obj, args)
    End Function
End Module
