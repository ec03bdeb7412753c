''' <summary>
''' Text box that allows a transparent back colour and starts with the system window colour.
''' </summary>
Public Class ctlEcTextBox
    Inherits System.Windows.Forms.TextBox

    Public Sub New()
        MyBase.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        Me.BackColor = SystemColors.Window
    End Sub
End Class
