<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EcDatePick
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlBordo = New Valvano.ECPanel()
        Me.dtmDate = New System.Windows.Forms.DateTimePicker()
        Me.chkValid = New System.Windows.Forms.CheckBox()
        Me.pnlBordo.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlBordo
        '
        Me.pnlBordo.BackColor = System.Drawing.Color.Transparent
        Me.pnlBordo.BorderColor = System.Drawing.Color.Black
        Me.pnlBordo.BorderWidth = 1
        Me.pnlBordo.Controls.Add(Me.dtmDate)
        Me.pnlBordo.Controls.Add(Me.chkValid)
        Me.pnlBordo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBordo.HighLightedBorderColor = System.Drawing.Color.Red
        Me.pnlBordo.HighLightOnMouseHover = True
        Me.pnlBordo.Location = New System.Drawing.Point(0, 0)
        Me.pnlBordo.Name = "pnlBordo"
        Me.pnlBordo.Padding = New System.Windows.Forms.Padding(1)
        Me.pnlBordo.Size = New System.Drawing.Size(120, 22)
        Me.pnlBordo.TabIndex = 0
        '
        'dtmDate
        '
        Me.dtmDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dtmDate.Enabled = False
        Me.dtmDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtmDate.Location = New System.Drawing.Point(20, 1)
        Me.dtmDate.Name = "dtmDate"
        Me.dtmDate.Size = New System.Drawing.Size(99, 20)
        Me.dtmDate.TabIndex = 0
        '
        'chkValid
        '
        Me.chkValid.AutoSize = True
        Me.chkValid.BackColor = System.Drawing.Color.Transparent
        Me.chkValid.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkValid.Dock = System.Windows.Forms.DockStyle.Left
        Me.chkValid.Location = New System.Drawing.Point(1, 1)
        Me.chkValid.Name = "chkValid"
        Me.chkValid.Padding = New System.Windows.Forms.Padding(2)
        Me.chkValid.Size = New System.Drawing.Size(19, 20)
        Me.chkValid.TabIndex = 1
        Me.chkValid.UseVisualStyleBackColor = False
        '
        'EcDatePick
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlBordo)
        Me.Name = "EcDatePick"
        Me.Size = New System.Drawing.Size(120, 22)
        Me.pnlBordo.ResumeLayout(False)
        Me.pnlBordo.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlBordo As Valvano.ECPanel
    Friend WithEvents dtmDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents chkValid As System.Windows.Forms.CheckBox

End Class
