Imports System.Reflection
Imports Valvano.UecGrid

' Helpers for the grid tests: a shown form, the grid drawn to a bitmap, pixel counts
' and the grid's protected mouse/drag handlers called as the window system would.
Friend Module GridKit
    Friend Function HostGrid(ctl As Control, Optional show As Boolean = True) As Form
        Dim frm As New Form With {.StartPosition = FormStartPosition.Manual, .Location = New Point(0, 0), .Size = New Size(640, 360)}
        ctl.Dock = DockStyle.Fill
        frm.Controls.Add(ctl)
        If Not show Then Return frm
        frm.Show()
        Pump()
        Return frm
    End Function

    Friend Function Count(bmp As Bitmap, r As Rectangle, test As Func(Of Color, Boolean)) As Integer
        Dim n As Integer = 0
        For x As Integer = Math.Max(r.Left, 0) To Math.Min(r.Right, bmp.Width) - 1
            For y As Integer = Math.Max(r.Top, 0) To Math.Min(r.Bottom, bmp.Height) - 1
                If test(bmp.GetPixel(x, y)) Then n += 1
            Next
        Next
        Return n
    End Function

    Friend Function Dark(c As Color) As Boolean
        Return c.R < 100 AndAlso c.G < 100 AndAlso c.B < 100
    End Function

    Friend Function Solid(c As Color) As Bitmap
        Dim bmp As New Bitmap(12, 12)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.Clear(c)
        End Using
        Return bmp
    End Function

    Friend Sub Raise(obj As Object, name As String, arg As Object)
        obj.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public, Nothing, {arg.GetType()}, Nothing).Invoke(obj, {arg})
    End Sub

    Friend Function Centre(g As DataGridView, col As Integer, row As Integer) As Point
        Dim r As Rectangle = g.GetCellDisplayRectangle(col, row, False)
        Return New Point(r.X + r.Width \ 2, r.Y + r.Height \ 2)
    End Function

    ' Characters typed on the focused grid reach it as WM_CHAR messages.
    Friend Sub TypeKeys(g As Control, text As String)
        For Each ch As Char In text
            CallPriv(g, "WndProc", Message.Create(g.Handle, &H102, New IntPtr(AscW(ch)), IntPtr.Zero))
        Next
    End Sub

    Friend Function TextColumn(name As String, Optional cell As DataGridViewCell = Nothing) As UecDataGridViewColumn
        Dim col As New UecDataGridViewColumn With {.Name = name, .Width = 100}
        col.HeaderText = name
        If cell IsNot Nothing Then col.CellTemplate = cell
        Return col
    End Function
End Module

Public Class GridTests

    Private Function NewGrid(Optional g As UecDataGridView = Nothing) As UecDataGridView
        If g Is Nothing Then g = New UecDataGridView
        g.Name = "dg"
        g.AllowUserToAddRows = False
        g.Columns.Add(TextColumn("A"))
        g.Columns.Add(TextColumn("B"))
        g.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "C", .HeaderText = "C", .Width = 100})
        For i As Integer = 0 To 3
            g.Rows.Add("r" & i, "b" & i, "c" & i)
        Next
        Return g
    End Function

    <Fact>
    Public Sub RowHeadersShowTextsImagesAndTipsAndColumnHeaderImage()
        Dim g As UecDataGridView = NewGrid()
        g.RowHeadersWidth = 60
        CType(g.Columns(0), UecDataGridViewColumn).Image = Solid(Color.Red)
        g.RowsHeaderColumn = New List(Of String) From {"", "", "WWW"}
        g.RowsHeaderColumnImage = New List(Of Image) From {Nothing, Nothing, Nothing, Solid(Color.Blue)}
        g.RowsHeaderColumnTip = New List(Of String) From {"", "suggerimento"}
        Using frm As Form = HostGrid(g)
            Dim bmp As Bitmap = Snap(g)
            Assert.True(Count(bmp, g.GetCellDisplayRectangle(0, -1, False), Function(c) c.R > 200 AndAlso c.G < 50) > 100)
            Assert.True(Count(bmp, g.GetCellDisplayRectangle(-1, 2, False), Function(c) c.B > 200 AndAlso c.R < 50) > 100)
            Assert.True(Count(bmp, g.GetCellDisplayRectangle(-1, 1, False), AddressOf Dark) > 10)
            Assert.Equal(0, Count(bmp, g.GetCellDisplayRectangle(-1, 3, False), Function(c) c.B > 200 AndAlso c.R < 50))

            ' The tip of row 0 (entry 1) opens over the form where the pointer is.
            Dim p As Point = Centre(g, -1, 0)
            Raise(g, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, p.X, p.Y, 0))
            Pump()
            Dim shotScreen As New Bitmap(160, 40)
            Using gr As Graphics = Graphics.FromImage(shotScreen)
                gr.CopyFromScreen(frm.PointToScreen(New Point(g.Left + p.X + 2, g.Top + p.Y + 2)), Point.Empty, shotScreen.Size)
            End Using
            Assert.True(Count(shotScreen, New Rectangle(0, 0, 160, 40), Function(c) c.ToArgb() = SystemColors.Info.ToArgb()) > 200)
        End Using
    End Sub

    ' A click on a cell begins editing, with the cell's own editor, only with AutoEdit.
    <Fact>
    Public Sub AutoEditClickBeginsEdit()
        Dim g As UecDataGridView = NewGrid()
        Using frm As Form = HostGrid(g)
            Raise(g, "OnCellClick", New DataGridViewCellEventArgs(1, 1))
            Assert.IsType(Of UecTextControl)(g.EditingControl)
            Assert.Equal(New Point(1, 1), g.CurrentCellAddress)
            g.EndEdit()
            g.AutoEdit = False
            Raise(g, "OnCellClick", New DataGridViewCellEventArgs(2, 3))
            Assert.False(g.IsCurrentCellInEditMode)
        End Using
    End Sub

    Private Sub Drag(g As UecDataGridView, data As Object, fromRow As Integer, toRow As Integer)
        If fromRow >= 0 Then
            Dim p As Point = Centre(g, -1, fromRow)
            Raise(g, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0))
        End If
        Dim r As Rectangle = g.GetCellDisplayRectangle(0, toRow, False)
        Dim s As Point = g.PointToScreen(New Point(r.X + 5, r.Y + 3))
        Dim e As New DragEventArgs(New DataObject(data), 1, s.X, s.Y, DragDropEffects.All, DragDropEffects.None)
        Raise(g, "OnDragOver", e)
        Raise(g, "OnDragDrop", e)
    End Sub

    <Fact>
    Public Sub RowHeaderDragMovesRowUnlessCancelledAndExternalDropIsHandedOn()
        Dim g As UecDataGridView = NewGrid()
        g.AllowReorder = True
        Dim moved As UecDataGridViewRowMovedEventArgs = Nothing
        Dim cancel As Boolean = False
        AddHandler g.RowMoved, Sub(s, e)
                                   moved = e
                                   e.Cancel = cancel
                               End Sub
        Dim dropped As UecDataGridViewExternalDropEventArgs = Nothing
        AddHandler g.ExternalDragDrop, Sub(s, e) dropped = e
        Using frm As Form = HostGrid(g)
            Drag(g, g.Rows(0), 0, 3)
            Assert.Equal(0, moved.OldIndex)
            Assert.Equal(2, moved.NewIndex)
            Assert.Equal({"r1", "r2", "r0", "r3"}, g.Rows.Cast(Of DataGridViewRow).Select(Function(x) CStr(x.Cells(0).Value)).ToArray())

            cancel = True
            Drag(g, g.Rows(3), 3, 0)
            Assert.Equal(3, moved.OldIndex)
            Assert.Equal(0, moved.NewIndex)
            Assert.Equal("r1", g(0, 0).Value)

            Drag(g, "esterno", -1, 1)
            Assert.Equal(1, dropped.NewIndex)
            Assert.Equal("esterno", dropped.DropObject)
        End Using
    End Sub

    <Fact>
    Public Sub CopyWhileEditingGivesCurrentCellText()
        Dim g As UecDataGridView = NewGrid()
        Using frm As Form = HostGrid(g)
            g.CurrentCell = g(2, 2)
            g.BeginEdit(True)
            g.EditingControl.Text = "nuovo"
            Assert.Equal("nuovo", g.GetClipboardContent().GetText())
        End Using
    End Sub

    <Fact>
    Public Sub ColumnWidthsAreRestoredFromIniAndSavedBack()
        Dim tmp As String = LicenceKit.NewHome()
        Dim ini As String = Path.Combine(tmp, "Windows", "griglie.ini")
        Dim g As UecDataGridView = NewGrid()
        g.IniName = "griglie.ini"
        g.IniSection = "Prova"
        g.SaveColumnsWidth = True
        Valvano.EcSystem.IniSet("griglie.ini", "Prova", "dg_ColsWidth", "80|120|60")
        Assert.True(File.Exists(ini))
        Using frm As Form = HostGrid(g)
            g.Columns(2).Width = 90
            Assert.Equal("80|120|60", Valvano.EcSystem.IniGet("griglie.ini", "Prova", "dg_ColsWidth"))
            g.InitGridDataFromINI()
            Assert.Equal({80, 120, 60}, g.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.Width).ToArray())
            g.Columns(1).Width = 150
            Assert.Equal("80|150|60", Valvano.EcSystem.IniGet("griglie.ini", "Prova", "dg_ColsWidth"))
        End Using
    End Sub

    <Fact>
    Public Sub GroupBandSpansColumnsAndIsCopied()
        Dim g As UecDataGridViewGroupH = NewGrid(New UecDataGridViewGroupH)
        g.ColumnHeadersHeight = 44
        Using frm As Form = HostGrid(g)
            ' In the band, the lines between A, B and C go under a group over the three, and the
            ' caption is drawn in the middle of B; B's own header text stays readable below it.
            Dim rb As Rectangle = g.GetCellDisplayRectangle(1, -1, True)
            Dim own As New Rectangle(rb.Left + 2, rb.Top + rb.Height * 2 \ 3, rb.Width - 4, rb.Height \ 3 - 2)
            Dim seams As New Rectangle(rb.Left - 2, rb.Top + 3, 3, 8)
            Dim caption As New Rectangle(rb.Left + 20, rb.Top + 1, rb.Width - 40, 14)
            Dim bg As Integer = g.ColumnHeadersDefaultCellStyle.BackColor.ToArgb()
            Dim line As Func(Of Color, Boolean) = Function(c) c.ToArgb() <> bg
            Dim before As Integer = Count(Snap(g), seams, line)
            Assert.True(before > 0)
            Assert.Equal(0, Count(Snap(g), caption, AddressOf Dark))
            g.ColumnsHeaderGroupAdd("A", "Gruppo", 3)
            Dim bmp As Bitmap = Snap(g)
            Assert.Equal(0, Count(bmp, seams, line))
            Assert.True(Count(bmp, caption, AddressOf Dark) > 10)
            Assert.True(Count(bmp, own, AddressOf Dark) > 10)

            ' The group line lines up with the copied header line, row-header field first.
            g.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
            g.SelectAll()
            Dim od As DataObject = g.GetClipboardContent()
            Assert.StartsWith(",Gruppo,," & Environment.NewLine & ",A,B,C" & Environment.NewLine & ",0,0,c0", od.GetText(TextDataFormat.CommaSeparatedValue))
            Assert.StartsWith(vbTab & "Gruppo" & vbTab & vbTab & Environment.NewLine & vbTab & "A" & vbTab, od.GetText(TextDataFormat.Text))

            Assert.True(g.ColumnsHeaderGroupRemove("A"))
            Assert.False(g.ColumnsHeaderGroupRemove("A"))
            Assert.Equal(before, Count(Snap(g), seams, line))
            g.ColumnsHeaderGroupAdd("B", "Altro", 2)
            g.ColumnsHeaderGroupClear()
            Assert.StartsWith(",,," & Environment.NewLine & ",A,B,C", g.GetClipboardContent().GetText(TextDataFormat.CommaSeparatedValue))
        End Using
    End Sub

    ' A group line is added only where a header line is copied, and then over the copied columns
    ' only, with a first field for the row header only where the copy has one.
    <Fact>
    Public Sub GroupLineGoesOnlyOverTheCopiedHeaderLine()
        Dim g As UecDataGridViewGroupH = NewGrid(New UecDataGridViewGroupH)
        g.ColumnsHeaderGroupAdd("A", "G", 2)
        Using frm As Form = HostGrid(g)
            g.SelectAll()
            Assert.EndsWith("0,0,c0", g.GetClipboardContent().GetText(TextDataFormat.CommaSeparatedValue).Split({Environment.NewLine}, StringSplitOptions.None)(0))

            g.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
            g.RowHeadersVisible = False
            g.ClearSelection()
            g(1, 1).Selected = True
            g(2, 2).Selected = True
            Dim od As DataObject = g.GetClipboardContent()
            Dim lines() As String = od.GetText(TextDataFormat.CommaSeparatedValue).Split({Environment.NewLine}, StringSplitOptions.None)
            Dim head() As String = lines(1).Split(","c), grp() As String = lines(0).Split(","c)
            Assert.EndsWith("B,C", lines(1))
            Assert.Equal(head.Length, grp.Length)
            Assert.Equal(Array.IndexOf(head, "B"), Array.IndexOf(grp, "G"))
            Dim html As Object = od.GetData(DataFormats.Html)
            Assert.Contains("<TH colspan=""1"">G</TH><TH>&nbsp;</TH></TR>", If(TypeOf html Is String, html, Text.Encoding.UTF8.GetString(CType(html, MemoryStream).ToArray())))
        End Using
    End Sub
End Class
