<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUEcSplash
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
	Public ToolTip1 As System.Windows.Forms.ToolTip
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblProductName = New System.Windows.Forms.Label
        Me.lblScritta = New System.Windows.Forms.Label
        Me.lblNome = New System.Windows.Forms.Label
        Me.lblIndirizzo = New System.Windows.Forms.Label
        Me.lblNumero = New System.Windows.Forms.Label
        Me.lblVersion = New System.Windows.Forms.Label
        Me.lblProductCode = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblProductName
        '
        Me.lblProductName.BackColor = System.Drawing.Color.Transparent
        Me.lblProductName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblProductName.Font = New System.Drawing.Font("Arial", 21.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProductName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblProductName.Location = New System.Drawing.Point(188, 44)
        Me.lblProductName.Name = "lblProductName"
        Me.lblProductName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblProductName.Size = New System.Drawing.Size(280, 107)
        Me.lblProductName.TabIndex = 0
        Me.lblProductName.Text = "Programma Valvano"
        Me.lblProductName.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblScritta
        '
        Me.lblScritta.BackColor = System.Drawing.Color.Transparent
        Me.lblScritta.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblScritta.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblScritta.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblScritta.Location = New System.Drawing.Point(272, 172)
        Me.lblScritta.Name = "lblScritta"
        Me.lblScritta.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblScritta.Size = New System.Drawing.Size(200, 17)
        Me.lblScritta.TabIndex = 1
        Me.lblScritta.Text = "Programma dato in licenza a:"
        '
        'lblNome
        '
        Me.lblNome.BackColor = System.Drawing.Color.Transparent
        Me.lblNome.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblNome.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNome.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblNome.Location = New System.Drawing.Point(272, 188)
        Me.lblNome.Name = "lblNome"
        Me.lblNome.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblNome.Size = New System.Drawing.Size(200, 28)
        Me.lblNome.TabIndex = 3
        Me.lblNome.Text = "Nome"
        '
        'lblIndirizzo
        '
        Me.lblIndirizzo.BackColor = System.Drawing.Color.Transparent
        Me.lblIndirizzo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblIndirizzo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIndirizzo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblIndirizzo.Location = New System.Drawing.Point(272, 216)
        Me.lblIndirizzo.Name = "lblIndirizzo"
        Me.lblIndirizzo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblIndirizzo.Size = New System.Drawing.Size(200, 28)
        Me.lblIndirizzo.TabIndex = 4
        Me.lblIndirizzo.Text = "Indirizzo"
        '
        'lblNumero
        '
        Me.lblNumero.BackColor = System.Drawing.Color.Transparent
        Me.lblNumero.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblNumero.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNumero.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblNumero.Location = New System.Drawing.Point(272, 244)
        Me.lblNumero.Name = "lblNumero"
        Me.lblNumero.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblNumero.Size = New System.Drawing.Size(200, 16)
        Me.lblNumero.TabIndex = 5
        Me.lblNumero.Text = "Numero"
        '
        'lblVersion
        '
        Me.lblVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblVersion.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblVersion.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblVersion.Location = New System.Drawing.Point(260, 148)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblVersion.Size = New System.Drawing.Size(200, 24)
        Me.lblVersion.TabIndex = 6
        Me.lblVersion.Text = "Versione X.Y"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblProductCode
        '
        Me.lblProductCode.BackColor = System.Drawing.Color.Transparent
        Me.lblProductCode.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblProductCode.Font = New System.Drawing.Font("Arial", 24.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProductCode.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblProductCode.Location = New System.Drawing.Point(188, 8)
        Me.lblProductCode.Name = "lblProductCode"
        Me.lblProductCode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblProductCode.Size = New System.Drawing.Size(280, 37)
        Me.lblProductCode.TabIndex = 2
        Me.lblProductCode.Text = "EC XXX"
        Me.lblProductCode.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'frmUEcSplash
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(474, 274)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.lblNumero)
        Me.Controls.Add(Me.lblIndirizzo)
        Me.Controls.Add(Me.lblNome)
        Me.Controls.Add(Me.lblProductCode)
        Me.Controls.Add(Me.lblScritta)
        Me.Controls.Add(Me.lblProductName)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(3, 3)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUEcSplash"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents lblProductName As System.Windows.Forms.Label
    Public WithEvents lblScritta As System.Windows.Forms.Label
    Public WithEvents lblNome As System.Windows.Forms.Label
    Public WithEvents lblIndirizzo As System.Windows.Forms.Label
    Public WithEvents lblNumero As System.Windows.Forms.Label
    Public WithEvents lblVersion As System.Windows.Forms.Label
    Public WithEvents lblProductCode As System.Windows.Forms.Label
#End Region
End Class
