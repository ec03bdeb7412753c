' Hosts a DateTimePicker in short date format as the DataGridView editing control for date cells.
' The grid assigns the owning grid, row index and cell style. The control hands its date back as a
' short date string. On each value change while a grid is attached, it marks itself changed and
' tells the grid the current cell is dirty, so the edit can be committed.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel

Namespace UecGrid
  Public Class UecCalendarControl
    Inherits DateTimePicker
    Implements IDataGridViewEditingControl
    ''' <summary>
    ''' Assigned by the grid through EditingControlDataGridView; while it is Nothing, OnValueChanged
    ''' reports nothing.
    ''' </summary>
    Private dataGridViewControl As DataGridView
    ''' <summary>
    ''' Set True by OnValueChanged; the grid reads and resets it through EditingControlValueChanged.
    ''' </summary>
    Private valueIsChanged As Boolean = False
    Private rowIndexNum As Integer

    Public Sub New()
      MyBase.New()
      Me.Format = DateTimePickerFormat.[Short]
    End Sub

    Property EditingControlFormattedValue() As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
      Get
        ' Gives the same current-culture short date text as GetEditingControlFormattedValue, and
        ' the setter reads that text back with DateTime.Parse.
        Return Me.Value.ToShortDateString()
      End Get
      Set(ByVal value As Object)
        ' Values that are not strings are ignored and the date stays as it was; a string that is
        ' not a date makes DateTime.Parse throw.
        If TypeOf value Is [String] Then
          Me.Value = DateTime.Parse(DirectCast(value, [String]))
        End If
      End Set
    End Property

    Function GetEditingControlFormattedValue(ByVal context As DataGridViewDataErrorContexts) As Object _
     Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
      Return Me.Value.ToShortDateString()
    End Function

    Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As DataGridViewCellStyle) _
     Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
      Me.Font = dataGridViewCellStyle.Font
      Me.CalendarForeColor = dataGridViewCellStyle.ForeColor
      Me.CalendarMonthBackground = dataGridViewCellStyle.BackColor
    End Sub

    Property EditingControlRowIndex() As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
      Get
        Return rowIndexNum
      End Get
      Set(ByVal value As Integer)
        rowIndexNum = value
      End Set
    End Property

    Function EditingControlWantsInputKey(ByVal key As Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean _
     Implements IDataGridViewEditingControl.EditingControlWantsInputKey
      ' Masking with KeyCode drops Shift, Ctrl and Alt, so Shift+Left counts as Left. Arrows,
      ' Home, End and the paging keys stay with the picker to move between date parts; other keys
      ' go to it only when the grid does not want them.
      Select Case key And Keys.KeyCode
        Case Keys.Left, Keys.Up, Keys.Down, Keys.Right, Keys.Home, Keys.[End], Keys.PageDown, Keys.PageUp
          Return True
        Case Else
          Return Not dataGridViewWantsInputKey
      End Select
    End Function

    ''' <summary>
    ''' Nothing needs preparing here; selectAll is ignored.
    ''' </summary>
    Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
    End Sub

    ReadOnly Property RepositionEditingControlOnValueChange() As Boolean _
     Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
      Get
        Return False
      End Get
    End Property

    Property EditingControlDataGridView() As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
      Get
        Return dataGridViewControl
      End Get
      Set(ByVal value As DataGridView)
        dataGridViewControl = value
      End Set
    End Property

    Property EditingControlValueChanged() As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
      Get
        Return valueIsChanged
      End Get
      Set(ByVal value As Boolean)
        valueIsChanged = value
      End Set
    End Property

    Public ReadOnly Property EditingPanelCursor() As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
      Get
        Return MyBase.Cursor
      End Get
    End Property

    Protected Overrides Sub OnValueChanged(ByVal eventargs As EventArgs)
      ' Notify the DataGridView that the contents of the cell have changed.
      If Me.EditingControlDataGridView IsNot Nothing Then
        valueIsChanged = True
        Me.EditingControlDataGridView.NotifyCurrentCellDirty(True)
        MyBase.OnValueChanged(eventargs)
      End If
    End Sub

  End Class
End Namespace
