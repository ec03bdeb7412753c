Imports ECSysInfo

Public Class ECSysInfoTests

    <Fact>
    Public Sub MainFormShowsThatNoKeyIsPresent()
        Using frm As New frmMain
            frm.Show()
            Application.DoEvents()
            Assert.Equal("Nessuna chiave hardware presente.", frm.lblInfo.Text)
        End Using
    End Sub

    <Fact>
    Public Sub CmdInfoHwkAnswersNoKeyAndLeavesTheOutputsEmpty()
        Dim strUser As String = "", strInfo As String = "", strApps As String = ""
        Assert.Equal(CShort(-1), CmdInfoHwk(2, strUser, strInfo, strApps, True))
        Assert.Equal("", strInfo)
        Assert.Equal("", strUser)
    End Sub

    <Fact>
    Public Sub MsgInfoLaysOutEachKeyType()
        Dim strNet As String = "S1|NET|EC|2592000|x|3|10|31/12/2026|01/01/2026|7"
        Assert.Equal("Modello: STR 700/A|Seriale: S1|Data scad. : 31/12/2026|Durata  : 30 giorni",
                     MsgInfo("S1|700/A|31/12/2026|2592000", 5, "|"))
        Assert.Equal("Modello: STR 700/A|Licenza|Seriale: S1", MsgInfo("S1|700/A|Licenza", 4, "|"))
        Assert.Equal("Modello: 700/A|Seriale: S1|Data scad. : 31/12/2026|Durata  : 30 giorni",
                     MsgInfo("S1|700/A|31/12/2026|2592000", 3, "|"))
        Assert.Equal("Modello: 700/A|Licenza|Seriale: S1", MsgInfo("S1|700/A|Licenza", 2, "|"))
        Assert.Equal("Modello: SmartKey DEMO NET|EC 2592000|Seriale: S1|Data scad.: 31/12/2026|Ultima es.: 01/01/2026|N.esec.: 7|Err.Acc: 3|N.Utenti: 10",
                     MsgInfo(strNet, 1, "|"))
        Assert.Equal("Modello: SmartKey NET|EC 2592000|Seriale: S1|Err.Acc: 3|N.Utenti: 10", MsgInfo(strNet, 0, "|"))
        ' Fewer than three fields give Nothing; a missing field only drops its own line.
        Assert.Null(MsgInfo("S1|700", 2, "|"))
        Assert.Equal("Modello: SmartKey DEMO 700|a b|Seriale: S1|", MsgInfo("S1|700|a|b", 1, "|"))
    End Sub
End Class
