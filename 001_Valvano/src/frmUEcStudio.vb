Option Explicit On
#Region "Imports"
Imports VB = Microsoft.VisualBasic
#End Region

#Region "frmUEcStudio"
Friend Class frmUEcStudio
    Inherits System.Windows.Forms.Form
	
#Region "Private vars"
	Private mblnUpdate As Boolean
    Private mclsMsg As New EcMsg
#End Region
	
#Region "Methods"
    Public ReadOnly Property Updated() As Boolean
        Get
            Return mblnUpdate
        End Get
    End Property

    Public Sub ShowItem(ByVal vstrStudio As String, ByVal vstrIndir As String, ByVal vstrNumero As String, ByVal vblnLibero As Boolean, ByVal vstrLavStudio As String, ByVal vstrLavIndir As String)
        '
        Me.Icon = My.Resources.icoIntest
        Me.imgUt.Image = My.Resources.icoLockDoc.ToBitmap
        Me.imgLav.Image = My.Resources.icoIntest.ToBitmap
        '
        Me.txtUtCodice.Text = vstrNumero
        Me.txtUtStudio.Text = vstrStudio
        Me.txtUtIndir.Text = vstrIndir
        '
        Me.txtLavStudio.Text = vstrLavStudio
        Me.txtLavIndir.Text = vstrLavIndir
        '
        Me.txtLavStudio.ReadOnly = Not vblnLibero
        Me.txtLavIndir.ReadOnly = Not vblnLibero
        '
        Me.txtLavStudio.BackColor = IIf(vblnLibero, SystemColors.Window, SystemColors.Control)
        Me.txtLavIndir.BackColor = IIf(vblnLibero, SystemColors.Window, SystemColors.Control)
        '
        Me.cmdOK.Visible = vblnLibero
        Me.cmdCopia.Visible = vblnLibero
        '
        mblnUpdate = False
    End Sub

    ''' <summary>
    ''' Returns True when a field is missing, the reverse of success. Both fields are checked so one
    ''' message lists every blank one; focus ends on the last blank field. Spaces alone count as
    ''' filled.
    ''' </summary>
    Private Function CheckItem() As Boolean
        Dim strMsg As String = ""
        Dim blnError As Boolean = False
        '
        If Me.txtLavStudio.Text = "" Then
            blnError = True
            strMsg = strMsg & My.Resources.strEcStudioMsg01 & vbCrLf
            Me.txtLavStudio.Focus()
        End If
        If Me.txtLavIndir.Text = "" Then
            blnError = True
            strMsg = strMsg & My.Resources.strEcStudioMsg02 & vbCrLf
            Me.txtLavIndir.Focus()
        End If
        '
        If blnError AndAlso strMsg <> "" Then mclsMsg.Message(strMsg, "x", "")
        '
        CheckItem = blnError
    End Function
#End Region

#Region "Controls events handlers"
    Private Sub cmdAnnulla_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAnnulla.Click
        mblnUpdate = False
        ' Hidden first, so the FormClosing that Mono raises on DialogResult sees it closed; Mono
        ' enables the caller's window again only when the dialog ends through DialogResult.
        Me.Hide() : Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub cmdCopia_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCopia.Click
        Me.txtLavStudio.Text = Me.txtUtStudio.Text
        Me.txtLavIndir.Text = Me.txtUtIndir.Text
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        If Not CheckItem() Then Me.Hide() : Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' A user close (such as Alt+F4) is treated as Annulla and cancelled, so the form is only
    ''' hidden and the caller can still read Updated. Mono also reports UserClosing when OK or
    ''' Annulla hide the dialog; the form is then no longer visible. Under Mono a cancelled close
    ''' leaves the caller's window disabled, so there the close goes on with Updated False.
    ''' </summary>
    Private Sub frmUEcStudio_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If eventArgs.CloseReason = CloseReason.UserClosing AndAlso Me.Visible Then
            If EcBase.InstalledOS() = EcBase.eInstalledOS.Unix Then mblnUpdate = False : Exit Sub
            cmdAnnulla_Click(cmdAnnulla, New System.EventArgs())
            eventArgs.Cancel = True
        End If
    End Sub

    Private Sub txtLav_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLavIndir.Enter, txtLavStudio.Enter
        Dim myTextBox As TextBox = CType(sender, TextBox)
        myTextBox.SelectionStart = 0
        myTextBox.SelectionLength = Len(myTextBox.Text)
    End Sub

    Private Sub txtLav_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLavIndir.TextChanged, txtLavStudio.TextChanged
        ' Also fires when ShowItem or Copia set the text. ShowItem clears the flag afterwards, so
        ' only later changes count, and Annulla clears it again.
        mblnUpdate = True
    End Sub

#End Region


End Class
#End Region
