<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlKTelaio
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlKTelaio))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblTrasm18 = New System.Windows.Forms.Label()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.lblTrasm17 = New System.Windows.Forms.Label()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.lblTrasm16 = New System.Windows.Forms.Label()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.lblTrasm15 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.lblTrasm14 = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.lblTrasm13 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.lblTrasm12 = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.lblTrasm11 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.lblTrasm10 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.lblTrasm09 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.lblTrasm08 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.lblTrasm07 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.lblTrasm06 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.lblTrasm05 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.lblTrasm04 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.lblTrasm03 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.lblTrasm02 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.lblTrasm01 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblTrasm00 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.Controls.Add(Me.lblTrasm18, 2, 19)
        Me.TableLayoutPanel1.Controls.Add(Me.Label46, 1, 19)
        Me.TableLayoutPanel1.Controls.Add(Me.lblTrasm17, 2, 18)
        Me.TableLayoutPanel1.Controls.Add(Me.Label44, 1, 18)
        Me.TableLayoutPanel1.Controls.Add(Me.lblTrasm16, 2, 17)
        Me.TableLayoutPanel1.Controls.Add(Me.Label42, 1, 17)
        Me.TableLayoutPanel1.Controls.Add(Me.lblTrasm15, 2, 16)
        Me.TableLayoutPanel1.Controls.Add(Me.Label40, 1, 16)
        Me.TableLayoutPanel1.Controls.Add(Me.lblTrasm14, 2, 15)
        Me.TableLayoutPanel1.Controls.Add(Me.Label38, 1, 15)
        Me.TableLayoutPanel1.Controls.Add(Me.Label37, 0, 15)
        Me.TableLayoutPanel1.Controls.Add(Me.lblTrasm13, 2, 14)
        Me.TableLayoutPanel1.Controls.Add(Me.Label35, 1, 14)
        Me.TableLayoutPanel1.Controls.Add(Me.Label34, 0, 14)
        Me.TableLayoutPanel1.Controls.Add(Me.lblTrasm12, 2, 13)
        Me.TableLayoutPanel1.Controls.Add(Me.Label32, 1, 13)
        Me.TableLayoutPanel1.Controls.Add(Me.lblTrasm11, 2, 12)
        Me.TableLayoutPanel1.Controls.Add(Me.Label30, 1, 12)
        Me.TableLayoutPanel1.Controls.Add(Me.lblTrasm10, 2, 11)
        Me.TableLayoutPanel1.Controls.Add(Me.Label28, 1, 11)
        Me.TableLayoutPanel1.Controls.Add(Me.lblTrasm09, 2, 10)
        Me.TableLayoutPanel1.Controls.Add(Me.Label26, 1, 10)
        Me.TableLayoutPanel1.Controls.Add(Me.Label25, 0, 10)
        Me.TableLayoutPanel1.Controls.Add(Me.lblTrasm08, 2, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.Label23, 1, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.lblTrasm07, 2, 8)
        Me.TableLayoutPanel1.Controls.Add(Me.Label21, 1, 8)
        Me.TableLayoutPanel1.Controls.Add(Me.lblTrasm06, 2, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.Label19, 1, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.lblTrasm05, 2, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.Label17, 1, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.Label16, 0, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.lblTrasm04, 2, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.Label14, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.lblTrasm03, 2, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.Label12, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.lblTrasm02, 2, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label10, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.lblTrasm01, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label8, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label7, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.lblTrasm00, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label5, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label4, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 1, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'lblTrasm18
        '
        Me.lblTrasm18.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.lblTrasm18, "lblTrasm18")
        Me.lblTrasm18.Name = "lblTrasm18"
        '
        'Label46
        '
        resources.ApplyResources(Me.Label46, "Label46")
        Me.Label46.Name = "Label46"
        '
        'lblTrasm17
        '
        Me.lblTrasm17.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.lblTrasm17, "lblTrasm17")
        Me.lblTrasm17.Name = "lblTrasm17"
        '
        'Label44
        '
        resources.ApplyResources(Me.Label44, "Label44")
        Me.Label44.Name = "Label44"
        '
        'lblTrasm16
        '
        Me.lblTrasm16.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.lblTrasm16, "lblTrasm16")
        Me.lblTrasm16.Name = "lblTrasm16"
        '
        'Label42
        '
        resources.ApplyResources(Me.Label42, "Label42")
        Me.Label42.Name = "Label42"
        '
        'lblTrasm15
        '
        Me.lblTrasm15.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.lblTrasm15, "lblTrasm15")
        Me.lblTrasm15.Name = "lblTrasm15"
        '
        'Label40
        '
        resources.ApplyResources(Me.Label40, "Label40")
        Me.Label40.Name = "Label40"
        '
        'lblTrasm14
        '
        Me.lblTrasm14.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.lblTrasm14, "lblTrasm14")
        Me.lblTrasm14.Name = "lblTrasm14"
        '
        'Label38
        '
        resources.ApplyResources(Me.Label38, "Label38")
        Me.Label38.Name = "Label38"
        '
        'Label37
        '
        resources.ApplyResources(Me.Label37, "Label37")
        Me.Label37.Name = "Label37"
        Me.TableLayoutPanel1.SetRowSpan(Me.Label37, 5)
        '
        'lblTrasm13
        '
        Me.lblTrasm13.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.lblTrasm13, "lblTrasm13")
        Me.lblTrasm13.Name = "lblTrasm13"
        '
        'Label35
        '
        resources.ApplyResources(Me.Label35, "Label35")
        Me.Label35.Name = "Label35"
        '
        'Label34
        '
        resources.ApplyResources(Me.Label34, "Label34")
        Me.Label34.Name = "Label34"
        '
        'lblTrasm12
        '
        Me.lblTrasm12.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.lblTrasm12, "lblTrasm12")
        Me.lblTrasm12.Name = "lblTrasm12"
        '
        'Label32
        '
        resources.ApplyResources(Me.Label32, "Label32")
        Me.Label32.Name = "Label32"
        '
        'lblTrasm11
        '
        Me.lblTrasm11.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.lblTrasm11, "lblTrasm11")
        Me.lblTrasm11.Name = "lblTrasm11"
        '
        'Label30
        '
        resources.ApplyResources(Me.Label30, "Label30")
        Me.Label30.Name = "Label30"
        '
        'lblTrasm10
        '
        Me.lblTrasm10.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.lblTrasm10, "lblTrasm10")
        Me.lblTrasm10.Name = "lblTrasm10"
        '
        'Label28
        '
        resources.ApplyResources(Me.Label28, "Label28")
        Me.Label28.Name = "Label28"
        '
        'lblTrasm09
        '
        Me.lblTrasm09.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.lblTrasm09, "lblTrasm09")
        Me.lblTrasm09.Name = "lblTrasm09"
        '
        'Label26
        '
        resources.ApplyResources(Me.Label26, "Label26")
        Me.Label26.Name = "Label26"
        '
        'Label25
        '
        resources.ApplyResources(Me.Label25, "Label25")
        Me.Label25.Name = "Label25"
        Me.TableLayoutPanel1.SetRowSpan(Me.Label25, 4)
        '
        'lblTrasm08
        '
        Me.lblTrasm08.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.lblTrasm08, "lblTrasm08")
        Me.lblTrasm08.Name = "lblTrasm08"
        '
        'Label23
        '
        resources.ApplyResources(Me.Label23, "Label23")
        Me.Label23.Name = "Label23"
        '
        'lblTrasm07
        '
        Me.lblTrasm07.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.lblTrasm07, "lblTrasm07")
        Me.lblTrasm07.Name = "lblTrasm07"
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        '
        'lblTrasm06
        '
        Me.lblTrasm06.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.lblTrasm06, "lblTrasm06")
        Me.lblTrasm06.Name = "lblTrasm06"
        '
        'Label19
        '
        resources.ApplyResources(Me.Label19, "Label19")
        Me.Label19.Name = "Label19"
        '
        'lblTrasm05
        '
        Me.lblTrasm05.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.lblTrasm05, "lblTrasm05")
        Me.lblTrasm05.Name = "lblTrasm05"
        '
        'Label17
        '
        resources.ApplyResources(Me.Label17, "Label17")
        Me.Label17.Name = "Label17"
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Name = "Label16"
        Me.TableLayoutPanel1.SetRowSpan(Me.Label16, 4)
        '
        'lblTrasm04
        '
        Me.lblTrasm04.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.lblTrasm04, "lblTrasm04")
        Me.lblTrasm04.Name = "lblTrasm04"
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.Name = "Label14"
        '
        'lblTrasm03
        '
        Me.lblTrasm03.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.lblTrasm03, "lblTrasm03")
        Me.lblTrasm03.Name = "lblTrasm03"
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'lblTrasm02
        '
        Me.lblTrasm02.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.lblTrasm02, "lblTrasm02")
        Me.lblTrasm02.Name = "lblTrasm02"
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'lblTrasm01
        '
        Me.lblTrasm01.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.lblTrasm01, "lblTrasm01")
        Me.lblTrasm01.Name = "lblTrasm01"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        Me.TableLayoutPanel1.SetRowSpan(Me.Label7, 4)
        '
        'lblTrasm00
        '
        Me.lblTrasm00.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.lblTrasm00, "lblTrasm00")
        Me.lblTrasm00.Name = "lblTrasm00"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'ctlKTelaio
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "ctlKTelaio"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblTrasm03 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lblTrasm02 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents lblTrasm01 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblTrasm00 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblTrasm18 As System.Windows.Forms.Label
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents lblTrasm17 As System.Windows.Forms.Label
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents lblTrasm16 As System.Windows.Forms.Label
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents lblTrasm15 As System.Windows.Forms.Label
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents lblTrasm14 As System.Windows.Forms.Label
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents lblTrasm13 As System.Windows.Forms.Label
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents lblTrasm12 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents lblTrasm11 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents lblTrasm10 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents lblTrasm09 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents lblTrasm08 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents lblTrasm07 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents lblTrasm06 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents lblTrasm05 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents lblTrasm04 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label

End Class
