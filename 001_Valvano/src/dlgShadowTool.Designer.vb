<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgShadowTool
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgShadowTool))
        Me.pnlCommand = New System.Windows.Forms.Panel()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdAnn = New System.Windows.Forms.Button()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.picAccCened = New System.Windows.Forms.PictureBox()
        Me.txtAlfa = New Valvano.uecText()
        Me.txtL = New Valvano.uecText()
        Me.txtH = New Valvano.uecText()
        Me.txtD = New Valvano.uecText()
        Me.pnlCommand.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picAccCened, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlCommand
        '
        Me.pnlCommand.Controls.Add(Me.cmdOk)
        Me.pnlCommand.Controls.Add(Me.cmdAnn)
        resources.ApplyResources(Me.pnlCommand, "pnlCommand")
        Me.pnlCommand.Name = "pnlCommand"
        '
        'cmdOk
        '
        resources.ApplyResources(Me.cmdOk, "cmdOk")
        Me.cmdOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdAnn
        '
        resources.ApplyResources(Me.cmdAnn, "cmdAnn")
        Me.cmdAnn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdAnn.Name = "cmdAnn"
        Me.cmdAnn.UseVisualStyleBackColor = True
        '
        'Label29
        '
        resources.ApplyResources(Me.Label29, "Label29")
        Me.Label29.Name = "Label29"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackgroundImage = Global.Valvano.My.Resources.Resources.Ombreggiamento
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'picAccCened
        '
        resources.ApplyResources(Me.picAccCened, "picAccCened")
        Me.picAccCened.Name = "picAccCened"
        Me.picAccCened.TabStop = False
        '
        'txtAlfa
        '
        Me.txtAlfa.Alarm = False
        Me.txtAlfa.AutoSizeMode = False
        Me.txtAlfa.BackColor = System.Drawing.SystemColors.Window
        Me.txtAlfa.BorderColor = System.Drawing.Color.Black
        Me.txtAlfa.ComboSql = Nothing
        Me.txtAlfa.CommandType = Valvano.uecText.eCmdType.ecCmdNone
        Me.txtAlfa.ControlType = Valvano.uecText.eTxtType.ecTxtLong
        Me.txtAlfa.CustomComboCtrl = Nothing
        Me.txtAlfa.DisplayValue = Nothing
        Me.txtAlfa.DroppedDown = False
        resources.ApplyResources(Me.txtAlfa, "txtAlfa")
        Me.txtAlfa.HighLightedBorderColor = System.Drawing.Color.Black
        Me.txtAlfa.Image = Nothing
        Me.txtAlfa.MaxDropDownItems = CType(1, Short)
        Me.txtAlfa.MaxLength = 5
        Me.txtAlfa.MaxValue = 0!
        Me.txtAlfa.MinValue = 0!
        Me.txtAlfa.Name = "txtAlfa"
        Me.txtAlfa.ReadOnly = False
        Me.txtAlfa.ReadOnlyBackColor = System.Drawing.Color.LemonChiffon
        Me.txtAlfa.ReadOnlyForeColor = System.Drawing.SystemColors.WindowText
        Me.txtAlfa.ReadWrite = True
        Me.txtAlfa.SelectedIndex = -1
        Me.txtAlfa.SelectedValue = Nothing
        Me.txtAlfa.SelectionStart = 0
        Me.txtAlfa.SubstCR = Valvano.uecText.eSubstCR.ecCrTab
        Me.txtAlfa.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtAlfa.TextD = 0R
        Me.txtAlfa.TextFormat = "0"
        Me.txtAlfa.TextL = 0L
        '
        'txtL
        '
        Me.txtL.Alarm = False
        Me.txtL.AutoSizeMode = False
        Me.txtL.BackColor = System.Drawing.SystemColors.Window
        Me.txtL.BorderColor = System.Drawing.Color.Black
        Me.txtL.ComboSql = Nothing
        Me.txtL.CommandType = Valvano.uecText.eCmdType.ecCmdNone
        Me.txtL.ControlType = Valvano.uecText.eTxtType.ecTxtDecimal
        Me.txtL.CustomComboCtrl = Nothing
        Me.txtL.DisplayValue = Nothing
        Me.txtL.DroppedDown = False
        resources.ApplyResources(Me.txtL, "txtL")
        Me.txtL.HighLightedBorderColor = System.Drawing.Color.Black
        Me.txtL.Image = Nothing
        Me.txtL.MaxDropDownItems = CType(1, Short)
        Me.txtL.MaxLength = 5
        Me.txtL.MaxValue = 0!
        Me.txtL.MinValue = 0!
        Me.txtL.Name = "txtL"
        Me.txtL.ReadOnly = False
        Me.txtL.ReadOnlyBackColor = System.Drawing.Color.LemonChiffon
        Me.txtL.ReadOnlyForeColor = System.Drawing.SystemColors.WindowText
        Me.txtL.ReadWrite = True
        Me.txtL.SelectedIndex = -1
        Me.txtL.SelectedValue = Nothing
        Me.txtL.SelectionStart = 0
        Me.txtL.SubstCR = Valvano.uecText.eSubstCR.ecCrTab
        Me.txtL.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtL.TextD = 0R
        Me.txtL.TextFormat = "0.00"
        Me.txtL.TextL = 0L
        '
        'txtH
        '
        Me.txtH.Alarm = False
        Me.txtH.AutoSizeMode = False
        Me.txtH.BackColor = System.Drawing.SystemColors.Window
        Me.txtH.BorderColor = System.Drawing.Color.Black
        Me.txtH.ComboSql = Nothing
        Me.txtH.CommandType = Valvano.uecText.eCmdType.ecCmdNone
        Me.txtH.ControlType = Valvano.uecText.eTxtType.ecTxtDecimal
        Me.txtH.CustomComboCtrl = Nothing
        Me.txtH.DisplayValue = Nothing
        Me.txtH.DroppedDown = False
        resources.ApplyResources(Me.txtH, "txtH")
        Me.txtH.HighLightedBorderColor = System.Drawing.Color.Black
        Me.txtH.Image = Nothing
        Me.txtH.MaxDropDownItems = CType(1, Short)
        Me.txtH.MaxLength = 5
        Me.txtH.MaxValue = 0!
        Me.txtH.MinValue = 0!
        Me.txtH.Name = "txtH"
        Me.txtH.ReadOnly = False
        Me.txtH.ReadOnlyBackColor = System.Drawing.Color.LemonChiffon
        Me.txtH.ReadOnlyForeColor = System.Drawing.SystemColors.WindowText
        Me.txtH.ReadWrite = True
        Me.txtH.SelectedIndex = -1
        Me.txtH.SelectedValue = Nothing
        Me.txtH.SelectionStart = 0
        Me.txtH.SubstCR = Valvano.uecText.eSubstCR.ecCrTab
        Me.txtH.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtH.TextD = 0R
        Me.txtH.TextFormat = "0.00"
        Me.txtH.TextL = 0L
        '
        'txtD
        '
        Me.txtD.Alarm = False
        Me.txtD.AutoSizeMode = False
        Me.txtD.BackColor = System.Drawing.SystemColors.Window
        Me.txtD.BorderColor = System.Drawing.Color.Black
        Me.txtD.ComboSql = Nothing
        Me.txtD.CommandType = Valvano.uecText.eCmdType.ecCmdNone
        Me.txtD.ControlType = Valvano.uecText.eTxtType.ecTxtDecimal
        Me.txtD.CustomComboCtrl = Nothing
        Me.txtD.DisplayValue = Nothing
        Me.txtD.DroppedDown = False
        resources.ApplyResources(Me.txtD, "txtD")
        Me.txtD.HighLightedBorderColor = System.Drawing.Color.Black
        Me.txtD.Image = Nothing
        Me.txtD.MaxDropDownItems = CType(1, Short)
        Me.txtD.MaxLength = 5
        Me.txtD.MaxValue = 0!
        Me.txtD.MinValue = 0!
        Me.txtD.Name = "txtD"
        Me.txtD.ReadOnly = False
        Me.txtD.ReadOnlyBackColor = System.Drawing.Color.LemonChiffon
        Me.txtD.ReadOnlyForeColor = System.Drawing.SystemColors.WindowText
        Me.txtD.ReadWrite = True
        Me.txtD.SelectedIndex = -1
        Me.txtD.SelectedValue = Nothing
        Me.txtD.SelectionStart = 0
        Me.txtD.SubstCR = Valvano.uecText.eSubstCR.ecCrTab
        Me.txtD.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtD.TextD = 0R
        Me.txtD.TextFormat = "0.00"
        Me.txtD.TextL = 0L
        '
        'dlgShadowTool
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.picAccCened)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.txtAlfa)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtL)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtH)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtD)
        Me.Controls.Add(Me.Label29)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.pnlCommand)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgShadowTool"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.pnlCommand.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picAccCened, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents pnlCommand As System.Windows.Forms.Panel
    Friend WithEvents cmdAnn As System.Windows.Forms.Button
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents txtD As Valvano.uecText
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtH As Valvano.uecText
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtL As Valvano.uecText
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtAlfa As Valvano.uecText
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents picAccCened As System.Windows.Forms.PictureBox

End Class
