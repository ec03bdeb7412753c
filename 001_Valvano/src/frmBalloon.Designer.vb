Partial Class frmBalloon
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    Private Sub InitializeComponent()
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(frmBalloon))
        SuspendLayout()
        resources.ApplyResources(Me, "$this")
        Name = "frmBalloon"
        ResumeLayout(False)

    End Sub
End Class
