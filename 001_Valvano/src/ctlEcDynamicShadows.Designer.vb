<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlEcDynamicShadows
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlEcDynamicShadows))
        Me.tableMain = New System.Windows.Forms.TableLayoutPanel
        Me.picGraph = New System.Windows.Forms.PictureBox
        Me.tableHeader = New System.Windows.Forms.TableLayoutPanel
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.lLatitudine = New System.Windows.Forms.Label
        Me.picInfo = New System.Windows.Forms.PictureBox
        Me.pnlLegend = New System.Windows.Forms.Panel
        Me.ctlLegend = New Valvano.ctlEcDynamicShadowsLegend
        Me.tmrNow = New System.Windows.Forms.Timer(Me.components)
        Me.tableMain.SuspendLayout()
        CType(Me.picGraph, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tableHeader.SuspendLayout()
        CType(Me.picInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlLegend.SuspendLayout()
        Me.SuspendLayout()
        '
        'tableMain
        '
        resources.ApplyResources(Me.tableMain, "tableMain")
        Me.tableMain.Controls.Add(Me.picGraph, 0, 1)
        Me.tableMain.Controls.Add(Me.tableHeader, 0, 0)
        Me.tableMain.Controls.Add(Me.pnlLegend, 0, 2)
        Me.tableMain.Name = "tableMain"
        '
        'picGraph
        '
        resources.ApplyResources(Me.picGraph, "picGraph")
        Me.picGraph.Name = "picGraph"
        Me.picGraph.TabStop = False
        '
        'tableHeader
        '
        resources.ApplyResources(Me.tableHeader, "tableHeader")
        Me.tableHeader.Controls.Add(Me.Label1, 0, 0)
        Me.tableHeader.Controls.Add(Me.Label2, 2, 0)
        Me.tableHeader.Controls.Add(Me.lLatitudine, 4, 0)
        Me.tableHeader.Controls.Add(Me.picInfo, 1, 0)
        Me.tableHeader.Name = "tableHeader"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        Me.tableHeader.SetRowSpan(Me.Label1, 2)
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        Me.tableHeader.SetRowSpan(Me.Label2, 2)
        '
        'lLatitudine
        '
        resources.ApplyResources(Me.lLatitudine, "lLatitudine")
        Me.lLatitudine.Name = "lLatitudine"
        Me.tableHeader.SetRowSpan(Me.lLatitudine, 2)
        '
        'picInfo
        '
        resources.ApplyResources(Me.picInfo, "picInfo")
        Me.picInfo.Image = My.Resources.Info_16x16
        Me.picInfo.Name = "picInfo"
        Me.tableHeader.SetRowSpan(Me.picInfo, 2)
        Me.picInfo.TabStop = False
        '
        'pnlLegend
        '
        Me.pnlLegend.Controls.Add(Me.ctlLegend)
        resources.ApplyResources(Me.pnlLegend, "pnlLegend")
        Me.pnlLegend.Name = "pnlLegend"
        '
        'ctlLegend
        '
        Me.ctlLegend.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.ctlLegend, "ctlLegend")
        Me.ctlLegend.Latitude = 45
        Me.ctlLegend.Name = "ctlLegend"
        Me.ctlLegend.SunDateTime = New Date(2017, 2, 28, 9, 41, 5, 745)
        '
        'tmrNow
        '
        Me.tmrNow.Interval = 60000
        '
        'ctlEcDynamicShadows
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tableMain)
        Me.Name = "ctlEcDynamicShadows"
        Me.tableMain.ResumeLayout(False)
        CType(Me.picGraph, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tableHeader.ResumeLayout(False)
        Me.tableHeader.PerformLayout()
        CType(Me.picInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlLegend.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tableMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents picGraph As System.Windows.Forms.PictureBox
    Friend WithEvents tableHeader As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lLatitudine As System.Windows.Forms.Label
    Friend WithEvents tmrNow As System.Windows.Forms.Timer
    Friend WithEvents picInfo As System.Windows.Forms.PictureBox
    Friend WithEvents pnlLegend As System.Windows.Forms.Panel
    Friend WithEvents ctlLegend As Valvano.ctlEcDynamicShadowsLegend

End Class
