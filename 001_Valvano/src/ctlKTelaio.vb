''' <summary>
''' Provides a drop-down picker panel that offers nineteen fixed numeric values, each shown on its
''' own label. When a label is clicked, its text is parsed back into a Double, stored, and the Close
''' event is raised so the host can read SelectedValue or SelectedText. Pointer hover highlights a
''' label, and leaving it restores the normal background. The interface setters ignore what they are
''' given, so only a click changes the value.
''' </summary>
Public Class ctlKTelaio
    Implements ICustomComboCtrl

    ''' <summary>
    ''' Index n is shown on the label numbered n (lblTrasm00 to lblTrasm18), so the order and the
    ''' count of 19 must match those labels and the Load handler.
    ''' </summary>
    Private madblValori() As Double = {2.8, 2.2, 2, 1.2, 1, 2.2, 2, 1.9, 1.6, 2, 1.8, 1.6, 1.3, 7, 2.8, 2.5, 2.2, 1.6, 1.1}
    ''' <summary>
    ''' Stays 0 until a label is clicked, and both read properties return it.
    ''' </summary>
    Private mdblValore As Double = 0
    Public Event Close As ICustomComboCtrl.CloseEventHandler Implements ICustomComboCtrl.Close

    Public Property SelectedText() As String Implements ICustomComboCtrl.SelectedText
        Get
            ' Uses general formatting, so 7 gives "7" and 2.8 gives "2.8", unlike the one-decimal
            ' label text.
            Return mdblValore.ToString
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Property SelectedValue() As Object Implements ICustomComboCtrl.SelectedValue
        Get
            ' Returns a boxed Double.
            Return mdblValore
        End Get
        Set(ByVal value As Object)

        End Set
    End Property

    Public WriteOnly Property SelectionList() As Object Implements ICustomComboCtrl.SelectionList
        Set(ByVal value As Object)

        End Set
    End Property

    Private Sub ctlKTelaio_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Formats to one decimal, for example 7 becomes "7.0". The click handler later parses this
        ' text, not the array.
        Me.lblTrasm00.Text = madblValori(0).ToString("0.0")
        Me.lblTrasm01.Text = madblValori(1).ToString("0.0")
        Me.lblTrasm02.Text = madblValori(2).ToString("0.0")
        Me.lblTrasm03.Text = madblValori(3).ToString("0.0")
        Me.lblTrasm04.Text = madblValori(4).ToString("0.0")
        Me.lblTrasm05.Text = madblValori(5).ToString("0.0")
        Me.lblTrasm06.Text = madblValori(6).ToString("0.0")
        Me.lblTrasm07.Text = madblValori(7).ToString("0.0")
        Me.lblTrasm08.Text = madblValori(8).ToString("0.0")
        Me.lblTrasm09.Text = madblValori(9).ToString("0.0")
        Me.lblTrasm10.Text = madblValori(10).ToString("0.0")
        Me.lblTrasm11.Text = madblValori(11).ToString("0.0")
        Me.lblTrasm12.Text = madblValori(12).ToString("0.0")
        Me.lblTrasm13.Text = madblValori(13).ToString("0.0")
        Me.lblTrasm14.Text = madblValori(14).ToString("0.0")
        Me.lblTrasm15.Text = madblValori(15).ToString("0.0")
        Me.lblTrasm16.Text = madblValori(16).ToString("0.0")
        Me.lblTrasm17.Text = madblValori(17).ToString("0.0")
        Me.lblTrasm18.Text = madblValori(18).ToString("0.0")

    End Sub

    Private Sub labels_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblTrasm00.Click, lblTrasm01.Click, lblTrasm02.Click, lblTrasm03.Click, lblTrasm04.Click, lblTrasm05.Click, lblTrasm06.Click, lblTrasm07.Click, lblTrasm08.Click, lblTrasm09.Click, lblTrasm10.Click, lblTrasm11.Click, lblTrasm12.Click, lblTrasm13.Click, lblTrasm14.Click, lblTrasm15.Click, lblTrasm16.Click, lblTrasm17.Click, lblTrasm18.Click

        ' Parsing and the "0.0" formatting both use the current culture, so "7.0" reads back as 7
        ' and "2.8" as 2.8.
        mdblValore = CType(CType(sender, System.Windows.Forms.Label).Text, Double)
        ' Raised only after the value is stored, so a listener reading SelectedValue gets the new
        ' value.
        RaiseEvent Close(True)

    End Sub

    Private Sub labels_MouseMove(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblTrasm00.MouseMove, lblTrasm01.MouseMove, lblTrasm02.MouseMove, lblTrasm03.MouseMove, lblTrasm04.MouseMove, lblTrasm05.MouseMove, lblTrasm06.MouseMove, lblTrasm07.MouseMove, lblTrasm08.MouseMove, lblTrasm09.MouseMove, lblTrasm10.MouseMove, lblTrasm11.MouseMove, lblTrasm12.MouseMove, lblTrasm13.MouseMove, lblTrasm14.MouseMove, lblTrasm15.MouseMove, lblTrasm16.MouseMove, lblTrasm17.MouseMove, lblTrasm18.MouseMove
        ' Handles MouseMove, so the highlight is reapplied on every pointer move over the label.
        CType(sender, System.Windows.Forms.Label).BackColor = SystemColors.Highlight
    End Sub

    Private Sub labels_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblTrasm00.MouseLeave, lblTrasm01.MouseLeave, lblTrasm02.MouseLeave, lblTrasm03.MouseLeave, lblTrasm04.MouseLeave, lblTrasm05.MouseLeave, lblTrasm06.MouseLeave, lblTrasm07.MouseLeave, lblTrasm08.MouseLeave, lblTrasm09.MouseLeave, lblTrasm10.MouseLeave, lblTrasm11.MouseLeave, lblTrasm12.MouseLeave, lblTrasm13.MouseLeave, lblTrasm14.MouseLeave, lblTrasm15.MouseLeave, lblTrasm16.MouseLeave, lblTrasm17.MouseLeave, lblTrasm18.MouseLeave
        ' Restores the default window background that MouseMove replaced.
        CType(sender, System.Windows.Forms.Label).BackColor = SystemColors.Window
    End Sub

End Class
