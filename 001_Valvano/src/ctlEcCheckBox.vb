''' <summary>
''' A checkbox that raises ValidateCheckChanging after Checked has changed but before CheckedChanged
''' fires. If a handler sets Cancel, the state is flipped back, and the flag stops the reverting
''' change from re-entering, so neither change raises CheckedChanged.
''' </summary>
Public Class ctlEcCheckBox
    Inherits CheckBox

    Private mblnAbortInProgress As Boolean = False

    Public Event ValidateCheckChanging(sender As Object, e As System.ComponentModel.CancelEventArgs)

    Protected Overrides Sub OnCheckedChanged(e As EventArgs)
        If mblnAbortInProgress = True Then Exit Sub
        Dim cea As New System.ComponentModel.CancelEventArgs
        cea.Cancel = False
        RaiseEvent ValidateCheckChanging(Me, cea)
        If cea.Cancel Then
            mblnAbortInProgress = True
            Me.Checked = Not Me.Checked
            mblnAbortInProgress = False
        Else
            MyBase.OnCheckedChanged(e)
        End If
    End Sub
End Class
