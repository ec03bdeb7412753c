''' <summary>
''' Borderless, taskbar-hidden form that opens without taking focus, starts at 0.1 opacity and makes
''' fuchsia pixels see-through, positioned manually.
''' </summary>
Public Class frmBalloon

    Public Sub New()
        InitializeComponent()
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        StartPosition = FormStartPosition.Manual
        ShowInTaskbar = False
        TransparencyKey = Color.Fuchsia
        Opacity = 0.1
    End Sub

    Protected Overrides ReadOnly Property ShowWithoutActivation() As Boolean
        Get
            Return True
        End Get
    End Property
End Class
