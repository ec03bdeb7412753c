' Lets a DataGridView column hold Decimal values and edit them in a spin box. When a cell is not
' being edited, UecUpDownDataGridViewCell paints it by setting up one hidden NumericUpDown per
' thread and copying its bitmap into the cell. When editing begins, the grid creates a
' UecUpDownControl from EditType. InitializeEditingControl then copies the cell's limits, decimals
' and alignment into that control, and PositionEditingControl places it over the cell. While the
' user types, the control marks the cell dirty through NotifyCurrentCellDirty. Empty values are
' stored and shown as 0, and several steps take a separate path when EcBase.InstalledOS reports
' Unix.
Imports System
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
Imports Valvano.EcModules

Namespace UecGrid
''' <summary>
''' The control the grid hosts while a cell is in edit mode. It keeps the row index, column index
''' and dirty flag that the grid sets and reads back.
''' </summary>
Public Class UecUpDownControl
    Inherits ctlEcNumericUpDown
	Implements IDataGridViewEditingControl
	''' <summary>
	''' Must be set before the text changes or a key is pressed, because OnTextChanged and
	''' OnKeyPress call NotifyCurrentCellDirty on it.
	''' </summary>
	Private dataGridViewControl As DataGridView

Private valueIsChanged As Boolean = False
Private rowIndexNum As Integer
	Private columnIndexNum As Integer
	''' <summary>
	''' Gates OnTextChanged: while False, a text change is neither reported to the grid nor passed
	''' to the base, and that change sets it back to True.
	''' </summary>
	Private inizializzato As Boolean = True
    Private mstrFormatString As String

    ''' <summary>
    ''' Used by ProcessKeyEventArgs to forward a key message to the inner text box on systems other
    ''' than Unix.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("USER32.DLL", EntryPoint:="SendMessage", CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    End Function
    ''' <summary>
    ''' Only font and fore colour come from the style here; InitializeEditingControl sets the back
    ''' colour from the cell's own style.
    ''' </summary>
    Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        Me.Font = dataGridViewCellStyle.Font
        Me.ForeColor = dataGridViewCellStyle.ForeColor
    End Sub
    Public Property EditingControlDataGridView() As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return dataGridViewControl
        End Get
        Set(ByVal value As DataGridView)
            dataGridViewControl = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the Decimal Value, but the setter casts to String and calls Decimal.Parse
    ''' with the current culture, so a non-string or unparsable value throws.
    ''' </summary>
    Public Property EditingControlFormattedValue() As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            Return Me.Value
        End Get
        Set(ByVal value As Object)
            Me.Value = Decimal.Parse(CType(value, String))
        End Set
    End Property

    Public Property EditingControlRowIndex() As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return rowIndexNum
        End Get
        Set(ByVal value As Integer)
            rowIndexNum = value
        End Set
    End Property

Public Property EditingControlColumnIndex() As Integer
		Get
			Return columnIndexNum
		End Get
		Set
			columnIndexNum = Value
		End Set
	End Property

Public Property EditingControlValueChanged() As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
		Get
			Return valueIsChanged
		End Get
		Set
			valueIsChanged = Value
		End Set
	End Property

''' <summary>
''' The key code is masked first, so Shift+A matches Keys.A. Digits, letters A to U and W to Z, and
''' the editing keys stay with the control. Any other key, for example Keys.Up, goes to the grid
''' when the grid wants it: True from the grid gives False here.
''' </summary>
Public Function EditingControlWantsInputKey(ByVal keyData As Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
		Select Case keyData And Keys.KeyCode
            Case Keys.Back, Keys.Delete, Keys.Left, Keys.Right, Keys.Space, Keys.A To Keys.U, Keys.W To Keys.Z, Keys.Separator, Keys.D0 To Keys.D9, Keys.Enter, Keys.Return, Keys.Decimal
                Return True
            Case Else
                Return Not dataGridViewWantsInputKey
        End Select
	End Function

Public ReadOnly Property EditingPanelCursor() As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
		Get
			Return MyBase.Cursor
		End Get
	End Property

''' <summary>
''' Returns the displayed text rather than Value, so the grid parses the same string the user sees.
''' </summary>
Public Function GetEditingControlFormattedValue(ByVal context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
		Return Me.Text
	End Function

	''' <summary>
	''' Text selection is done in OnEnter too; Mono's grid keeps the focus, so OnEnter never runs there.
	''' </summary>
	Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
		' Selecting the whole text lets the first typed character replace the old value.
		If selectAll Then Me.Select(0, Me.Text.Length)
	End Sub

	''' <summary>
	''' True tells the grid to call PositionEditingControl again after a value change.
	''' </summary>
	Public ReadOnly Property RepositionEditingControlOnValueChange() As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
		Get
			Return True
		End Get
	End Property

	Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        ' Implementazione al TextChanged: informa il proprietario della griglia che vi sono dei
        ' cambiamenti.
        If inizializzato Then
			' Setting the flag before notifying ensures that the grid, when it reads
			' EditingControlValueChanged, sees the edit as pending.
			valueIsChanged = True
			Me.EditingControlDataGridView.NotifyCurrentCellDirty(True)
            ' The base handler, which raises TextChanged, runs only when the gate is open.
            MyBase.OnTextChanged(e)
            End If
        inizializzato = True
    End Sub
    ''' <summary>
    ''' Where OnEnter runs, the full text is selected on focus, so typing replaces the value, as
    ''' PrepareEditingControlForEdit does on Mono.
    ''' </summary>
    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        MyBase.OnEnter(e)
        'Seleziono tutto il testo
        Me.Select(0, Me.Text.Length)
    End Sub

    Protected Overloads Overrides Function ProcessKeyEventArgs(ByRef m As System.Windows.Forms.Message) As Boolean
        'Durante la gestione della KEYPRESSED, permette la gestione della PROCESSKEYMESSAGE che gestirà
        'le pressioni dei *TASTI* e il blocco dei *caratteri NON-NUMERICI*

        Dim txtCtrl As TextBox = DirectCast(Me.Controls(1), TextBox)
        ' A forwarded message returns True, marking the key as handled, so the base processing
        ' runs only when no text box is found.
        If txtCtrl IsNot Nothing Then
            ' USER32's SendMessage does nothing under Mono: there the message goes to the text box's WndProc.
            If EcBase.InstalledOS() = EcBase.eInstalledOS.Unix Then ReflectMessage(txtCtrl.Handle, m) Else SendMessage(txtCtrl.Handle, m.Msg, m.WParam, m.LParam)
            Return True
        End If

        Return MyBase.ProcessKeyEventArgs(m)
    End Function
    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        ' Informa il data grid che la cella è stata modificata.
        MyBase.OnKeyPress(e)
        ' Only digits and the minus sign mark the cell dirty here; other text changes are reported
        ' by OnTextChanged.
        If Char.IsDigit(e.KeyChar) Or e.KeyChar = "-"c Then
            valueIsChanged = True
            Me.EditingControlDataGridView.NotifyCurrentCellDirty(True)
        End If
    End Sub
	Public Sub New()
        ' Without a border, the control fits inside the cell's own grid lines.
        Me.BorderStyle = BorderStyle.None
    End Sub

End Class

''' <summary>
''' A text box cell whose value type is Decimal. Its limits, increment, decimal places and alignment
''' are copied to the editing control on each edit and to the shared painting spin box.
''' </summary>
Public Class UecUpDownDataGridViewCell
	Inherits DataGridViewTextBoxCell
	''' <summary>
	''' Holds the editing control only between InitializeEditingControl and DetachEditingControl;
	''' outside that window it is Nothing.
	''' </summary>
	Private WithEvents mobjNUDCtl As UecUpDownControl
	''' <summary>
	''' The defaults give a range of 0 to 100 with step 1 and no decimals.
	''' </summary>
	Private mdecMax As Decimal = 100
	Private mdecMin As Decimal = 0
	Private mdecIncrement As Decimal = 1
	Private mintDecimals As Integer = 0
	Private mobjHAlignment As HorizontalAlignment
    Private mobjImg As Image

    Private mblnAllowMouseWheel As Boolean = True
    ''' <summary>
    ''' One drawing template per UI thread, shared by every cell on that thread. Each Paint
    ''' overwrites its settings before drawing, and the Maximum, Minimum and DecimalPlaces setters
    ''' also write into it, so it holds the last values any cell set.
    ''' </summary>
    <ThreadStatic> Private Shared mobjPaintingNUD As NumericUpDown
    Public Sub New()
        If mobjPaintingNUD Is Nothing Then
            mobjPaintingNUD = New NumericUpDown()
            mobjPaintingNUD.BorderStyle = BorderStyle.None
        End If
    End Sub

    ''' <summary>
    ''' Order matters: base setup, then fetching the editing control, then attaching the grid, all
    ''' before any Text assignment, because setting Text runs OnTextChanged, which needs the grid.
    ''' </summary>
    Public Overloads Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As DataGridViewCellStyle)

		Dim tmpString As String = System.String.Empty

		' Mono's grid has already created the editor from EditType; its base would replace it.
		If EcBase.InstalledOS() <> EcBase.eInstalledOS.Unix Then MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
        mobjNUDCtl = DirectCast(Me.DataGridView.EditingControl, UecUpDownControl)
        ' OnTextChanged below needs the grid; Mono gives it only after this sub.
        mobjNUDCtl.EditingControlDataGridView = Me.DataGridView

        mobjNUDCtl.TextAlign = mobjHAlignment
        mobjNUDCtl.Maximum = mdecMax
        mobjNUDCtl.Minimum = mdecMin
        mobjNUDCtl.Increment = mdecIncrement
        mobjNUDCtl.DecimalPlaces = mintDecimals
        mobjNUDCtl.BackColor = MyBase.Style.BackColor
        mobjNUDCtl.AllowMouseWheel = AllowMouseWheel

        If (Me.Value Is Nothing) OrElse (Me.Value Is DBNull.Value) OrElse (CType(Me.Value, String).Equals(System.String.Empty)) Then Me.Value = 0D
        ' The stored value is copied only when it lies within the limits. With Min 0, Max 100 and
        ' a stored 150, Value is left alone, yet the next line still shows "150".
        If CDec(Me.Value) >= mobjNUDCtl.Minimum AndAlso CDec(Me.Value) <= mobjNUDCtl.Maximum Then _
            mobjNUDCtl.Value = CDec(Me.Value)
        ' The format is "f" followed by the decimal count: with 2 decimals, 3.5 becomes "3.50",
        ' using the current culture's separator.
        mobjNUDCtl.Text = CDec(Me.Value).ToString("f" & mintDecimals)

	End Sub

	Public Overrides Sub DetachEditingControl()
        ' Dropping the reference before the base detaches keeps the cell from touching an editor
        ' the grid may reuse for another cell.
        mobjNUDCtl = Nothing
        MyBase.DetachEditingControl()
	End Sub

    ''' <summary>
    ''' Paints in two stages. The base first draws background and borders with no text. Then either
    ''' the spin box image is drawn into the content area, or the base paints again with the
    ''' formatted text.
    ''' </summary>
    Protected Overrides Sub Paint(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle, ByVal cellBounds As System.Drawing.Rectangle, ByVal rowIndex As Integer, ByVal cellState As System.Windows.Forms.DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)
        Try
            Dim bmp As Bitmap
            Dim drpRect As Rectangle = cellBounds
            Dim drpBorder As Rectangle = Me.BorderWidths(advancedBorderStyle)
            Dim drpPos As Rectangle = Nothing

            Dim blnEnable As Boolean = False
            If Me.DataGridView IsNot Nothing Then
                If TypeOf Me.DataGridView Is UecDataGridView Then
                    ' True only when the grid is a UecDataGridView that is disabled and has
                    ' GrayOnDisable set; in that case the cell is drawn as grey text instead of a
                    ' spin box.
                    blnEnable = Not CType(Me.DataGridView, UecDataGridView).Enabled And CType(Me.DataGridView, UecDataGridView).GrayOnDisable
                End If
            End If
            ' A disposed template cannot be drawn, so a new borderless one takes its place.
            If mobjPaintingNUD.IsDisposed Then
                mobjPaintingNUD = New NumericUpDown() With {.BorderStyle = BorderStyle.None}
            End If


            ' Passing Nothing as the formatted value keeps this first pass from drawing text under
            ' the spin box image.
            MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, Nothing, errorText,
                         cellStyle, advancedBorderStyle, paintParts)


            ' The spin box is drawn only for editable cells that are not greyed. When
            ' PaintOnlySelected is set, it is drawn only for the selected cell; a grid of another
            ' type has no such setting. Otherwise the plain text cell is painted.
            If (Not Me.ReadOnly) And (TypeOf Me.DataGridView IsNot UecDataGridView OrElse Not CType(Me.DataGridView, UecDataGridView).PaintOnlySelected OrElse Me.Selected) And Not blnEnable Then


                ' The DataGridView is responsible for drawing DataGridViewCell contents. In order 
                ' to position a control in a cell, the DataGridView must to be instructed to show 
                ' the editing control in the cell. Then it can be moved to the appropriate location.

                drpRect.Offset(drpBorder.X, drpBorder.Y)
                ' BorderWidths gives left and top as X and Y and right and bottom as Width and
                ' Height, so Right is left plus right. With borders of 1 on every side, a cell at
                ' (10,20) sized 80x22 becomes (11,21) sized 78x20.
                drpRect.Width -= drpBorder.Right
                drpRect.Height -= drpBorder.Bottom

                ' The left padding is used for left-to-right layout and the right padding for
                ' right-to-left. With padding L2 R4 T1 B1 in left-to-right, the offset is (2,1),
                ' width shrinks by 6 and height by 2.
                If cellStyle.Padding <> Padding.Empty Then
                    If DataGridView.RightToLeft = RightToLeft.Yes Then
                        drpRect.Offset(cellStyle.Padding.Right, cellStyle.Padding.Top)
                    Else
                        drpRect.Offset(cellStyle.Padding.Left, cellStyle.Padding.Top)
                    End If
                    drpRect.Width -= cellStyle.Padding.Horizontal
                    drpRect.Height -= cellStyle.Padding.Vertical
                End If

                drpRect = GetAdjustedEditingControlBounds(drpRect, cellStyle)
                Dim drpCtl As NumericUpDown = mobjPaintingNUD
                ' Parent the editing control to the DataGridView so its display can be controlled.
                ' Not under Mono: there each paint of the parented control makes the grid paint again.
                If EcBase.InstalledOS() < 13 AndAlso EcBase.InstalledOS() <> EcBase.eInstalledOS.Unix Then
                    drpCtl.Parent = DataGridView
                End If


                ' Position, format the control.

                drpCtl.Location = New Point(0, 0 - mobjPaintingNUD.Height - 100)
                drpCtl.DecimalPlaces = mintDecimals
                drpCtl.Font = cellStyle.Font
                drpCtl.TextAlign = mobjHAlignment
                ' Uses this cell's GetFormattedValue, so 7 with 2 decimals shows as "7.00".
                drpCtl.Text = CStr(GetFormattedValue(formattedValue, rowIndex, cellStyle, Nothing, Nothing, CType(0, DataGridViewDataErrorContexts)))
                drpCtl.Width = drpRect.Width
                drpCtl.Height = drpRect.Height
                drpCtl.RightToLeft = DataGridView.RightToLeft
                If MyBase.Selected Then
                    drpCtl.ForeColor = cellStyle.SelectionForeColor
                    drpCtl.BackColor = cellStyle.SelectionBackColor
                Else
                    drpCtl.ForeColor = cellStyle.ForeColor
                    drpCtl.BackColor = cellStyle.BackColor
                End If
                ' Only the local reference is cleared; the shared template stays alive for later
                ' paints.
                drpCtl = Nothing

                bmp = New Bitmap(drpRect.Width, drpRect.Height)
                drpPos = New Rectangle(0, 0, drpRect.Width, drpRect.Height)

                If drpPos.Width > 0 AndAlso drpPos.Height > 0 Then 'if width or height = 0 an error is raised
                    mobjPaintingNUD.DrawToBitmap(bmp, drpPos)
                    ' On Unix a second drawing pass from UecTextDataGridViewCell writes onto the
                    ' same bitmap after DrawToBitmap.
                    If EcBase.InstalledOS() = EcBase.eInstalledOS.Unix Then UecTextDataGridViewCell.DrawChildrenToBitmap(mobjPaintingNUD, bmp)
                    ' The bitmap is copied 1:1 in pixels into the adjusted content rectangle.
                    graphics.DrawImage(bmp, New Rectangle(drpRect.Location, drpRect.Size), drpPos, GraphicsUnit.Pixel)
                End If
                bmp.Dispose()

            Else
                If blnEnable Then
                    ' The grey colours are written into the cellStyle passed to Paint before the
                    ' second base pass draws the text.
                    cellStyle.SelectionBackColor = SystemColors.Control
                    cellStyle.BackColor = SystemColors.Control
                    cellStyle.SelectionForeColor = SystemColors.GrayText
                    cellStyle.ForeColor = SystemColors.GrayText
                End If
                ' This second pass draws the formatted text over the background from the first
                ' pass.
                MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
            End If
        Catch ex As Exception

        End Try
    End Sub

	Public Overloads Overrides Sub PositionEditingControl(ByVal setLocation As Boolean, ByVal setSize As Boolean, ByVal cellBounds As Rectangle, ByVal cellClip As Rectangle, ByVal cellStyle As DataGridViewCellStyle, ByVal singleVerticalBorderAdded As Boolean, ByVal singleHorizontalBorderAdded As Boolean, ByVal isFirstDisplayedColumn As Boolean, ByVal isFirstDisplayedRow As Boolean)
        ' The editing panel takes the cell bounds, and the control fills the adjusted area inside
        ' it. Mono has no editing panel (PositionEditingPanel throws): the control takes the cell bounds.
        Dim vDrpVerch As Rectangle = If(EcBase.InstalledOS() = EcBase.eInstalledOS.Unix, cellBounds, MyBase.PositionEditingPanel(cellBounds, cellClip, cellStyle, singleVerticalBorderAdded, singleHorizontalBorderAdded, isFirstDisplayedColumn, isFirstDisplayedRow))
        vDrpVerch = GetAdjustedEditingControlBounds(vDrpVerch, cellStyle)
        ' While editing, the grid's EditingControl is the UecUpDownControl, so these set its
        ' location and size to the adjusted rectangle.
        MyBase.DataGridView.EditingControl.Location = New Point(vDrpVerch.X, vDrpVerch.Y)
        MyBase.DataGridView.EditingControl.Size = New Size(vDrpVerch.Width, vDrpVerch.Height)
    End Sub

	Public Overrides Function Clone() As Object
        ' The base Clone does not know this cell's fields, so each setting is copied here so that
        ' new cells made from a column template keep the same limits and format.
        Dim dataGridViewCell As UecUpDownDataGridViewCell = CType(MyBase.Clone, UecUpDownDataGridViewCell)
        dataGridViewCell.mdecMin = mdecMin
        dataGridViewCell.mdecMax = mdecMax
        dataGridViewCell.mdecIncrement = mdecIncrement
        dataGridViewCell.mintDecimals = mintDecimals
        dataGridViewCell.mobjHAlignment = mobjHAlignment
        dataGridViewCell.AllowMouseWheel = Me.AllowMouseWheel
        Return dataGridViewCell
	End Function

	Public Overrides Function KeyEntersEditMode(ByVal e As KeyEventArgs) As Boolean
        ' VB's And binds tighter than Or, so any digit key enters edit mode. Keys.D5 (53) gives
        ' '5' and returns True. Keys.NumPad5 (101) gives 'e', fails the digit test and passes the
        ' NumPad range. Keys.A (65) gives 'A' and returns False.
        If Char.IsDigit(ChrW(e.KeyCode)) Or ((e.KeyCode >= Keys.NumPad0 And e.KeyCode <= Keys.NumPad9) Or e.KeyCode = Keys.Subtract) And Not (e.KeyCode = Keys.Alt Or e.KeyCode = Keys.Control Or e.KeyCode = Keys.Shift) Then Return True Else Return False
    End Function

	Protected Overrides Function GetFormattedValue(ByVal value As Object, ByVal rowIndex As Integer, ByRef cellStyle As DataGridViewCellStyle, ByVal valueTypeConverter As TypeConverter, ByVal formattedValueTypeConverter As TypeConverter, ByVal context As DataGridViewDataErrorContexts) As Object
		' Empty input is shown as zero: DBNull with 1 decimal gives "0.0".
		If (value Is Nothing) OrElse (value Is DBNull.Value) OrElse (CType(value, String).Equals(System.String.Empty)) Then value = 0
		Return CDec(value).ToString("f" & mintDecimals)
	End Function

	Protected Overrides Function SetValue(ByVal rowIndex As Integer, ByVal value As Object) As Boolean
        ' Empty values are stored as 0, so the cell never holds null or DBNull through this path. A
        ' Decimal 0: Mono parses typed text with the type of the stored value.
        If (value Is Nothing) OrElse (value Is DBNull.Value) OrElse (CType(value, String).Equals(System.String.Empty)) Then value = 0D
        Return MyBase.SetValue(rowIndex, value)
    End Function

	Public Overrides ReadOnly Property EditType() As Type
		Get
			' The grid creates an instance of this type when editing begins, and
			' InitializeEditingControl casts the editing control back to it.
			Return GetType(UecUpDownControl)
		End Get
	End Property

	Public Overrides ReadOnly Property ValueType() As Type
		Get
            ' The grid parses edited text into Decimal.
            Return GetType(Decimal)
		End Get
	End Property

	Public Overrides ReadOnly Property DefaultNewRowValue() As Object
		Get
            Dim dec As Decimal = 0
            ' A new row starts as the string of zero in fixed format, for example "0.00" for 2
            ' decimals.
            Return dec.ToString("f" & mintDecimals)
		End Get
	End Property

	Public Property Maximum() As Decimal
		Get
			Return mdecMax
		End Get
		Set
            mdecMax = Value
            ' NumericUpDown lowers its Minimum when Maximum is set below it. That changes the
            ' template but not mdecMin.
            mobjPaintingNUD.Maximum = Value
        End Set
	End Property

	Public Property Minimum() As Decimal
		Get
			Return mdecMin
		End Get
		Set
            mdecMin = Value
            ' NumericUpDown raises its Maximum when Minimum is set above it. That changes the
            ' template but not mdecMax.
            mobjPaintingNUD.Minimum = Value
        End Set
	End Property

	Public Property Increment() As Decimal
		Get
			Return mdecIncrement
		End Get
		Set(ByVal value As Decimal)
			' Increment goes only to the editing control; the painting template never steps, so it
			' does not need it.
			mdecIncrement = value
		End Set
	End Property

	Public Property DecimalPlaces() As Integer
		Get
			Return mintDecimals
		End Get
		Set
            mintDecimals = Value
            mobjPaintingNUD.DecimalPlaces = Value
        End Set
	End Property

	Public Property TextAlignment() As HorizontalAlignment
		Get
			Return mobjHAlignment
		End Get
		Set
			mobjHAlignment = Value
			' The spin box alignment is mirrored into the cell style, so the plain text painted in
			' the greyed case lines up the same way; any other value leaves the style unchanged.
			Select Case mobjHAlignment
                Case HorizontalAlignment.Left
                    Me.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                Case HorizontalAlignment.Right
                    Me.Style.Alignment = DataGridViewContentAlignment.MiddleRight
                Case HorizontalAlignment.Center
                    Me.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
				Case Else
			End Select
		End Set
    End Property
    ''' <summary>
    ''' Copied to the editing control in InitializeEditingControl and carried across by Clone.
    ''' </summary>
    Public Property AllowMouseWheel() As Boolean
        Get
            Return mblnAllowMouseWheel
        End Get
        Set(ByVal value As Boolean)
            mblnAllowMouseWheel = value
        End Set
    End Property
End Class
End Namespace
