<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlEcShadows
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
    'Può essere modificato in Progettazione Windows Form.  
    'Non modificarlo mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlEcShadows))
        Me.tableMain = New System.Windows.Forms.TableLayoutPanel
        Me.picGraph = New System.Windows.Forms.PictureBox
        Me.tableHeader = New System.Windows.Forms.TableLayoutPanel
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.lLatitudine = New System.Windows.Forms.Label
        Me.tableFooter = New System.Windows.Forms.TableLayoutPanel
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.lOggi = New System.Windows.Forms.Label
        Me.lAlbaDescr = New System.Windows.Forms.Label
        Me.lTramontoDescr = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.lAlba = New System.Windows.Forms.Label
        Me.lTramonto = New System.Windows.Forms.Label
        Me.lOraSolare = New System.Windows.Forms.Label
        Me.pic2106 = New System.Windows.Forms.PictureBox
        Me.pic2103 = New System.Windows.Forms.PictureBox
        Me.pic2112 = New System.Windows.Forms.PictureBox
        Me.picOggi = New System.Windows.Forms.PictureBox
        Me.cmdTool = New System.Windows.Forms.Button
        Me.btnCopy = New System.Windows.Forms.Button
        Me.tmrNow = New System.Windows.Forms.Timer(Me.components)
        Me.tableMain.SuspendLayout()
        CType(Me.picGraph, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tableHeader.SuspendLayout()
        Me.tableFooter.SuspendLayout()
        CType(Me.pic2106, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic2103, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic2112, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picOggi, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tableMain
        '
        resources.ApplyResources(Me.tableMain, "tableMain")
        Me.tableMain.Controls.Add(Me.picGraph, 0, 1)
        Me.tableMain.Controls.Add(Me.tableHeader, 0, 0)
        Me.tableMain.Controls.Add(Me.tableFooter, 0, 2)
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
        'tableFooter
        '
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
        Me.tableFooter.Controls.Add(Me.cmdTool, 3, 0)
        Me.tableFooter.Controls.Add(Me.btnCopy, 5, 0)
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
        'cmdTool
        '
        Me.cmdTool.Image = My.Resources.Resources.hammer_screwdriver
        resources.ApplyResources(Me.cmdTool, "cmdTool")
        Me.cmdTool.Name = "cmdTool"
        Me.cmdTool.UseVisualStyleBackColor = True
        '
        'btnCopy
        '
        Me.btnCopy.Image = My.Resources.Resources.copy12
        resources.ApplyResources(Me.btnCopy, "btnCopy")
        Me.btnCopy.Name = "btnCopy"
        Me.btnCopy.UseVisualStyleBackColor = True
        '
        'tmrNow
        '
        Me.tmrNow.Interval = 60000
        '
        'ctlEcShadows
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tableMain)
        Me.Name = "ctlEcShadows"
        Me.tableMain.ResumeLayout(False)
        CType(Me.picGraph, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tableHeader.ResumeLayout(False)
        Me.tableHeader.PerformLayout()
        Me.tableFooter.ResumeLayout(False)
        Me.tableFooter.PerformLayout()
        CType(Me.pic2106, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic2103, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic2112, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picOggi, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tableMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents picGraph As System.Windows.Forms.PictureBox
    Friend WithEvents tableHeader As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lLatitudine As System.Windows.Forms.Label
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
    Friend WithEvents tmrNow As System.Windows.Forms.Timer
    Friend WithEvents pic2106 As System.Windows.Forms.PictureBox
    Friend WithEvents pic2103 As System.Windows.Forms.PictureBox
    Friend WithEvents pic2112 As System.Windows.Forms.PictureBox
    Friend WithEvents picOggi As System.Windows.Forms.PictureBox
    Friend WithEvents btnCopy As System.Windows.Forms.Button
    Friend WithEvents cmdTool As System.Windows.Forms.Button

End Class
