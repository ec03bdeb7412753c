<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgMessage
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgMessage))
        Me.pnlCommand = New System.Windows.Forms.Panel()
        Me.cmdUno = New System.Windows.Forms.Button()
        Me.cmdDue = New System.Windows.Forms.Button()
        Me.cmdTre = New System.Windows.Forms.Button()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.pnlIcon = New System.Windows.Forms.Panel()
        Me.picIcon = New System.Windows.Forms.PictureBox()
        Me.pnlMsg = New System.Windows.Forms.Panel()
        Me.chkRepeat = New System.Windows.Forms.CheckBox()
        Me.pnlCommand.SuspendLayout()
        Me.pnlIcon.SuspendLayout()
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMsg.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlCommand
        '
        Me.pnlCommand.BackColor = System.Drawing.SystemColors.Control
        Me.pnlCommand.Controls.Add(Me.cmdUno)
        Me.pnlCommand.Controls.Add(Me.cmdDue)
        Me.pnlCommand.Controls.Add(Me.cmdTre)
        resources.ApplyResources(Me.pnlCommand, "pnlCommand")
        Me.pnlCommand.Name = "pnlCommand"
        '
        'cmdUno
        '
        resources.ApplyResources(Me.cmdUno, "cmdUno")
        Me.cmdUno.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdUno.Name = "cmdUno"
        Me.cmdUno.UseVisualStyleBackColor = True
        '
        'cmdDue
        '
        resources.ApplyResources(Me.cmdDue, "cmdDue")
        Me.cmdDue.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdDue.Name = "cmdDue"
        Me.cmdDue.UseVisualStyleBackColor = True
        '
        'cmdTre
        '
        resources.ApplyResources(Me.cmdTre, "cmdTre")
        Me.cmdTre.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdTre.Name = "cmdTre"
        Me.cmdTre.UseVisualStyleBackColor = True
        '
        'lblMessage
        '
        resources.ApplyResources(Me.lblMessage, "lblMessage")
        Me.lblMessage.Name = "lblMessage"
        '
        'pnlIcon
        '
        Me.pnlIcon.Controls.Add(Me.picIcon)
        resources.ApplyResources(Me.pnlIcon, "pnlIcon")
        Me.pnlIcon.Name = "pnlIcon"
        '
        'picIcon
        '
        resources.ApplyResources(Me.picIcon, "picIcon")
        Me.picIcon.Name = "picIcon"
        Me.picIcon.TabStop = False
        '
        'pnlMsg
        '
        Me.pnlMsg.Controls.Add(Me.lblMessage)
        Me.pnlMsg.Controls.Add(Me.chkRepeat)
        resources.ApplyResources(Me.pnlMsg, "pnlMsg")
        Me.pnlMsg.Name = "pnlMsg"
        '
        'chkRepeat
        '
        resources.ApplyResources(Me.chkRepeat, "chkRepeat")
        Me.chkRepeat.Name = "chkRepeat"
        Me.chkRepeat.UseVisualStyleBackColor = True
        '
        'dlgMessage
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ControlBox = False
        Me.Controls.Add(Me.pnlMsg)
        Me.Controls.Add(Me.pnlIcon)
        Me.Controls.Add(Me.pnlCommand)
        Me.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgMessage"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.pnlCommand.ResumeLayout(False)
        Me.pnlIcon.ResumeLayout(False)
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMsg.ResumeLayout(False)
        Me.pnlMsg.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlCommand As System.Windows.Forms.Panel
    Friend WithEvents cmdTre As System.Windows.Forms.Button
    Friend WithEvents cmdDue As System.Windows.Forms.Button
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents cmdUno As System.Windows.Forms.Button
    Friend WithEvents pnlIcon As System.Windows.Forms.Panel
    Friend WithEvents picIcon As System.Windows.Forms.PictureBox
    Friend WithEvents pnlMsg As System.Windows.Forms.Panel
    Friend WithEvents chkRepeat As System.Windows.Forms.CheckBox
End Class
