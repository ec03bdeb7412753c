Imports System.Reflection
Imports Valvano

' The uecText input control on a shown form (Xvfb): typed entry, the "..." command, the
' padlock, and its combo lists from a DataTable, an object list, SQL with GridCols (SQLite) and a
' custom control.
Public Class UecTextTests

    Private Shared Function Inner(u As uecText, strName As String) As Control
        Return u.Controls(strName)
    End Function

    Private Shared Function Host(ParamArray actl() As Control) As Form
        Dim frm As New Form With {.Width = 400, .Height = 300, .StartPosition = FormStartPosition.Manual}
        Dim y = 10
        For Each c In actl
            c.SetBounds(10, y, 200, 22)
            frm.Controls.Add(c)
            y += 30
        Next
        frm.Show()
        Application.DoEvents()
        Return frm
    End Function

    <Fact>
    Public Sub EntryIsFilteredClampedAndFormattedOnLeave()
        Using k As New AppDataKit
            Dim uL As New uecText With {.ControlType = uecText.eTxtType.ecTxtLong, .MinValue = 1, .MaxValue = 100}
            Dim uD As New uecText With {.ControlType = uecText.eTxtType.ecTxtDecimal, .MinValue = -10, .MaxValue = 10}
            Dim uT As New uecText With {.ControlType = uecText.eTxtType.ecTxtText}
            Using frm = Host(uL, uD, uT)
                Dim txt = Inner(uL, "txtText")
                txt.Focus()
                txt.Text = "250"
                Dim kp As New KeyPressEventArgs("x"c)
                CallPriv(txt, "OnKeyPress", kp)
                Assert.True(kp.Handled)
                ' Enter is swallowed and the next control in tab order takes the focus.
                Dim intKeys As Integer
                AddHandler uL.KeyPress, Sub() intKeys += 1
                kp = New KeyPressEventArgs(ChrW(13))
                CallPriv(txt, "OnKeyPress", kp)
                Assert.True(kp.Handled)
                Assert.True(Inner(uD, "txtText").Focused)
                CallPriv(txt, "OnKeyPress", New KeyPressEventArgs("7"c))
                Assert.Equal(1, intKeys)
                uL.PerformLeave()
                Assert.Equal("100", uL.Text)
                Assert.Equal(100L, uL.TextL)

                Inner(uD, "txtText").Text = "-12,345"
                uD.PerformLeave()
                Assert.Equal("-10,00", uD.Text)
                Inner(uD, "txtText").Text = "3,456"
                uD.PerformLeave()
                Assert.Equal("3,46", Inner(uD, "txtText").Text)
                Assert.Equal(3.46, uD.TextD)

                uT.TextS = "Via Roma" & vbTab & "1"
                uT.PerformLeave()
                Assert.Equal("Via Roma 1", uT.TextS)

                uT.Alarm = True
                Assert.Equal(Color.Red, Inner(uT, "txtText").BackColor)
                uT.Alarm = False
                Assert.Equal(uT.BackColor, Inner(uT, "txtText").BackColor)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub CommandButtonF4AltDownAndPadlock()
        Using k As New AppDataKit
            Dim uC As New uecText With {.ControlType = uecText.eTxtType.ecTxtText, .CommandType = uecText.eCmdType.ecCmdCommand}
            Dim uP As New uecText With {.ControlType = uecText.eTxtType.ecTxtText, .CommandType = uecText.eCmdType.ecCmdPadLock, .ReadOnly = True}
            Using frm = Host(uC, uP)
                Dim intClicks As Integer
                AddHandler uC.CommandClick, Sub() intClicks += 1
                CType(Inner(uC, "cmdText"), Button).PerformClick()
                CallPriv(Inner(uC, "txtText"), "OnKeyDown", New KeyEventArgs(Keys.F4))
                CallPriv(Inner(uC, "txtText"), "OnKeyDown", New KeyEventArgs(Keys.Down Or Keys.Alt))
                CallPriv(Inner(uC, "txtText"), "OnKeyDown", New KeyEventArgs(Keys.Down))
                Assert.Equal(3, intClicks)
                Assert.Equal("...", Inner(uC, "cmdText").Text)

                ' Read-only shows the label, cut with "..." when the text is wider.
                uC.TextS = "Impianto di riscaldamento a pavimento radiante"
                uC.ReadOnly = True
                Dim lbl = Inner(uC, "lblText")
                Assert.True(lbl.Visible)
                Assert.False(Inner(uC, "txtText").Visible)
                Assert.False(Inner(uC, "cmdText").Visible)
                Assert.EndsWith("...", lbl.Text)
                Assert.StartsWith(lbl.Text.Substring(0, lbl.Text.Length - 3), uC.TextS)

                Dim cmdLock = CType(Inner(uP, "cmdText"), Button)
                Assert.True(cmdLock.Visible)
                cmdLock.PerformClick()
                Assert.False(uP.ReadOnly)
                Assert.True(Inner(uP, "txtText").Visible)
                cmdLock.PerformClick()
                Assert.True(uP.ReadOnly)
                Assert.True(Inner(uP, "lblText").Visible)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ButtonDoesNotStayHotWithoutVisualStyles()
        Using k As New AppDataKit
            Dim u As New uecText With {.CommandType = uecText.eCmdType.ecCmdCommand}
            Using frm = Host(u)
                Dim cmd = Inner(u, "cmdText")
                Dim fld = cmd.GetType().GetField("meState", BindingFlags.Instance Or BindingFlags.NonPublic)
                Dim objNormal = fld.GetValue(cmd)
                CallPriv(cmd, "OnMouseEnter", EventArgs.Empty)
                CallPriv(cmd, "OnMouseLeave", EventArgs.Empty)
                ' Mono has no visual styles, so leaving skips its reset; entering must skip too.
                Assert.False(ComboBoxRenderer.IsSupported)
                Assert.Equal(objNormal, fld.GetValue(cmd))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub CombosFromTableListAndFirstLetterSearch()
        Using k As New AppDataKit
            Dim cols(0) As EcCtl.tCols
            cols(0).Field = "Nome" : cols(0).Visible = 1 : cols(0).Width = 100 : cols(0).ColType = "T"
            Dim t As New DataTable
            t.Columns.Add("ID", GetType(Integer)) : t.Columns.Add("Nome", GetType(String))
            t.Rows.Add(1, "Acciaio") : t.Rows.Add(2, "Rame") : t.Rows.Add(3, "Ghisa")
            Dim uTab As New uecText With {.ControlType = uecText.eTxtType.ecTxtText, .CommandType = uecText.eCmdType.ecCmdComboList}
            uTab.ComboInit(cols, t, "ID")
            uTab.MaxDropDownItems = 8
            Dim uList As New uecText With {.ControlType = uecText.eTxtType.ecTxtText, .CommandType = uecText.eCmdType.ecCmdComboList}
            uList.SimpleCombo({"Alfa", "Beta", "Bravo", "Charlie"})
            Using frm = Host(uTab, uList)
                uTab.Text = "Rame"
                Assert.Equal(2, uTab.SelectedValue)
                Assert.Equal(1, uTab.SelectedIndex)
                uTab.SelectedValue = 3
                Assert.Equal("Ghisa", uTab.Text)
                Assert.Equal("ID", uTab.ValueMember)

                For Each strExp In {"Beta", "Bravo", "Beta", "Charlie"}
                    CallPriv(uList, "OnKeyDown", New KeyEventArgs(If(strExp = "Charlie", Keys.C, Keys.B)))
                    Assert.Equal(strExp, uList.Text)
                Next
                uList.SelectedIndex = 0
                Assert.Equal("Alfa", uList.Text)

                ' F4 opens the list of the combo; Enter on a row takes it.
                Dim intPicks As Integer
                AddHandler uTab.ComboClick, Sub() intPicks += 1
                CallPriv(uTab, "OnKeyDown", New KeyEventArgs(Keys.F4))
                Assert.True(uTab.DroppedDown)
                Dim lvw = CType(GetType(uecText).GetField("_mlvwCombo", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(uTab), ListView)
                Assert.Equal({"Acciaio", "Rame", "Ghisa"}, lvw.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
                Assert.True(lvw.Items(2).Selected)
                lvw.Items(0).Selected = True
                CallPriv(lvw, "OnKeyPress", New KeyPressEventArgs(ChrW(13)))
                Assert.False(uTab.DroppedDown)
                Assert.Equal("Acciaio", uTab.Text)
                Assert.Equal(1, intPicks)
                ' A row without a name gives an empty text when picked and matches no text when looked up.
                t.Rows.Add(4, DBNull.Value)
                uTab.SelectedValue = 4
                Assert.Equal("", uTab.Text)
                Assert.Null(uTab.SelectedValue)
                Assert.Equal(-1, uTab.SelectedIndex)
                uTab.Text = "Rame"
                uTab.SelectedIndex = 3
                Assert.Equal("", uTab.Text)
            End Using
            Assert.Empty(k.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub ComboFromSqlWithGridColsAndCustomControl()
        Using k As New AppDataKit
            Dim strFile = Path.Combine(k.Dir, "cfg.db")
            Dim con = DaoObj.NewSQLiteConnection()
            con.ConnectionString = "Data Source=" & strFile
            con.Open()
            For Each strSql In {"CREATE TABLE GridCols (Grid TEXT, [Order] INTEGER, [Table] TEXT, Field TEXT, Alias TEXT, Width INTEGER, Visible INTEGER, Caption TEXT, ColType TEXT, ColFormat TEXT)",
                                "INSERT INTO GridCols VALUES ('cboMat', 1, 'Mat', 'Nome', '', 120, 1, 'Materiale', 'T', '')",
                                "INSERT INTO GridCols VALUES ('cboMat', 2, 'Mat', 'Lambda', '', 60, 1, 'W/mK', 'N', '0.00')",
                                "INSERT INTO GridCols VALUES ('cboAlias', 1, 'Mat', 'Nome', 'Materiale', 120, 1, 'Materiale', 'T', '')",
                                "CREATE TABLE Mat (ID INTEGER, Nome TEXT, Lambda REAL)",
                                "INSERT INTO Mat VALUES (7, 'Laterizio', 0.3)", "INSERT INTO Mat VALUES (8, 'Sughero', 0.045)"}
                Assert.Equal("", DaoObj.EcSqlExec(con, strSql, 0))
            Next
            Dim uSql As New uecText With {.ControlType = uecText.eTxtType.ecTxtText, .CommandType = uecText.eCmdType.ecCmdCombo}
            uSql.ComboInit("cboMat", con, "SELECT * FROM Mat ORDER BY Nome", 5S, con, "ID")
            Dim uK As New uecText With {.ControlType = uecText.eTxtType.ecTxtDecimal, .CommandType = uecText.eCmdType.ecCmdCombo,
                .CustomComboCtrl = New ctlKTelaio}
            Using frm = Host(uSql, uK)
                uSql.SelectedValue = 8
                Assert.Equal("Sughero", uSql.Text)
                CallPriv(Inner(uSql, "txtText"), "OnKeyDown", New KeyEventArgs(Keys.Down Or Keys.Alt))
                Assert.True(uSql.DroppedDown)
                Dim lvw = CType(GetType(uecText).GetField("_mlvwCombo", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(uSql), ListView)
                Assert.Equal({"Materiale", "W/mK"}, lvw.Columns.Cast(Of ColumnHeader).Select(Function(c) c.Text).Take(2))
                Assert.Equal("0,30", lvw.Items(0).SubItems(1).Text)
                lvw.Items(0).Selected = True
                CallPriv(lvw, "OnKeyPress", New KeyPressEventArgs(ChrW(13)))
                Assert.Equal("Laterizio", uSql.Text)
                Assert.Equal(7L, uSql.SelectedValue)
                ' A GridCols Alias names the column, a grid without GridCols rows looks nothing up, and a
                ' tCols array works on a data connection alone.
                Dim uAlias As New uecText With {.ControlType = uecText.eTxtType.ecTxtText}
                uAlias.ComboInit("cboAlias", con, "SELECT ID, Nome AS Materiale FROM Mat", 5S, con, "ID")
                uAlias.SelectedValue = 8
                Assert.Equal("Sughero", uAlias.Text)
                Dim uNone As New uecText With {.ControlType = uecText.eTxtType.ecTxtText, .Text = "Sughero"}
                uNone.ComboInit("cboNone", con, "SELECT * FROM Mat", 5S, con, "ID")
                Assert.Null(uNone.SelectedValue)
                Dim cols(0) As EcCtl.tCols
                cols(0).Field = "Nome" : cols(0).Visible = 1 : cols(0).Width = 100 : cols(0).ColType = "T"
                Dim uCols As New uecText With {.ControlType = uecText.eTxtType.ecTxtText}
                uCols.ComboInit(cols, "SELECT * FROM Mat", con, "ID")
                uCols.SelectedValue = 8
                Assert.Equal("Sughero", uCols.Text)
                Assert.Equal(8L, uCols.SelectedValue)
                ' A bound control takes an empty text for a null column.
                Dim txtLambda As New TextBox With {.Text = "x"}
                uSql.ComboAddBound(txtLambda, "Lambda")
                uSql.ComboLostFocus("SELECT NULL AS Lambda")
                Assert.Equal("", txtLambda.Text)

                uK.DroppedDown = True
                Assert.True(uK.DroppedDown)
                Dim lbl = CType(uK.CustomComboCtrl, Control).Controls.Find("lblTrasm03", True)(0)
                CallPriv(lbl, "OnClick", EventArgs.Empty)
                Assert.False(uK.DroppedDown)
                Assert.Equal("1,20", uK.Text)
            End Using
            con.Close()
            Assert.Empty(k.Dialogs)
        End Using
    End Sub
End Class
