''' <summary>
''' Main form: shows the information of each hardware key that answers, as CmdInfoHwk and MsgInfo
''' give it, over the gradient background. With no key present it says so in one line.
''' </summary>
Public Class frmMain
    Inherits Form

    Friend WithEvents lblInfo As New Label

    Public Sub New()
        Me.Text = "ECSysInfo"
        Me.ClientSize = New Size(420, 260)
        lblInfo.Dock = DockStyle.Fill
        lblInfo.Padding = New Padding(12)
        lblInfo.BackColor = Color.Transparent
        Me.Controls.Add(lblInfo)
    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim strUser As String = ""
        Dim strInfo As String = ""
        Dim strApps As String = ""
        Dim strText As String = ""

        ' Key types as EcHwk probes them: 0=EC\STR, 1=VALVANO PRO, 2=EC, 3=STR, 4=CAL, 5=VMC, 6=BIM.
        ' The dummy flag keeps the key's error text out of a message box for each type.
        For bytTipo As Byte = 0 To 6
            If CmdInfoHwk(bytTipo, strUser, strInfo, strApps, True) > -1 Then
                strText &= MsgInfo(strInfo, bytTipo, vbCrLf) & vbCrLf & vbCrLf
            End If
        Next
        If strText = "" Then strText = "Nessuna chiave hardware presente."
        lblInfo.Text = strText
    End Sub

    Private Sub frmMain_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Me.Paint
        PaintGradientImg(Me, e.Graphics, Nothing, Drawing2D.LinearGradientMode.Vertical)
    End Sub

    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        Me.Invalidate()
    End Sub
End Class
