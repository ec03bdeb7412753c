Imports Valvano

' Database RTF reports. The design forms go into table Report through EcRtfLoad, and EcRTF
' turns them and a data query into RTF. Both databases are SQLite files opened through the
' code's own OLE DB path (the OleDb stand-in).
Public Class RtfDbTests

    Private Const REPORT_TABLE As String = "CREATE TABLE Report (Report TEXT DEFAULT '', Section TEXT DEFAULT '', " &
        "OrderBy INTEGER DEFAULT 0, Type TEXT DEFAULT '', Name TEXT DEFAULT '', [Index] INTEGER DEFAULT 0, " &
        "LeftX INTEGER DEFAULT 0, TopY INTEGER DEFAULT 0, Width INTEGER DEFAULT 0, Height INTEGER DEFAULT 0, " &
        "FontName TEXT DEFAULT '', FontSize REAL DEFAULT 0, FontBold INTEGER DEFAULT 0, FontItalic INTEGER DEFAULT 0, " &
        "FontUnderline INTEGER DEFAULT 0, SuperSub INTEGER DEFAULT 0, ForeColor INTEGER DEFAULT 0, " &
        "BackColor INTEGER DEFAULT 0, Alignment INTEGER DEFAULT 0, PageBeforeAfter INTEGER DEFAULT 0, " &
        "DataField TEXT DEFAULT '', Caption TEXT DEFAULT '', Format TEXT DEFAULT '', Link TEXT DEFAULT '', " &
        "Language INTEGER DEFAULT 0)"

    ' Valvano's OleDbConnection (the stand-in) shares its name with Mono's, so it is made
    ' from Valvano's assembly and handed on late-bound.
    Private Shared Function OpenDb(k As AppDataKit, strName As String, ParamArray astrSql() As String) As Object
        Dim strFile = Path.Combine(k.Dir, strName)
        IO.File.WriteAllBytes(strFile, New Byte() {})
        Dim con As Object = Activator.CreateInstance(GetType(EcRTF).Assembly.GetType("System.Data.OleDb.OleDbConnection"))
        Dim strMsg As String = ""
        Assert.Equal(DaoObj.eDataErr.daoNormal, DaoObj.EcDatabase(con, "Microsoft.ACE.OLEDB.12.0", strFile, "", "", strMsg))
        For Each strSql In astrSql
            Assert.Equal("", DaoObj.EcSqlExec(con, strSql))
        Next
        Return con
    End Function

    Private Shared Function Dati(k As AppDataKit) As Object
        Return OpenDb(k, "dati.mdb", "CREATE TABLE Righe (Gruppo TEXT, Descr TEXT, Importo REAL)",
                      "INSERT INTO Righe VALUES ('Nord', 'Caldaia', 1200.5)",
                      "INSERT INTO Righe VALUES ('Nord', 'Radiatore', 80)",
                      "INSERT INTO Righe VALUES ('Sud', 'Pompa', 300)")
    End Function

    Private Shared Function Lbl(strName As String, strText As String, intLeft As Integer, Optional strField As String = Nothing) As Label
        Return New Label With {.Name = strName, .Text = strText, .Left = intLeft, .Top = 10, .Width = 150, .Height = 20, .AccessibleName = strField}
    End Function

    Private Shared Function Frame(strName As String, ParamArray actl() As Control) As GroupBox
        Dim fra As New GroupBox With {.Name = strName, .Height = 40}
        fra.Controls.AddRange(actl)
        Return fra
    End Function

    Private Shared Function Count(s As String, strPart As String) As Integer
        Return (s.Length - s.Replace(strPart, "").Length) \ strPart.Length
    End Function

    <Fact>
    Public Sub DesignFormRowsGiveOneBodyPerDataRowWithGroupsAndPictures()
        Using k As New AppDataKit
            Dim dbRpt = OpenDb(k, "report.mdb", REPORT_TABLE)
            Dim dbDati = Dati(k)
            Dim frm As New Form With {.Name = "rptLavori"}
            Dim lblImp = Lbl("lblImporto", "", 200, "Importo")
            lblImp.Tag = "0.00" : lblImp.ForeColor = Color.Red : lblImp.TextAlign = ContentAlignment.TopRight
            frm.Controls.Add(Frame("fraPagH-", Lbl("lblPage", "", 10)))
            frm.Controls.Add(Frame("fraRptH-", Lbl("lblTitolo", "Elenco {lavori}", 10)))
            Dim fraGrp = Frame("fraGrpH0", Lbl("lblGruppo", "", 10, "Gruppo"))
            fraGrp.Tag = "Gruppo"
            frm.Controls.Add(fraGrp)
            frm.Controls.Add(Frame("fraBody-", Lbl("lblDescr", "", 10, "Descr"), lblImp,
                                   New PictureBox With {.Name = "picIcona", .Left = 400, .Top = 10, .Width = 240, .Height = 300}))
            frm.Controls.Add(Frame("fraRptF-", Lbl("lblFine", "Fine elenco", 10)))
            frm.Controls.Add(Lbl("lblFuori", "not in a frame", 10))

            EcRtfLoad.LoadReport(frm, dbRpt)
            Assert.Equal(12L, DaoObj.SqlField(dbRpt, "SELECT COUNT(*) FROM Report WHERE Report='rptLavori'", 0S, VariantType.Long))
            Assert.Equal(5L, DaoObj.SqlField(dbRpt, "SELECT COUNT(*) FROM Report WHERE Type='Frame' AND OrderBy=0", 0S, VariantType.Long))

            Dim rtf As New EcRTF
            Dim intPics As Integer
            AddHandler rtf.OnPicBox, Sub()
                                         intPics += 1
                                         rtf.Bitmap = New Bitmap(16, 16)
                                     End Sub
            Dim s = rtf.Initialize(dbRpt, "Lavori") &
                    rtf.Report("rptLavori", dbDati, "SELECT * FROM Righe ORDER BY Gruppo, Descr") &
                    rtf.PageBreak() & rtf.Terminate()
            IO.File.WriteAllText(Path.Combine(k.Dir, "lavori.rtf"), s)
            Assert.Equal(3, intPics)
            Assert.Equal(3, Count(s, "\pngblip"))
            ' The layout's 240 x 300 twips are 16 x 20 pixels at 96 dpi.
            Assert.Equal(3, Count(s, "\picscalex100\picscaley125"))
            ' 10 x 2 in into a 5 x 0.5 in box: the height overflows most, so both sides take 25%.
            Dim bmpWide As New Bitmap(1000, 200)
            bmpWide.SetResolution(100, 100)
            Assert.Contains("\picscalex25\picscaley25", rtf.RtfPicturePNG(bmpWide, 5, 0.5))
            For Each strVal In {"Caldaia", "Radiatore", "Pompa", "1200,50", "80,00", "300,00", "Nord", "Sud", "Elenco \{lavori\}", "Fine elenco"}
                Assert.Equal(1, Count(s, strVal))
            Next
            Assert.Equal(3, Count(s, "\cf6 "))
            Assert.Contains("{\headerf \pard\plain", s)
            Assert.Contains("{\field{\*\fldinst PAGE}{\fldrslt }}", s)
            Assert.True(s.IndexOf("Nord") < s.IndexOf("Caldaia") AndAlso s.IndexOf("Radiatore") < s.IndexOf("Sud") AndAlso
                        s.IndexOf("Sud") < s.IndexOf("Pompa") AndAlso s.IndexOf("Pompa") < s.IndexOf("Fine elenco"))
            Assert.StartsWith("{\rtf1\ansi\deff0\deflang1040{\fonttbl", s)
            Assert.EndsWith("}{\fs20\sb0\sa0\page}}", s)
            Assert.Equal(ConnectionState.Closed, dbRpt.State)
            dbDati.Close()
            Assert.Empty(k.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub StackedLabelsInAFrameAreBothSaved()
        Using k As New AppDataKit
            Dim dbRpt = OpenDb(k, "report.mdb", REPORT_TABLE)
            Dim frm As New Form With {.Name = "rptPila"}
            frm.Controls.Add(Frame("fraBody-", Lbl("lblSopra", "", 10), Lbl("lblSotto", "", 10)))
            EcRtfLoad.LoadReport(frm, dbRpt)
            Assert.Equal(1L, DaoObj.SqlField(dbRpt, "SELECT COUNT(*) FROM Report WHERE Name='lblSotto'", 0S, VariantType.Long))
            Assert.Equal(1L, DaoObj.SqlField(dbRpt, "SELECT COUNT(*) FROM Report WHERE Name='lblSopra'", 0S, VariantType.Long))
            Assert.Empty(k.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub GridDesignGivesATableRowPerDataRow()
        Using k As New AppDataKit
            Dim dbRpt = OpenDb(k, "report.mdb", REPORT_TABLE)
            Dim dbDati = Dati(k)
            Dim frm As New Form With {.Name = "tabLavori"}
            Dim grd As New DataGridView With {.Name = "grdRpt", .Left = 100, .BorderStyle = BorderStyle.FixedSingle}
            grd.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "colDescr", .HeaderText = "Descrizione", .ToolTipText = "Descr", .Width = 2000})
            Dim colImp As New DataGridViewTextBoxColumn With {.Name = "colImporto", .HeaderText = "Importo", .ToolTipText = "Importo", .Width = 1000}
            colImp.DefaultCellStyle.Format = "0.00"
            colImp.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            grd.Columns.Add(colImp)
            grd.Rows.Add()
            Dim intHead = grd.ColumnHeadersHeight * grd.Rows(0).Height
            ' A plain grid on a form without lblTitle: no title row, fonts and colours from the grid.
            frm.Controls.Add(grd)

            EcRtfLoad.LoadTable(frm, dbRpt)
            Assert.Equal(6L, DaoObj.SqlField(dbRpt, "SELECT COUNT(*) FROM Report WHERE Report='tabLavori'", 0S, VariantType.Long))

            Dim rtf As New EcRTF
            Dim s = rtf.Initialize(dbRpt) & rtf.TableParag("tabLavori", dbDati, "SELECT * FROM Righe", -5, True) & rtf.Terminate()
            Assert.Contains("\trrh" & intHead & vbCrLf & "\trhdr", s)
            Assert.Contains("\cellx2100", s)
            Assert.Contains("\clcbpat8\cellx3100", s)
            Assert.Contains("Descrizione\cell", s)
            Assert.Contains("\qr\f0\fs" & Math.Round(grd.Font.Size * 2) & "\b0\i0\ul0\cf1 1200,50\cell", s)
            ' Header, 3 data rows and 2 blank rows up to the 5 asked for.
            Assert.Equal(6, Count(s, "\row"))
            Assert.Equal(4, Count(s, "\clbrdrt\brdrs\clbrdrb\brdrs\clbrdrl\brdrs\clbrdrr\brdrs"))
            dbDati.Close()
            Assert.Empty(k.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub ErrorInALayoutRowAsksAbortRetryIgnore()
        Using k As New AppDataKit
            Dim dbRpt = OpenDb(k, "report.mdb", REPORT_TABLE,
                               "INSERT INTO Report (Report, Section, OrderBy, Type, Name) VALUES ('Rotto', 'Body-', 0, 'Frame', 'fraBody-')",
                               "INSERT INTO Report (Report, Section, OrderBy, Type, Name, FontSize) VALUES ('Rotto', 'Body-', 1, 'Label', 'lblX', NULL)")
            Dim rtf As New EcRTF
            Dim colRoutines As New List(Of String)
            AddHandler rtf.OnError, Sub(vstrRoutine As String, vlngErrore As Integer, ByRef rintResult As MsgBoxResult) colRoutines.Add(vstrRoutine)
            rtf.Initialize(dbRpt)
            rtf.Report("Rotto", Dati(k), "SELECT * FROM Righe")
            ' Mono draws the box's text itself, so the message is read from OnError.
            Assert.Contains(colRoutines, Function(d) d.Contains("TEXTPARAG"))
            Assert.Equal(colRoutines.Count, k.Dialogs.Count)
        End Using
    End Sub

    <Fact>
    Public Sub PicturesMadeInMemoryEmbedAtTheirScale()
        Dim ctl As New ctlEcShadows
        Assert.Contains("\picscalex85\picscaley85", ctl.RTFShadowsBitmap())
    End Sub
End Class
