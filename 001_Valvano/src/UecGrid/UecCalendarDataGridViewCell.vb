' Implements a DataGridView text-box cell that edits dates through a UecCalendarControl editor and
' formats them with the short-date pattern. When editing begins, the cell's value is coerced to a
' Date, with non-Date values replaced by the current time, and then copied into the grid's editing
' control. The cell keeps a reference to that editor until the grid detaches it. Painting grays
' the cell when its owning UecDataGridView is disabled and GrayOnDisable is set, and formatting
' applies the same non-Date substitution used for editing.
Imports System.Drawing.Design

Namespace UecGrid

  Public Class UecCalendarDataGridViewCell
    Inherits DataGridViewTextBoxCell

    Private WithEvents ctl As UecCalendarControl
    Private format As String

    Public Sub New()
      ' "d" is the standard short-date pattern, so only the date part is shown, in the current
      ' culture's layout.
      Me.Style.Format = "d"
      ' The field is shared per thread, so only the first cell constructed on each thread creates
      ' the instance.
      If (mobjPaintingControl Is Nothing) Then
        mobjPaintingControl = New UecCalendarControl()
      End If
    End Sub

#Region " CELL "

    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As DataGridViewCellStyle)
      ' Mono's grid has already created the editor from EditType; its base would replace it.
      If EcBase.InstalledOS() <> EcBase.eInstalledOS.Unix Then MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)

      ' The grid builds its editor from EditType, which is why this cast to UecCalendarControl
      ' holds.
      ctl = CType(DataGridView.EditingControl, UecCalendarControl)

      'fix 01
      If TypeOf Me.Value Is Date Then
        Dim D As Date = Me.Value
        If (D < System.DateTime.MinValue) Then
          Me.Value = System.DateTime.MinValue
        ElseIf (D > System.DateTime.MaxValue) Then
          Me.Value = System.DateTime.MaxValue
        End If
      Else
        ' Blank values such as Nothing or DBNull are overwritten here, so merely entering edit
        ' mode on an empty cell stores the current time in it.
        Me.Value = System.DateTime.Now
      End If

      ctl.Value = Me.Value
    End Sub

    Public Overrides Sub DetachEditingControl()
      ' Dropping the reference before the base detach stops the cell from holding the editor after
      ' editing ends.
      Me.ctl = Nothing
      MyBase.DetachEditingControl()
    End Sub

    Public Overrides ReadOnly Property EditType() As System.Type
      Get
        Return GetType(UecCalendarControl)
      End Get
    End Property

    Public Overrides ReadOnly Property ValueType() As System.Type
      Get
        Return GetType(DateTime)
      End Get
    End Property

    Public Overrides ReadOnly Property DefaultNewRowValue() As Object
      Get
        Return System.DateTime.Now
      End Get
    End Property

#End Region

#Region " PAINT "

    Protected Overrides Sub Paint(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle, ByVal cellBounds As System.Drawing.Rectangle, ByVal rowIndex As Integer, ByVal cellState As System.Windows.Forms.DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)

      Dim bGray As Boolean = False
      If (DataGridView IsNot Nothing) AndAlso (TypeOf DataGridView Is UecDataGridView) Then
        ' Both conditions must hold; a disabled grid with GrayOnDisable False keeps its normal
        ' colors.
        bGray = (Not DataGridView.Enabled) And CType(DataGridView, UecDataGridView).GrayOnDisable
      End If

      If (bGray) Then
        ' Overriding the selection colors too keeps a selected cell from showing its highlight
        ' while the grid is disabled.
        cellStyle.SelectionBackColor = SystemColors.Control
        cellStyle.BackColor = SystemColors.Control
        cellStyle.SelectionForeColor = SystemColors.GrayText
        cellStyle.ForeColor = SystemColors.GrayText
      End If

      MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
    End Sub

    <ThreadStatic()> Shared mobjPaintingControl As UecCalendarControl

    Protected Overrides Function GetFormattedValue(ByVal value As Object, ByVal rowIndex As Integer, ByRef cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal valueTypeConverter As System.ComponentModel.TypeConverter, ByVal formattedValueTypeConverter As System.ComponentModel.TypeConverter, ByVal context As System.Windows.Forms.DataGridViewDataErrorContexts) As Object
      'fix 01
      If TypeOf value Is Date Then
        Dim D As Date = value
        If (D < System.DateTime.MinValue) Then
          value = System.DateTime.MinValue
        ElseIf (D > System.DateTime.MaxValue) Then
          value = System.DateTime.MaxValue
        End If
      Else
        ' Only the local copy changes, so a blank cell displays today's date while its stored
        ' Value stays blank.
        value = System.DateTime.Now
      End If

      Return MyBase.GetFormattedValue(value, rowIndex, cellStyle, valueTypeConverter, formattedValueTypeConverter, context)
    End Function

#End Region

  End Class

End Namespace
