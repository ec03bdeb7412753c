''' <summary>
''' Shows a splash window whose labels callers fill in. SetCaption sets product code and name,
''' background, license text and version, and blanks the three client labels, so SetCliente must
''' follow it for client details to show. Any key press closes the window.
''' </summary>
Friend Class frmUEcSplash
	Inherits System.Windows.Forms.Form

    Private Sub frmUEcSplash_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Me.Close()
    End Sub

    Private Sub frmUEcSplash_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
    Public Sub SetCliente(ByVal vstrStudio As String, ByVal vstrIndir As String, ByVal vstrNumero As String)
        On Error Resume Next

        lblNome.Text = vstrStudio
        lblIndirizzo.Text = vstrIndir
        lblNumero.Text = vstrNumero
        Me.Refresh()

    End Sub

    Public Sub SetCaption(ByVal vstrCodice As String, ByVal vstrDescr As String, ByVal vintMajor As Short, ByVal vintMinor As Short, Optional ByVal vstrPathFileIMG As String = "", Optional ByVal vstrCaptLic As String = "", Optional ByVal vstrCaptVer As String = "")
        On Error Resume Next

        lblProductCode.Text = vstrCodice
        lblProductName.Text = vstrDescr
        ' When ExistFile reports no file, the embedded splash bitmap is used, and any load error
        ' is skipped by On Error Resume Next.
        If ExistFile(vstrPathFileIMG) Then
            Me.BackgroundImage = Image.FromFile(vstrPathFileIMG)
        Else

            Me.BackgroundImage = My.Resources.bmpSplash
        End If
        ' Blank or whitespace-only captions fall back to the resource defaults.
        If Trim(vstrCaptLic) = "" Then vstrCaptLic = My.Resources.Licenza
        If Trim(vstrCaptVer) = "" Then vstrCaptVer = My.Resources.Versione
        ' For major 2 and minor 5 the label reads the caption, a space, then "2.5".
        lblVersion.Text = vstrCaptVer & " " & CStr(vintMajor) & "." & CStr(vintMinor)
        lblScritta.Text = vstrCaptLic
        lblNome.Text = ""
        lblIndirizzo.Text = ""
        lblNumero.Text = ""
        Me.Refresh()

    End Sub
End Class
