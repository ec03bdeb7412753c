<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUEcAbout
    Inherits System.Windows.Forms.Form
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
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents lblNome As System.Windows.Forms.Label
    Public WithEvents lblIndirizzo As System.Windows.Forms.Label
    Public WithEvents lblNumero As System.Windows.Forms.Label
    Public WithEvents lblVersion As System.Windows.Forms.Label
    Public WithEvents lblProductName As System.Windows.Forms.Label
    Public WithEvents lblScritta As System.Windows.Forms.Label
    '------------------------------------------------------------------------

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.cmdOK = New System.Windows.Forms.Button
        Me.lblNome = New System.Windows.Forms.Label
        Me.lblIndirizzo = New System.Windows.Forms.Label
        Me.lblNumero = New System.Windows.Forms.Label
        Me.lblVersion = New System.Windows.Forms.Label
        Me.lblProductName = New System.Windows.Forms.Label
        Me.lblScritta = New System.Windows.Forms.Label
        Me.lnkWeb = New System.Windows.Forms.LinkLabel
        Me.lblLibrariesVer = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(332, 324)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(75, 24)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'lblNome
        '
        Me.lblNome.BackColor = System.Drawing.Color.Transparent
        Me.lblNome.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblNome.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblNome.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblNome.Location = New System.Drawing.Point(8, 204)
        Me.lblNome.Name = "lblNome"
        Me.lblNome.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblNome.Size = New System.Drawing.Size(400, 36)
        Me.lblNome.TabIndex = 8
        '
        'lblIndirizzo
        '
        Me.lblIndirizzo.BackColor = System.Drawing.Color.Transparent
        Me.lblIndirizzo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblIndirizzo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblIndirizzo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblIndirizzo.Location = New System.Drawing.Point(8, 243)
        Me.lblIndirizzo.Name = "lblIndirizzo"
        Me.lblIndirizzo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblIndirizzo.Size = New System.Drawing.Size(400, 36)
        Me.lblIndirizzo.TabIndex = 7
        '
        'lblNumero
        '
        Me.lblNumero.BackColor = System.Drawing.Color.Transparent
        Me.lblNumero.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblNumero.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblNumero.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblNumero.Location = New System.Drawing.Point(8, 282)
        Me.lblNumero.Name = "lblNumero"
        Me.lblNumero.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblNumero.Size = New System.Drawing.Size(400, 20)
        Me.lblNumero.TabIndex = 6
        '
        'lblVersion
        '
        Me.lblVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblVersion.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblVersion.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblVersion.Location = New System.Drawing.Point(8, 172)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblVersion.Size = New System.Drawing.Size(400, 16)
        Me.lblVersion.TabIndex = 3
        Me.lblVersion.Text = "Versione X.Y"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblProductName
        '
        Me.lblProductName.BackColor = System.Drawing.Color.Transparent
        Me.lblProductName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblProductName.Font = New System.Drawing.Font("Times New Roman", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProductName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblProductName.Location = New System.Drawing.Point(0, 72)
        Me.lblProductName.Name = "lblProductName"
        Me.lblProductName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblProductName.Size = New System.Drawing.Size(412, 100)
        Me.lblProductName.TabIndex = 2
        Me.lblProductName.Text = "EcXXX - Programma Valvano"
        Me.lblProductName.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblScritta
        '
        Me.lblScritta.BackColor = System.Drawing.Color.Transparent
        Me.lblScritta.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblScritta.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblScritta.Location = New System.Drawing.Point(8, 188)
        Me.lblScritta.Name = "lblScritta"
        Me.lblScritta.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblScritta.Size = New System.Drawing.Size(263, 16)
        Me.lblScritta.TabIndex = 1
        Me.lblScritta.Text = "Programma dato in licenza a:"
        '
        'lnkWeb
        '
        Me.lnkWeb.AutoSize = True
        Me.lnkWeb.BackColor = System.Drawing.Color.Transparent
        Me.lnkWeb.Location = New System.Drawing.Point(8, 335)
        Me.lnkWeb.Name = "lnkWeb"
        Me.lnkWeb.Size = New System.Drawing.Size(82, 13)
        Me.lnkWeb.TabIndex = 12
        Me.lnkWeb.TabStop = True
        Me.lnkWeb.Text = "www.valvano.it"
        '
        'lblLibrariesVer
        '
        Me.lblLibrariesVer.BackColor = System.Drawing.Color.Transparent
        Me.lblLibrariesVer.Location = New System.Drawing.Point(277, 188)
        Me.lblLibrariesVer.Name = "lblLibrariesVer"
        Me.lblLibrariesVer.Size = New System.Drawing.Size(131, 16)
        Me.lblLibrariesVer.TabIndex = 13
        Me.lblLibrariesVer.Text = "(T 1.0.0, L 1.0.0)"
        Me.lblLibrariesVer.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'frmUEcAbout
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdOK
        Me.ClientSize = New System.Drawing.Size(414, 355)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblLibrariesVer)
        Me.Controls.Add(Me.lnkWeb)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lblNome)
        Me.Controls.Add(Me.lblIndirizzo)
        Me.Controls.Add(Me.lblNumero)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.lblProductName)
        Me.Controls.Add(Me.lblScritta)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUEcAbout"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = " "
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lnkWeb As System.Windows.Forms.LinkLabel
    Friend WithEvents lblLibrariesVer As System.Windows.Forms.Label
#End Region 
End Class
