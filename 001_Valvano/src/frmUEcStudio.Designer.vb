<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUEcStudio
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public WithEvents fraSepLav As System.Windows.Forms.GroupBox
    Public WithEvents txtLavStudio As System.Windows.Forms.TextBox
    Public WithEvents txtLavIndir As System.Windows.Forms.TextBox
    Public WithEvents lblLavStudio As System.Windows.Forms.Label
    Public WithEvents lblLavIndir As System.Windows.Forms.Label
    Public WithEvents lblLav As System.Windows.Forms.Label
    Public WithEvents imgLav As System.Windows.Forms.PictureBox
    Public WithEvents fraDati As System.Windows.Forms.Panel
    Public WithEvents cmdCopia As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdAnnulla As System.Windows.Forms.Button
    Public WithEvents fraSepCmd As System.Windows.Forms.GroupBox
    Public WithEvents fraCmd As System.Windows.Forms.Panel
    Public WithEvents txtUtIndir As System.Windows.Forms.TextBox
    Public WithEvents txtUtStudio As System.Windows.Forms.TextBox
    Public WithEvents txtUtCodice As System.Windows.Forms.TextBox
    Public WithEvents fraSepUt As System.Windows.Forms.GroupBox
    Public WithEvents imgUt As System.Windows.Forms.PictureBox
    Public WithEvents lblUtCodice As System.Windows.Forms.Label
    Public WithEvents lblUtStudio As System.Windows.Forms.Label
    Public WithEvents lblUtIndir As System.Windows.Forms.Label
    Public WithEvents lblUtente As System.Windows.Forms.Label
    Public WithEvents fraHeader As System.Windows.Forms.Panel
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.fraDati = New System.Windows.Forms.Panel
        Me.fraSepLav = New System.Windows.Forms.GroupBox
        Me.txtLavStudio = New System.Windows.Forms.TextBox
        Me.txtLavIndir = New System.Windows.Forms.TextBox
        Me.lblLavStudio = New System.Windows.Forms.Label
        Me.lblLavIndir = New System.Windows.Forms.Label
        Me.lblLav = New System.Windows.Forms.Label
        Me.imgLav = New System.Windows.Forms.PictureBox
        Me.fraCmd = New System.Windows.Forms.Panel
        Me.cmdCopia = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdAnnulla = New System.Windows.Forms.Button
        Me.fraSepCmd = New System.Windows.Forms.GroupBox
        Me.fraHeader = New System.Windows.Forms.Panel
        Me.txtUtIndir = New System.Windows.Forms.TextBox
        Me.txtUtStudio = New System.Windows.Forms.TextBox
        Me.txtUtCodice = New System.Windows.Forms.TextBox
        Me.fraSepUt = New System.Windows.Forms.GroupBox
        Me.imgUt = New System.Windows.Forms.PictureBox
        Me.lblUtCodice = New System.Windows.Forms.Label
        Me.lblUtStudio = New System.Windows.Forms.Label
        Me.lblUtIndir = New System.Windows.Forms.Label
        Me.lblUtente = New System.Windows.Forms.Label
        Me.fraDati.SuspendLayout()
        CType(Me.imgLav, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraCmd.SuspendLayout()
        Me.fraHeader.SuspendLayout()
        CType(Me.imgUt, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'fraDati
        '
        Me.fraDati.BackColor = System.Drawing.SystemColors.Control
        Me.fraDati.Controls.Add(Me.fraSepLav)
        Me.fraDati.Controls.Add(Me.txtLavStudio)
        Me.fraDati.Controls.Add(Me.txtLavIndir)
        Me.fraDati.Controls.Add(Me.lblLavStudio)
        Me.fraDati.Controls.Add(Me.lblLavIndir)
        Me.fraDati.Controls.Add(Me.lblLav)
        Me.fraDati.Controls.Add(Me.imgLav)
        Me.fraDati.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraDati.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraDati.Location = New System.Drawing.Point(4, 132)
        Me.fraDati.Name = "fraDati"
        Me.fraDati.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraDati.Size = New System.Drawing.Size(508, 76)
        Me.fraDati.TabIndex = 0
        '
        'fraSepLav
        '
        Me.fraSepLav.BackColor = System.Drawing.SystemColors.Control
        Me.fraSepLav.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraSepLav.Location = New System.Drawing.Point(73, 6)
        Me.fraSepLav.Name = "fraSepLav"
        Me.fraSepLav.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraSepLav.Size = New System.Drawing.Size(800, 2)
        Me.fraSepLav.TabIndex = 13
        Me.fraSepLav.TabStop = False
        '
        'txtLavStudio
        '
        Me.txtLavStudio.AcceptsReturn = True
        Me.txtLavStudio.BackColor = System.Drawing.SystemColors.Window
        Me.txtLavStudio.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtLavStudio.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtLavStudio.Location = New System.Drawing.Point(160, 24)
        Me.txtLavStudio.MaxLength = 0
        Me.txtLavStudio.Name = "txtLavStudio"
        Me.txtLavStudio.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtLavStudio.Size = New System.Drawing.Size(340, 20)
        Me.txtLavStudio.TabIndex = 1
        '
        'txtLavIndir
        '
        Me.txtLavIndir.AcceptsReturn = True
        Me.txtLavIndir.BackColor = System.Drawing.SystemColors.Window
        Me.txtLavIndir.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtLavIndir.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtLavIndir.Location = New System.Drawing.Point(160, 48)
        Me.txtLavIndir.MaxLength = 0
        Me.txtLavIndir.Name = "txtLavIndir"
        Me.txtLavIndir.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtLavIndir.Size = New System.Drawing.Size(340, 20)
        Me.txtLavIndir.TabIndex = 2
        '
        'lblLavStudio
        '
        Me.lblLavStudio.BackColor = System.Drawing.Color.Transparent
        Me.lblLavStudio.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLavStudio.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLavStudio.Location = New System.Drawing.Point(80, 26)
        Me.lblLavStudio.Name = "lblLavStudio"
        Me.lblLavStudio.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLavStudio.Size = New System.Drawing.Size(68, 16)
        Me.lblLavStudio.TabIndex = 19
        Me.lblLavStudio.Text = "Nome studio"
        '
        'lblLavIndir
        '
        Me.lblLavIndir.BackColor = System.Drawing.Color.Transparent
        Me.lblLavIndir.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLavIndir.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLavIndir.Location = New System.Drawing.Point(80, 50)
        Me.lblLavIndir.Name = "lblLavIndir"
        Me.lblLavIndir.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLavIndir.Size = New System.Drawing.Size(68, 16)
        Me.lblLavIndir.TabIndex = 20
        Me.lblLavIndir.Text = "Indirizzo"
        '
        'lblLav
        '
        Me.lblLav.BackColor = System.Drawing.Color.Transparent
        Me.lblLav.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLav.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLav.Location = New System.Drawing.Point(4, 0)
        Me.lblLav.Name = "lblLav"
        Me.lblLav.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLav.Size = New System.Drawing.Size(100, 16)
        Me.lblLav.TabIndex = 0
        Me.lblLav.Text = "Dati lavoro"
        '
        'imgLav
        '
        Me.imgLav.Cursor = System.Windows.Forms.Cursors.Default
        Me.imgLav.Location = New System.Drawing.Point(12, 32)
        Me.imgLav.Name = "imgLav"
        Me.imgLav.Size = New System.Drawing.Size(32, 32)
        Me.imgLav.TabIndex = 21
        Me.imgLav.TabStop = False
        '
        'fraCmd
        '
        Me.fraCmd.BackColor = System.Drawing.SystemColors.Control
        Me.fraCmd.Controls.Add(Me.cmdCopia)
        Me.fraCmd.Controls.Add(Me.cmdOK)
        Me.fraCmd.Controls.Add(Me.cmdAnnulla)
        Me.fraCmd.Controls.Add(Me.fraSepCmd)
        Me.fraCmd.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraCmd.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraCmd.Location = New System.Drawing.Point(4, 236)
        Me.fraCmd.Name = "fraCmd"
        Me.fraCmd.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraCmd.Size = New System.Drawing.Size(508, 32)
        Me.fraCmd.TabIndex = 1
        '
        'cmdCopia
        '
        Me.cmdCopia.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCopia.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCopia.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCopia.Location = New System.Drawing.Point(4, 8)
        Me.cmdCopia.Name = "cmdCopia"
        Me.cmdCopia.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCopia.Size = New System.Drawing.Size(100, 24)
        Me.cmdCopia.TabIndex = 2
        Me.cmdCopia.Text = "&Copia dati utente"
        Me.cmdCopia.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(336, 8)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(80, 24)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'cmdAnnulla
        '
        Me.cmdAnnulla.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAnnulla.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAnnulla.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdAnnulla.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAnnulla.Location = New System.Drawing.Point(424, 8)
        Me.cmdAnnulla.Name = "cmdAnnulla"
        Me.cmdAnnulla.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAnnulla.Size = New System.Drawing.Size(80, 24)
        Me.cmdAnnulla.TabIndex = 1
        Me.cmdAnnulla.Text = "&Annulla"
        Me.cmdAnnulla.UseVisualStyleBackColor = False
        '
        'fraSepCmd
        '
        Me.fraSepCmd.BackColor = System.Drawing.SystemColors.Control
        Me.fraSepCmd.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraSepCmd.Location = New System.Drawing.Point(-12, 0)
        Me.fraSepCmd.Name = "fraSepCmd"
        Me.fraSepCmd.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraSepCmd.Size = New System.Drawing.Size(876, 2)
        Me.fraSepCmd.TabIndex = 11
        Me.fraSepCmd.TabStop = False
        '
        'fraHeader
        '
        Me.fraHeader.BackColor = System.Drawing.SystemColors.Control
        Me.fraHeader.Controls.Add(Me.txtUtIndir)
        Me.fraHeader.Controls.Add(Me.txtUtStudio)
        Me.fraHeader.Controls.Add(Me.txtUtCodice)
        Me.fraHeader.Controls.Add(Me.fraSepUt)
        Me.fraHeader.Controls.Add(Me.imgUt)
        Me.fraHeader.Controls.Add(Me.lblUtCodice)
        Me.fraHeader.Controls.Add(Me.lblUtStudio)
        Me.fraHeader.Controls.Add(Me.lblUtIndir)
        Me.fraHeader.Controls.Add(Me.lblUtente)
        Me.fraHeader.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraHeader.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraHeader.Location = New System.Drawing.Point(4, 12)
        Me.fraHeader.Name = "fraHeader"
        Me.fraHeader.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraHeader.Size = New System.Drawing.Size(508, 112)
        Me.fraHeader.TabIndex = 2
        '
        'txtUtIndir
        '
        Me.txtUtIndir.AcceptsReturn = True
        Me.txtUtIndir.BackColor = System.Drawing.SystemColors.Control
        Me.txtUtIndir.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtUtIndir.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txtUtIndir.Location = New System.Drawing.Point(160, 68)
        Me.txtUtIndir.MaxLength = 0
        Me.txtUtIndir.Name = "txtUtIndir"
        Me.txtUtIndir.ReadOnly = True
        Me.txtUtIndir.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtUtIndir.Size = New System.Drawing.Size(340, 20)
        Me.txtUtIndir.TabIndex = 2
        Me.txtUtIndir.TabStop = False
        '
        'txtUtStudio
        '
        Me.txtUtStudio.AcceptsReturn = True
        Me.txtUtStudio.BackColor = System.Drawing.SystemColors.Control
        Me.txtUtStudio.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtUtStudio.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txtUtStudio.Location = New System.Drawing.Point(160, 44)
        Me.txtUtStudio.MaxLength = 0
        Me.txtUtStudio.Name = "txtUtStudio"
        Me.txtUtStudio.ReadOnly = True
        Me.txtUtStudio.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtUtStudio.Size = New System.Drawing.Size(340, 20)
        Me.txtUtStudio.TabIndex = 1
        Me.txtUtStudio.TabStop = False
        '
        'txtUtCodice
        '
        Me.txtUtCodice.AcceptsReturn = True
        Me.txtUtCodice.BackColor = System.Drawing.SystemColors.Control
        Me.txtUtCodice.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtUtCodice.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txtUtCodice.Location = New System.Drawing.Point(160, 20)
        Me.txtUtCodice.MaxLength = 0
        Me.txtUtCodice.Name = "txtUtCodice"
        Me.txtUtCodice.ReadOnly = True
        Me.txtUtCodice.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtUtCodice.Size = New System.Drawing.Size(80, 20)
        Me.txtUtCodice.TabIndex = 0
        Me.txtUtCodice.TabStop = False
        '
        'fraSepUt
        '
        Me.fraSepUt.BackColor = System.Drawing.SystemColors.Control
        Me.fraSepUt.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraSepUt.Location = New System.Drawing.Point(73, 6)
        Me.fraSepUt.Name = "fraSepUt"
        Me.fraSepUt.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraSepUt.Size = New System.Drawing.Size(800, 2)
        Me.fraSepUt.TabIndex = 12
        Me.fraSepUt.TabStop = False
        '
        'imgUt
        '
        Me.imgUt.Cursor = System.Windows.Forms.Cursors.Default
        Me.imgUt.Location = New System.Drawing.Point(12, 40)
        Me.imgUt.Name = "imgUt"
        Me.imgUt.Size = New System.Drawing.Size(32, 32)
        Me.imgUt.TabIndex = 13
        Me.imgUt.TabStop = False
        '
        'lblUtCodice
        '
        Me.lblUtCodice.BackColor = System.Drawing.Color.Transparent
        Me.lblUtCodice.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUtCodice.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUtCodice.Location = New System.Drawing.Point(80, 22)
        Me.lblUtCodice.Name = "lblUtCodice"
        Me.lblUtCodice.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblUtCodice.Size = New System.Drawing.Size(68, 16)
        Me.lblUtCodice.TabIndex = 16
        Me.lblUtCodice.Text = "Codice"
        '
        'lblUtStudio
        '
        Me.lblUtStudio.BackColor = System.Drawing.Color.Transparent
        Me.lblUtStudio.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUtStudio.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUtStudio.Location = New System.Drawing.Point(80, 46)
        Me.lblUtStudio.Name = "lblUtStudio"
        Me.lblUtStudio.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblUtStudio.Size = New System.Drawing.Size(68, 16)
        Me.lblUtStudio.TabIndex = 17
        Me.lblUtStudio.Text = "Nome studio"
        '
        'lblUtIndir
        '
        Me.lblUtIndir.BackColor = System.Drawing.Color.Transparent
        Me.lblUtIndir.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUtIndir.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUtIndir.Location = New System.Drawing.Point(80, 70)
        Me.lblUtIndir.Name = "lblUtIndir"
        Me.lblUtIndir.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblUtIndir.Size = New System.Drawing.Size(68, 16)
        Me.lblUtIndir.TabIndex = 18
        Me.lblUtIndir.Text = "Indirizzo"
        '
        'lblUtente
        '
        Me.lblUtente.BackColor = System.Drawing.Color.Transparent
        Me.lblUtente.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUtente.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUtente.Location = New System.Drawing.Point(4, 0)
        Me.lblUtente.Name = "lblUtente"
        Me.lblUtente.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblUtente.Size = New System.Drawing.Size(100, 16)
        Me.lblUtente.TabIndex = 0
        Me.lblUtente.Text = "Dati utente"
        '
        'frmUEcStudio
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdAnnulla
        Me.ClientSize = New System.Drawing.Size(514, 275)
        Me.ControlBox = False
        Me.Controls.Add(Me.fraDati)
        Me.Controls.Add(Me.fraCmd)
        Me.Controls.Add(Me.fraHeader)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 23)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUEcStudio"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = " Dati Studio"
        Me.fraDati.ResumeLayout(False)
        Me.fraDati.PerformLayout()
        CType(Me.imgLav, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraCmd.ResumeLayout(False)
        Me.fraHeader.ResumeLayout(False)
        Me.fraHeader.PerformLayout()
        CType(Me.imgUt, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
