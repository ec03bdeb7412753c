<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUEcCombo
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
    Friend WithEvents lvwCombo As System.Windows.Forms.ListView
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUEcCombo))
        Me.lvwCombo = New System.Windows.Forms.ListView
        Me.SuspendLayout()
        '
        'lvwCombo
        '
        Me.lvwCombo.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.lvwCombo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lvwCombo, "lvwCombo")
        Me.lvwCombo.FullRowSelect = True
        Me.lvwCombo.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvwCombo.HideSelection = False
        Me.lvwCombo.MultiSelect = False
        Me.lvwCombo.Name = "lvwCombo"
        Me.lvwCombo.ShowGroups = False
        Me.lvwCombo.UseCompatibleStateImageBehavior = False
        Me.lvwCombo.View = System.Windows.Forms.View.Details
        Me.lvwCombo.VirtualListSize = 5
        '
        'frmUEcCombo
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ControlBox = False
        Me.Controls.Add(Me.lvwCombo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmUEcCombo"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
