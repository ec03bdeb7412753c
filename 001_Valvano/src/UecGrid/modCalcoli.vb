' Holds helper functions for the grid code: one places an editing control inside its cell, and the
' other turns a filter string into a WHERE clause.
Namespace UecGrid
  Module modCalcoli
    ''' <summary>
    ''' Example: a 30-pixel cell with a 13-pixel font gives a preferredHeight of 16. Middle
    ''' alignments move Y down 7, bottom ones move it down 14, and top ones leave it; a cell no
    ''' taller than 16 is left in place.
    ''' </summary>
    Public Function GetAdjustedEditingControlBounds(ByVal editingControlBounds As Rectangle, ByVal cellStyle As DataGridViewCellStyle) As Rectangle
      ' Adds a 1-pixel padding on the left and right of the editing control.
      editingControlBounds.X += 1
      editingControlBounds.Width = Math.Max(0, editingControlBounds.Width - 2)

      ' Adjusts the vertical location of the editing control:
      Dim preferredHeight As Integer = cellStyle.Font.Height + 3
      If preferredHeight < editingControlBounds.Height Then
        Select Case cellStyle.Alignment
          Case DataGridViewContentAlignment.MiddleLeft, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleRight
            editingControlBounds.Y += (editingControlBounds.Height - preferredHeight) / 2
          Case DataGridViewContentAlignment.BottomLeft, DataGridViewContentAlignment.BottomCenter, DataGridViewContentAlignment.BottomRight
            editingControlBounds.Y += editingControlBounds.Height - preferredHeight
        End Select
      End If
      Return editingControlBounds
    End Function
    ''' <summary>
    ''' A single-element delimiter array shared by calls to createStrWhere.
    ''' </summary>
    Private mstrDelimiter(0) As String

    ''' <summary>
    ''' Keeps only the text before " ORDER BY ", then appends " AND " when it holds " WHERE ", or
    ''' else prefixes " WHERE ". Example: "X = 1 ORDER BY Y" gives " WHERE X = 1".
    ''' </summary>
    Public Function createStrWhere(ByVal vstrWhereComboInit As String) As String
      Dim strWhere As String = String.Empty
      'eliminare eventualmente ORDER BY
      Dim WhereUpper As String = vstrWhereComboInit.ToUpper
      If WhereUpper.Contains(" ORDER BY ") Then
        mstrDelimiter(0) = " ORDER BY "
        strWhere = WhereUpper.Split(mstrDelimiter, StringSplitOptions.None)(0)
      Else
        strWhere = vstrWhereComboInit
      End If
      If strWhere.Contains(" WHERE ") Then
        strWhere += " AND "
      Else
        strWhere = " WHERE " & strWhere
      End If
      Return strWhere
    End Function

  End Module
End Namespace
