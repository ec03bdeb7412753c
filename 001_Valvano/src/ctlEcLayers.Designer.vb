<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ctlEcLayers
  Inherits System.Windows.Forms.UserControl

  'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
  <System.Diagnostics.DebuggerNonUserCode()>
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
  <System.Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlEcLayers))
    Me.picDraw = New System.Windows.Forms.PictureBox()
    CType(Me.picDraw, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'picDraw
    '
    Me.picDraw.BackColor = System.Drawing.Color.White
    resources.ApplyResources(Me.picDraw, "picDraw")
    Me.picDraw.Name = "picDraw"
    Me.picDraw.TabStop = False
    '
    'ctlEcLayers
    '
    resources.ApplyResources(Me, "$this")
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.picDraw)
    Me.Name = "ctlEcLayers"
    CType(Me.picDraw, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents picDraw As System.Windows.Forms.PictureBox

End Class
