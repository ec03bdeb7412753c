<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class uecText
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            ' The last drop-down goes with the control (its host disposes the list or custom control).
            If disposing AndAlso Me.mDropDown IsNot Nothing Then Me.mDropDown.Dispose()
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(uecText))
        Me.lblText = New System.Windows.Forms.Label
        Me.objToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCbo = New Valvano.uecCmd
        Me.cmdText = New Valvano.ButtonCmd
        Me.txtText = New Valvano.ctlEcTextBox
        Me.SuspendLayout()
        '
        'lblText
        '
        Me.lblText.BackColor = System.Drawing.Color.LemonChiffon
        Me.lblText.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblText.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.lblText, "lblText")
        Me.lblText.Name = "lblText"
        '
        'objToolTip
        '
        Me.objToolTip.AutoPopDelay = 32000
        Me.objToolTip.InitialDelay = 5
        Me.objToolTip.ReshowDelay = 1
        '
        'cmdCbo
        '
        Me.cmdCbo.Image = My.Resources.Resources.icoCombo
        resources.ApplyResources(Me.cmdCbo, "cmdCbo")
        Me.cmdCbo.Name = "cmdCbo"
        Me.cmdCbo.TabStop = False
        Me.cmdCbo.UseVisualStyleBackColor = True
        '
        'cmdText
        '
        resources.ApplyResources(Me.cmdText, "cmdText")
        Me.cmdText.AutoEllipsis = True
        Me.cmdText.BackColor = System.Drawing.SystemColors.Control
        Me.cmdText.Name = "cmdText"
        Me.cmdText.TabStop = False
        Me.cmdText.UseVisualStyleBackColor = False
        '
        'txtText
        '
        Me.txtText.BackColor = System.Drawing.SystemColors.Window
        Me.txtText.Cursor = System.Windows.Forms.Cursors.IBeam
        resources.ApplyResources(Me.txtText, "txtText")
        Me.txtText.Name = "txtText"
        '
        'uecText
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Controls.Add(Me.lblText)
        Me.Controls.Add(Me.cmdCbo)
        Me.Controls.Add(Me.cmdText)
        Me.Controls.Add(Me.txtText)
        Me.Name = "uecText"
        resources.ApplyResources(Me, "$this")
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtText As Valvano.ctlEcTextBox
    Friend WithEvents cmdText As Valvano.ButtonCmd
    Friend WithEvents cmdCbo As Valvano.uecCmd
    Friend WithEvents lblText As System.Windows.Forms.Label
    Friend WithEvents objToolTip As System.Windows.Forms.ToolTip

End Class
