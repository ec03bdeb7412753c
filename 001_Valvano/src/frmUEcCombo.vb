''' <summary>
''' Wraps a list view as a picker that re-raises the list's events as the form's own Click and
''' LostFocus, so the owner handles the form alone. Hovering selects an item, and a click or
''' activation raises Click.
''' </summary>
Friend Class frmUEcCombo
	Public FocusX As Boolean
	
	''' <summary>
	''' Item activation, by Enter or by the click style the list is set to, becomes the form's
	''' Click.
	''' </summary>
	Private Sub lvwCombo_ItemActivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwCombo.ItemActivate
		Me.OnClick(e)
	End Sub
	
	Private Sub lvwCombo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwCombo.LostFocus
		Me.OnLostFocus(e)
	End Sub
	
	''' <summary>
	''' Selects the item under the pointer before raising Click, unless one-click activation
	''' already raises it. Clicks on empty space raise nothing.
	''' </summary>
	Private Sub lvwCombo_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwCombo.MouseClick
		Dim hti As ListViewHitTestInfo
		hti = Me.lvwCombo.HitTest(e.Location)

		If Not hti.Item Is Nothing Then
            hti.Item.Selected = True
            hti.Item.Focused = True
            If Me.lvwCombo.Activation <> System.Windows.Forms.ItemActivation.OneClick Then
                Me.OnClick(New System.EventArgs)
            End If
        End If
	End Sub

    ''' <summary>
    ''' Selection and focus follow the hovered item, so a later Click acts on the item under the
    ''' pointer. Empty space leaves the selection unchanged.
    ''' </summary>
    Private Sub lvwCombo_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwCombo.MouseMove
        Dim hti As ListViewHitTestInfo
        hti = Me.lvwCombo.HitTest(e.Location)

        If Not hti.Item Is Nothing Then
            hti.Item.Selected = True
            hti.Item.Focused = True
        End If
    End Sub
End Class
