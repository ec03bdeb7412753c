<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlEcDynamicShadowsLegend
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
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlEcDynamicShadowsLegend))
        Me.tableFooter = New System.Windows.Forms.TableLayoutPanel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lOggi = New System.Windows.Forms.Label()
        Me.lAlbaDescr = New System.Windows.Forms.Label()
        Me.lTramontoDescr = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lAlba = New System.Windows.Forms.Label()
        Me.lTramonto = New System.Windows.Forms.Label()
        Me.lOraSolare = New System.Windows.Forms.Label()
        Me.pic2106 = New System.Windows.Forms.PictureBox()
        Me.pic2103 = New System.Windows.Forms.PictureBox()
        Me.pic2112 = New System.Windows.Forms.PictureBox()
        Me.picOggi = New System.Windows.Forms.PictureBox()
        Me.tableFooter.SuspendLayout()
        CType(Me.pic2106, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic2103, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic2112, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picOggi, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tableFooter
        '
        Me.tableFooter.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.tableFooter, "tableFooter")
        Me.tableFooter.Controls.Add(Me.Label4, 1, 0)
        Me.tableFooter.Controls.Add(Me.Label5, 1, 1)
        Me.tableFooter.Controls.Add(Me.Label6, 1, 2)
        Me.tableFooter.Controls.Add(Me.lOggi, 1, 3)
        Me.tableFooter.Controls.Add(Me.lAlbaDescr, 3, 1)
        Me.tableFooter.Controls.Add(Me.lTramontoDescr, 3, 2)
        Me.tableFooter.Controls.Add(Me.Label8, 3, 3)
        Me.tableFooter.Controls.Add(Me.lAlba, 5, 1)
        Me.tableFooter.Controls.Add(Me.lTramonto, 5, 2)
        Me.tableFooter.Controls.Add(Me.lOraSolare, 5, 3)
        Me.tableFooter.Controls.Add(Me.pic2106, 0, 0)
        Me.tableFooter.Controls.Add(Me.pic2103, 0, 1)
        Me.tableFooter.Controls.Add(Me.pic2112, 0, 2)
        Me.tableFooter.Controls.Add(Me.picOggi, 0, 3)
        Me.tableFooter.Name = "tableFooter"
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
        'lOggi
        '
        resources.ApplyResources(Me.lOggi, "lOggi")
        Me.lOggi.Name = "lOggi"
        '
        'lAlbaDescr
        '
        resources.ApplyResources(Me.lAlbaDescr, "lAlbaDescr")
        Me.tableFooter.SetColumnSpan(Me.lAlbaDescr, 2)
        Me.lAlbaDescr.Name = "lAlbaDescr"
        '
        'lTramontoDescr
        '
        resources.ApplyResources(Me.lTramontoDescr, "lTramontoDescr")
        Me.tableFooter.SetColumnSpan(Me.lTramontoDescr, 2)
        Me.lTramontoDescr.Name = "lTramontoDescr"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.tableFooter.SetColumnSpan(Me.Label8, 2)
        Me.Label8.Name = "Label8"
        '
        'lAlba
        '
        resources.ApplyResources(Me.lAlba, "lAlba")
        Me.lAlba.Name = "lAlba"
        '
        'lTramonto
        '
        resources.ApplyResources(Me.lTramonto, "lTramonto")
        Me.lTramonto.Name = "lTramonto"
        '
        'lOraSolare
        '
        resources.ApplyResources(Me.lOraSolare, "lOraSolare")
        Me.lOraSolare.Name = "lOraSolare"
        '
        'pic2106
        '
        resources.ApplyResources(Me.pic2106, "pic2106")
        Me.pic2106.Name = "pic2106"
        Me.pic2106.TabStop = False
        '
        'pic2103
        '
        resources.ApplyResources(Me.pic2103, "pic2103")
        Me.pic2103.Name = "pic2103"
        Me.pic2103.TabStop = False
        '
        'pic2112
        '
        resources.ApplyResources(Me.pic2112, "pic2112")
        Me.pic2112.Name = "pic2112"
        Me.pic2112.TabStop = False
        '
        'picOggi
        '
        resources.ApplyResources(Me.picOggi, "picOggi")
        Me.picOggi.Name = "picOggi"
        Me.picOggi.TabStop = False
        '
        'ctlEcDynamicShadowsLegend
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.tableFooter)
        Me.Name = "ctlEcDynamicShadowsLegend"
        Me.tableFooter.ResumeLayout(False)
        Me.tableFooter.PerformLayout()
        CType(Me.pic2106, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic2103, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic2112, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picOggi, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tableFooter As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lOggi As System.Windows.Forms.Label
    Friend WithEvents lAlbaDescr As System.Windows.Forms.Label
    Friend WithEvents lTramontoDescr As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lAlba As System.Windows.Forms.Label
    Friend WithEvents lTramonto As System.Windows.Forms.Label
    Friend WithEvents lOraSolare As System.Windows.Forms.Label
    Friend WithEvents pic2106 As System.Windows.Forms.PictureBox
    Friend WithEvents pic2103 As System.Windows.Forms.PictureBox
    Friend WithEvents pic2112 As System.Windows.Forms.PictureBox
    Friend WithEvents picOggi As System.Windows.Forms.PictureBox

End Class
