Public Class dlgShadowTool

    ''' <summary>
    ''' Componente grafico speciafico del tool
    ''' </summary>
    Dim ctlInfo As New ECBalloon

    Private Sub dlgShadowTool_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Done in Load because picAccCened exists only after InitializeComponent has run.
        ctlInfo.SetBalloon(picAccCened, New ctlAzimut)
    End Sub

End Class
