Imports System.Data.SQLite
Imports System.Data.SqlServerCe
Imports System.Globalization
Imports System.Threading
Imports Valvano.UecGrid

' The grid's cells. Formats are checked in the invariant culture (period as separator).
Public Class Combo
    Public Property ID As Long
    Public Property Nome As String
End Class

Public Class GridCellsTests
    Implements IDisposable

    Private ReadOnly mobjCulture As CultureInfo = Thread.CurrentThread.CurrentCulture

    Public Sub New()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Thread.CurrentThread.CurrentCulture = mobjCulture
    End Sub

    Private Function GridOf(ParamArray cells() As DataGridViewCell) As UecDataGridView
        Dim g As New UecDataGridView With {.AllowUserToAddRows = False}
        For i As Integer = 0 To cells.Length - 1
            g.Columns.Add(TextColumn("c" & i, cells(i)))
        Next
        g.Rows.Add(1)
        Return g
    End Function

    <Fact>
    Public Sub TextCellsFormatDecimalIntegerAndText()
        Dim dec As New UecTextDataGridViewCell, lng As New UecTextDataGridViewCell, txt As New UecTextDataGridViewCell
        dec.SetDecimal("0.00")
        lng.SetInteger("000")
        txt.SetText()
        Dim g As UecDataGridView = GridOf(dec, lng, txt)
        g(0, 0).Value = 12.5
        g(1, 0).Value = 7
        g(2, 0).Value = "testo"
        Using frm As Form = HostGrid(g)
            ' Each cell paints its value (dark text on the white cell).
            g.ClearSelection()
            Dim bmp As Bitmap = Snap(g)
            For i As Integer = 0 To 2
                Assert.True(Count(bmp, g.GetCellDisplayRectangle(i, 0, False), AddressOf Dark) > 10)
            Next
            Assert.Equal("12.50", g(0, 0).FormattedValue)
            Assert.Equal("007", g(1, 0).FormattedValue)
            Assert.Equal("testo", g(2, 0).FormattedValue)
            Assert.Equal(DataGridViewContentAlignment.MiddleRight, g(0, 0).InheritedStyle.Alignment)
            g(0, 0).Value = "abc"
            Assert.Equal("0.00", g(0, 0).FormattedValue)
        End Using
    End Sub

    ' Each cell raises the grid's CellFormatting at every paint, not at its first paint only (Mono's
    ' row raises it once more per cell, so the count is compared paint by paint).
    <Fact>
    Public Sub CellFormattingIsRaisedAtEveryPaint()
        Dim dec As New UecTextDataGridViewCell
        dec.SetDecimal()
        Dim g As UecDataGridView = GridOf(dec)
        Dim n As Integer = 0
        AddHandler g.CellFormatting, Sub(s, e) If e.ColumnIndex = 0 AndAlso e.RowIndex = 0 Then n += 1
        Using frm As Form = HostGrid(g, False)
            Snap(g)
            Dim first As Integer = n
            Snap(g)
            Assert.True(first > 0)
            Assert.Equal(2 * first, n)
        End Using
    End Sub

    <Fact>
    Public Sub CombosShowTheTextOfTheirValueMember()
        Using cnn As New SQLiteConnection("Data Source=:memory:")
            cnn.Open()
            Using cmd As New SQLiteCommand("CREATE TABLE Voci (ID INTEGER, Nome TEXT); INSERT INTO Voci VALUES (1, 'Uno'), (2, 'Due');" &
                    "CREATE TABLE GridCols (Grid TEXT, [Order] INTEGER, [Table] TEXT, Field TEXT, Alias TEXT, Width INTEGER, Visible INTEGER, Caption TEXT, ColType TEXT, ColFormat TEXT);" &
                    "INSERT INTO GridCols VALUES ('VOCI', 1, 'Voci', 'Nome', NULL, 80, 1, 'Nome', 'T', NULL), ('VOCI', 2, 'Voci', 'ID', NULL, 0, 0, 'ID', 'I', NULL);", cnn)
                cmd.ExecuteNonQuery()
            End Using
            Dim col As New EcCtl.tCols With {.Field = "Nome", .Visible = 1, .Width = 80, .ColType = "T"}
            Dim lst As New UecTextDataGridViewCell, sql As New UecTextDataGridViewCell, cfg As New UecTextDataGridViewCell, tab As New UecTextDataGridViewCell
            For Each c As UecTextDataGridViewCell In {lst, sql, cfg, tab}
                c.SetText("", uecText.eCmdType.ecCmdComboList)
                c.ValueMember = "ID"
                c.ColonneCombo.Add(col)
                c.DBConnection = cnn
                c.Tabella = "Voci"
            Next
            lst.ComboType = UecTextDataGridViewCell.comboInitType.ComboObjList
            lst.ObjList = New List(Of Combo) From {New Combo With {.ID = 1, .Nome = "Uno"}, New Combo With {.ID = 2, .Nome = "Due"}}
            sql.ComboType = UecTextDataGridViewCell.comboInitType.ComboSelect
            cfg.ComboType = UecTextDataGridViewCell.comboInitType.ComboDBCFG
            cfg.ColonneCombo = New ArrayList
            cfg.CFGConnection = cnn
            cfg.ComboCFGGrid = "VOCI"
            tab.ComboType = UecTextDataGridViewCell.comboInitType.ComboDataTable
            tab.DataTable = New DataTable
            tab.DataTable.Columns.Add("ID", GetType(Long))
            tab.DataTable.Columns.Add("Nome", GetType(String))
            tab.DataTable.Rows.Add(1L, "Uno")
            tab.DataTable.Rows.Add(2L, "Due")
            Dim g As UecDataGridView = GridOf(lst, sql, cfg, tab)
            Using frm As Form = HostGrid(g)
                For i As Integer = 0 To 3
                    g(i, 0).Value = 2L
                    Assert.Equal("Due", g(i, 0).FormattedValue)
                    Assert.Equal(2L, CType(g(i, 0), UecTextDataGridViewCell).SelectedValue)
                Next
                Assert.Equal(GetType(Long), g(1, 0).ValueType)
            End Using
        End Using
    End Sub

    ' SQL Server Compact opens a query that has no rows like any other. A configured combo with no
    ' GridCols row for its grid shows an empty text, a select combo whose query is empty takes the
    ' value type of its text type, and no reader is left open, painting included.
    <Fact>
    Public Sub CombosOnEmptyCompactQueriesFormatAndCloseTheirReaders()
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "gridcells-" & Guid.NewGuid().ToString("N") & ".db")
        Using cnn As New SQLiteConnection("Data Source=" & strFile)
            cnn.Open()
            Using cmd As New SQLiteCommand("CREATE TABLE Voci (ID INTEGER, Nome TEXT); INSERT INTO Voci VALUES (1, 'Uno'), (2, 'Due'); CREATE TABLE Vuota (ID INTEGER);" &
                    "CREATE TABLE GridCols (Grid TEXT, [Order] INTEGER, [Table] TEXT, Field TEXT, Alias TEXT, Width INTEGER, Visible INTEGER, Caption TEXT, ColType TEXT, ColFormat TEXT);", cnn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Try
            Using ce As New SqlCeConnection With {.ConnectionString = "Data Source=" & strFile}
                ce.Open()
                Dim cfg As New UecTextDataGridViewCell, sel As New UecTextDataGridViewCell
                cfg.SetText("", uecText.eCmdType.ecCmdComboList)
                cfg.ComboType = UecTextDataGridViewCell.comboInitType.ComboDBCFG
                cfg.Tabella = "Voci"
                cfg.CFGConnection = ce
                cfg.ComboCFGGrid = "VOCI"
                sel.SetInteger("0", uecText.eCmdType.ecCmdComboList)
                sel.ComboType = UecTextDataGridViewCell.comboInitType.ComboSelect
                sel.Tabella = "Vuota"
                For Each c As UecTextDataGridViewCell In {cfg, sel}
                    c.ValueMember = "ID"
                    c.DBConnection = ce
                Next
                Dim g As UecDataGridView = GridOf(cfg, sel)
                g(0, 0).Value = 2L
                Using frm As Form = HostGrid(g, False)
                    Assert.Equal("", g(0, 0).FormattedValue)
                    Assert.Equal(GetType(Long), g(1, 0).ValueType)
                    Snap(g)
                End Using
                ' A table read by an open reader cannot be dropped.
                Using cmd As New SqlCeCommand("DROP TABLE GridCols; DROP TABLE Voci; DROP TABLE Vuota", ce)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Finally
            SQLiteConnection.ClearAllPools()
            File.Delete(strFile)
        End Try
    End Sub

    <Fact>
    Public Sub SpinAndCalendarCellsFormatTheirValues()
        Dim g As UecDataGridView = GridOf(New UecUpDownDataGridViewCell With {.DecimalPlaces = 2}, New UecCalendarDataGridViewCell)
        g(0, 0).Value = 3.5D
        g(1, 0).Value = New Date(2024, 3, 15, 10, 30, 0)
        Assert.Equal("3.50", g(0, 0).FormattedValue)
        Assert.Equal(New Date(2024, 3, 15).ToShortDateString(), g(1, 0).FormattedValue)
        g(1, 0).Value = DBNull.Value
        Assert.Equal(Date.Now.ToShortDateString(), g(1, 0).FormattedValue)
    End Sub

    ' A click into each cell shows the cell's own editor: command and padlock buttons raise
    ' UecCellCommandClick (the padlock unlocks), the combo list drops down, typed values are stored.
    <Fact>
    Public Sub ClickIntoEachCellEditsWithItsOwnEditor()
        Dim dec As New UecTextDataGridViewCell, cmd As New UecTextDataGridViewCell, pad As New UecTextDataGridViewCell, cbo As New UecTextDataGridViewCell
        dec.SetDecimal("0.00")
        cmd.SetText("", uecText.eCmdType.ecCmdCommand)
        pad.SetText("", uecText.eCmdType.ecCmdPadLock, True)
        cbo.SetText("", uecText.eCmdType.ecCmdComboList)
        cbo.ValueMember = "ID"
        cbo.ColonneCombo.Add(New EcCtl.tCols With {.Field = "Nome", .Visible = 1, .Width = 80, .ColType = "T"})
        cbo.ComboType = UecTextDataGridViewCell.comboInitType.ComboObjList
        cbo.ObjList = New List(Of Combo) From {New Combo With {.ID = 1, .Nome = "Uno"}, New Combo With {.ID = 2, .Nome = "Due"}}
        Dim g As UecDataGridView = GridOf(dec, cmd, pad, cbo, New UecUpDownDataGridViewCell With {.DecimalPlaces = 2}, New UecCalendarDataGridViewCell)
        g(0, 0).Value = 3
        g(3, 0).Value = 2L
        g(4, 0).Value = 3.5D
        Dim clicks As Integer = 0, drops As Integer = 0
        AddHandler g.UecCellCommandClick, Sub(s, e) clicks += 1
        AddHandler g.UecCellDropDown, Sub(s, e) drops += 1
        Dim editors() As Type = {GetType(UecTextControl), GetType(UecTextControl), GetType(UecTextControl), GetType(UecTextControl), GetType(UecUpDownControl), GetType(UecCalendarControl)}
        Using frm As Form = HostGrid(g)
            For i As Integer = 0 To 5
                ' The pointer rests on the cell's button, at its right end.
                Dim r As Rectangle = g.GetCellDisplayRectangle(i, 0, False)
                Cursor.Position = g.PointToScreen(New Point(r.Right - 6, r.Y + r.Height \ 2))
                Raise(g, "OnCellClick", New DataGridViewCellEventArgs(i, 0))
                Assert.IsType(editors(i), g.EditingControl)
                If i = 0 Then TypeKeys(g, "12")
                If i = 4 Then TypeKeys(g, "12.5")
                If i = 5 Then CType(g.EditingControl, UecCalendarControl).Value = New Date(2024, 4, 15)
                g.EndEdit()
            Next
            Assert.Equal(2, clicks)
            Assert.Equal(1, drops)
            Assert.False(CType(g(2, 0), UecTextDataGridViewCell).UecReadOnly)
            Assert.Equal({"12.00", "Due", "12.50", New Date(2024, 4, 15).ToShortDateString()}, {g(0, 0).FormattedValue, g(3, 0).FormattedValue, g(4, 0).FormattedValue, g(5, 0).FormattedValue})
        End Using
    End Sub

    ' Escape in a text cell whose own text box has the caret (a second click puts it there) cancels
    ' the edit, and the next text cell clicked takes typed keys.
    <Fact>
    Public Sub CellClickedAfterEscapeTakesTypedKeys()
        Dim g As New UecDataGridViewGroupH With {.AllowUserToAddRows = False}
        For i As Integer = 0 To 1
            Dim c As New UecTextDataGridViewCell
            c.SetText()
            g.Columns.Add(TextColumn("c" & i, c))
        Next
        g.Rows.Add(1)
        Using frm As Form = HostGrid(g)
            ClickAt(g.PointToScreen(Centre(g, 0, 0)))
            ClickAt(g.PointToScreen(Centre(g, 0, 0)))
            PressKeys("type x")
            PressKeys("key Escape")
            Assert.False(g.IsCurrentCellInEditMode)
            ClickAt(g.PointToScreen(Centre(g, 1, 0)))
            PressKeys("type dopo")
            g.EndEdit()
            Assert.Equal("dopo", g(1, 0).Value)
        End Using
    End Sub

    ' In a plain DataGridView, which has no PaintOnlySelected, the spin and text cells paint their
    ' values as in the project's own grid.
    <Fact>
    Public Sub SpinAndTextCellsPaintTheirValuesInAPlainGrid()
        Dim dec As New UecTextDataGridViewCell
        dec.SetDecimal("0.00")
        Dim g As New DataGridView With {.AllowUserToAddRows = False}
        g.Columns.Add(New DataGridViewColumn(New UecUpDownDataGridViewCell With {.DecimalPlaces = 2}) With {.Name = "c0", .Width = 100})
        g.Columns.Add(New DataGridViewColumn(dec) With {.Name = "c1", .Width = 100})
        g.Rows.Add(3.5D, 12.5)
        Using frm As Form = HostGrid(g)
            g.ClearSelection()
            Dim bmp As Bitmap = Snap(g)
            For i As Integer = 0 To 1
                Assert.True(Count(bmp, g.GetCellDisplayRectangle(i, 0, False), AddressOf Dark) > 10)
            Next
        End Using
    End Sub

    ' The shared spin control is disposed with the first grid's form; the one put in its place must
    ' paint without failing (it used to be an editing control with no grid, whose TextChanged threw).
    <Fact>
    Public Sub SpinCellsPaintAfterTheFirstFormCloses()
        Dim errors As Integer = 0
        Dim onError As EventHandler(Of Runtime.ExceptionServices.FirstChanceExceptionEventArgs) =
            Sub(s, e) If TypeOf e.Exception Is NullReferenceException Then errors += 1
        Using frm As Form = HostGrid(GridOf(New UecUpDownDataGridViewCell With {.DecimalPlaces = 2}), False)
            Snap(frm.Controls(0))
        End Using
        Dim g As UecDataGridView = GridOf(New UecUpDownDataGridViewCell With {.DecimalPlaces = 2})
        g(0, 0).Value = 3.5D
        Using frm As Form = HostGrid(g, False)
            AddHandler AppDomain.CurrentDomain.FirstChanceException, onError
            Snap(g)
            RemoveHandler AppDomain.CurrentDomain.FirstChanceException, onError
            Assert.Equal(0, errors)
            ' The painting control stays out of the grid (there each paint asked for another), so the
            ' shown grid stays responsive, and the cell paints its value.
            Assert.Empty(g.Controls.OfType(Of NumericUpDown))
            frm.Show()
            Pump()
            g.ClearSelection()
            Assert.True(Count(Snap(g), g.GetCellDisplayRectangle(0, 0, False), AddressOf Dark) > 10)
        End Using
    End Sub
End Class
