' Shows an about box. SetCaption fills the labels, window title and link from its arguments, uses
' resource text for any blank caption, and chooses a logo. The logo is kept in a field and drawn
' only by the Paint handler, which fills the whole form with a vertical blue gradient and draws
' the logo near the top-left corner.
#Region "Imports"
#End Region

Friend Class frmUEcAbout
#Region "Disable"
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub

    Public Sub SetCaption(ByVal vstrCodice As String, ByVal vstrDescr As String, ByVal vintMajor As Short, ByVal vintMinor As Short, ByVal vintRevision As Short, ByVal vstrStudio As String, ByVal vstrIndir As String, ByVal vstrNumero As String, Optional ByVal vstrWeb As String = "", Optional ByVal vstrCaptInf As String = "", Optional ByVal vstrCaptLic As String = "", Optional ByVal vstrCaptVer As String = "", Optional ByVal vstrCaptRevNONusato As String = "", Optional ByVal vstrPathFileIMG As String = "", Optional ByVal vstrEcAppVer As String = "", Optional ByVal vstrEcLibVer As String = "")
        'Gestione errori
        On Error Resume Next

        If Trim(vstrWeb) = "" Then vstrWeb = My.Resources.Web
        If Trim(vstrCaptInf) = "" Then vstrCaptInf = My.Resources.Info
        If Trim(vstrCaptLic) = "" Then vstrCaptLic = My.Resources.Licenza
        If Trim(vstrCaptVer) = "" Then vstrCaptVer = My.Resources.Versione

        lnkWeb.Text = vstrWeb
        ' A blank code drops the separator: "X1" and "Calc" give "X1 - Calc", while "" and "Calc"
        ' give just "Calc".
        lblProductName.Text = vstrCodice & IIf(vstrCodice = "", "", " - ") & vstrDescr
        lblNome.Text = vstrStudio
        lblIndirizzo.Text = vstrIndir
        lblNumero.Text = vstrNumero
        lblScritta.Text = vstrCaptLic
        lblVersion.Text = vstrCaptVer & " " & vintMajor & "." & vintMinor & "." & vintRevision

        'Info versione librerie
        lblLibrariesVer.Text = ""
        ' The bracketed suffix appears only when at least one version is given: "1.2" and "3.4"
        ' give "(T 1.2, L 3.4)", only the second gives "(L 3.4)", and neither leaves the label
        ' empty.
        If vstrEcAppVer <> "" Or vstrEcLibVer <> "" Then
            lblLibrariesVer.Text = "("
            If vstrEcAppVer <> "" Then
                lblLibrariesVer.Text = lblLibrariesVer.Text & "T " & vstrEcAppVer
                If vstrEcLibVer <> "" Then lblLibrariesVer.Text = lblLibrariesVer.Text & ", "
            End If
            If vstrEcLibVer <> "" Then
                lblLibrariesVer.Text = lblLibrariesVer.Text & "L " & vstrEcLibVer
            End If
            lblLibrariesVer.Text = lblLibrariesVer.Text & ")"
        End If

        Me.Text = vstrCaptInf & vstrDescr
        ' An empty path uses ECLogo, and a path that EcSystem.ExistFile rejects uses bmpAbout.
        ' Nothing repaints here, so the logo shows on the first paint after this call.
        If vstrPathFileIMG = "" Then
            mimgLogo = My.Resources.ECLogo
        Else
            If EcSystem.ExistFile(vstrPathFileIMG) Then
                mimgLogo = Image.FromFile(vstrPathFileIMG)
            Else
                mimgLogo = My.Resources.bmpAbout
            End If
        End If
    End Sub

    Private Sub frmUEcAbout_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        PaintBackground(Me, e.Graphics, mimgLogo)
    End Sub
    Private mimgLogo As Image

    Private Sub PaintBackground(ByVal c As Control, ByVal g As Graphics, ByVal vimgLogo As Image)
        ' The container lets EndContainer restore the unit, smoothing and text settings, so they
        ' don't carry over to other painting on this Graphics.
        Dim State As Drawing2D.GraphicsContainer = g.BeginContainer
        g.PageUnit = GraphicsUnit.Pixel
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        Dim gradient As Drawing2D.LinearGradientBrush
        gradient = New Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(0, c.Height), Color.FromArgb(86, 125, 176), Color.FromArgb(182, 206, 236))
        g.FillRectangle(gradient, New Rectangle(0, 0, c.Width, c.Height))
        gradient.Dispose()

        If Not IsNothing(vimgLogo) Then
            Try
                ' The logo is drawn at its own pixel size with a 10-pixel margin. Drawing errors
                ' are ignored, so the gradient still shows.
                Dim dest As New Rectangle(New Point(10, 10), New Size(vimgLogo.Width, vimgLogo.Height))
                g.DrawImage(vimgLogo, dest)
            Catch
            End Try
        End If
        g.EndContainer(State)
    End Sub

    Private Sub lnkWeb_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkWeb.LinkClicked
        EcSystem.OpenApps(lnkWeb.Text)
    End Sub
#End Region

End Class 'frmUEcAbout
