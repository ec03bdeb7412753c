' Supplies the helper types of a custom grid: event arguments and an exception for row moves,
' external drops, failed drop conversions and combo clicks, a column class, and an editing control
' that wraps uecText for in-cell editing. The column limits its cell template to three cell types
' and rebuilds its header text around an optional image. The editing control tells its host grid
' about edits through NotifyCurrentCellDirty and the EditingControlValueChanged flag. When the
' host is a UecDataGridView, the control also forwards combo clicks, drop-downs and arrow keys at
' the edge of the text to that grid's OnComboClick, OnDropDown and arrow methods. Key messages go
' either to the inner text box or to the grid, depending on command type, read-only state and
' caret position.
Option Explicit On
Imports System.ComponentModel
Imports Valvano.Tool
Namespace UecGrid
''' <summary>
''' Carries a row move from OldIndex to NewIndex together with the row. Cancel is the only writable
''' member, so it is the only value a handler can hand back to whoever raised the event.
''' </summary>
Public Class UecDataGridViewRowMovedEventArgs
    Private mintOldIndex As Integer = 0
    Private mintNewIndex As Integer = 0
    Private mblnCancel As Boolean = False
    Private mdgrRow As DataGridViewRow
    ''' <summary>
    ''' _row is taken ByRef but only read, so the caller's variable is never reassigned here.
    ''' </summary>
    Public Sub New(ByVal _oldIndex As Integer, ByVal _newIndex As Integer, ByRef _row As DataGridViewRow, ByVal _cancel As Boolean)

        mintOldIndex = _oldIndex
        mintNewIndex = _newIndex
        mdgrRow = _row
        mblnCancel = _cancel
    End Sub
    Public ReadOnly Property OldIndex() As Integer
        Get
            Return mintOldIndex
        End Get
    End Property
    Public ReadOnly Property NewIndex() As Integer
        Get
            Return mintNewIndex
        End Get
    End Property
    Public ReadOnly Property RowMoved() As DataGridViewRow
        Get
            Return mdgrRow
        End Get
    End Property
    Public Property Cancel() As Boolean
        Get
            Return mblnCancel
        End Get
        Set(ByVal value As Boolean)
            mblnCancel = value
        End Set
    End Property
End Class
''' <summary>
''' Pairs an object dropped from outside with the row index where it landed; both values are fixed
''' at construction and read-only afterwards.
''' </summary>
Public Class UecDataGridViewExternalDropEventArgs
    Private mobjObject As Object
    Private mintNewIndex As Integer
    Public Sub New(ByVal _newIndex As Integer, ByVal _object As Object)

        mobjObject = _object
        mintNewIndex = _newIndex
    End Sub
    Public ReadOnly Property DropObject() As Object
        Get

            Return mobjObject
        End Get
    End Property
    Public ReadOnly Property NewIndex() As Integer
        Get
            Return mintNewIndex
        End Get
    End Property

End Class
Public Class UecDroppedDataConversionException
    Inherits ApplicationException

    Private mstrMessage As String
    Private midoData As IDataObject
    Private mddeEffect As DragDropEffects

    ''' <summary>
    ''' The base ApplicationException gets no message. The text is kept in mstrMessage and surfaced
    ''' only through the overriding Message property.
    ''' </summary>
    Public Sub New(ByVal _Mess As String, ByVal _Data As IDataObject, ByVal _Effects As DragDropEffects)

        mstrMessage = _Mess
        midoData = _Data
        mddeEffect = _Effects
    End Sub
    Public Overrides ReadOnly Property Message() As String
        Get
            Return mstrMessage
        End Get
    End Property
    ''' <summary>
    ''' This property has the same name as Exception.Data, so it hides it by name. A reference typed
    ''' as this class returns the IDataObject, while a reference typed as Exception still returns
    ''' the base dictionary.
    ''' </summary>
    Public ReadOnly Property Data() As IDataObject
        Get
            Return midoData
        End Get
    End Property
    Public ReadOnly Property Effects() As DragDropEffects
        Get
            Return mddeEffect
        End Get
    End Property
End Class
''' <summary>
''' Built by UecTextControl when its combo button is clicked, from the editing control's stored
''' column index, row index, text and selected value.
''' </summary>
Public Class UecComboClickGridEventArgs
    Private mintColIndex As Integer
    Private mintRowIndex As Integer
    Private mobjSelectedValue As Object
    Private mstrText As String
    Public Sub New(ByVal vintColIndex As Integer, ByVal vintRowIndex As Integer, ByVal vstrText As String, ByVal vobjSelValue As Object)
        mintColIndex = vintColIndex
        mintRowIndex = vintRowIndex
        mstrText = vstrText
        mobjSelectedValue = vobjSelValue
    End Sub

    Public ReadOnly Property ColumnIndex() As Integer
        Get
            Return mintColIndex
        End Get
    End Property

    Public ReadOnly Property RowIndex() As Integer
        Get
            Return mintRowIndex
        End Get
    End Property

    ''' <summary>
    ''' Value gives the displayed text and SelectedValue gives the selected key object. The two
    ''' differ when the combo list is bound through a ValueMember.
    ''' </summary>
    Public ReadOnly Property Value() As String
        Get
            Return mstrText
        End Get
    End Property


    Public ReadOnly Property SelectedValue() As Object
        Get
            Return mobjSelectedValue
        End Get
    End Property

End Class


Public Class UecDataGridViewColumn
    Inherits DataGridViewColumn


    Public Enum ColumnHeaderImageAlign
        LeftImageAlignment = 0
        CenterImageAlignment = 1
        RightImageAlignment = 2
    End Enum
    Public Enum UecDataGridViewColumnSortMode
        None = 0
        Ascending = 1
        Descending = 2
    End Enum


#Region "Variabili private"
    Private mobjUecCel As UecTextDataGridViewCell
    Private mobjImg As Image = Nothing
    Private mobjUecGrid As UecDataGridView
    Private mobjImgAlignment As UecDataGridViewColumn.ColumnHeaderImageAlign = UecDataGridViewColumn.ColumnHeaderImageAlign.CenterImageAlignment
    ''' <summary>
    ''' Re-entrancy guard. setText assigns HeaderText, whose setter would call setText again, so the
    ''' flag is False while setText runs and True otherwise.
    ''' </summary>
    Private mblnSemaforo As Boolean = True
    Private mobjSortMode As UecDataGridViewColumnSortMode = UecDataGridViewColumnSortMode.None
    Private mblnAutoDropDown As Boolean = False
#End Region


    Public Sub New()

        ' lo stile di base per DataGridViewColumn è Cell di testo 
        MyBase.New(New UecTextDataGridViewCell)

        ' rappresenta la griglia nella quale è inserita la colonna
        mobjUecGrid = CType(Me.DataGridView, UecDataGridView)
    End Sub


    '*-----------------------------------------------------------------------------------
    '* Proprietà
    '*-----------------------------------------------------------------------------------
    Public Overrides Property CellTemplate() As DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As DataGridViewCell)
            ' Nothing passes straight through. Any other cell must be, or derive from, one of the
            ' three Uec cell types, or the setter throws InvalidCastException before the base
            ' template changes.
            If value IsNot Nothing Then
                If Not (GetType(UecTextDataGridViewCell).IsAssignableFrom(value.GetType) Or _
                        GetType(UecUpDownDataGridViewCell).IsAssignableFrom(value.GetType) Or _
                        GetType(UecCalendarDataGridViewCell).IsAssignableFrom(value.GetType)) Then

                    Throw New InvalidCastException("Deve essere una UecDataGridViewCell")
                End If
            End If
            MyBase.CellTemplate = value
        End Set
    End Property

    ''' <summary>
    ''' Overloads hides the base property instead of overriding it. Only assignments made through a
    ''' UecDataGridViewColumn reference reach this setter and reformat the text; assignments through
    ''' a plain DataGridViewColumn reference skip it.
    ''' </summary>
    Public Overloads Property HeaderText() As String
        Get
            Return MyBase.HeaderText
        End Get
        Set(ByVal value As String)
            MyBase.HeaderText = value
            If mblnSemaforo Then setText()
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the header from the current text, image and alignment. It trims first, so calling
    ''' it again after an image or alignment change does not pile up spaces.
    ''' </summary>
    Private Sub setText()
        Dim mstrNewText As String = String.Empty
        Dim nSpace As Integer = 0

        If mobjImg IsNot Nothing Then
            ' Reserves roughly one space per four pixels of image width. For a 16-pixel image,
            ' 16/4 = 4 and nSpace = 5; for width 10, CInt rounds 2.5 to the even value 2, giving
            ' nSpace = 3.
            nSpace = 1 + CInt(mobjImg.Width / 4)
        End If

        mblnSemaforo = False

        If (mobjImgAlignment = ColumnHeaderImageAlign.LeftImageAlignment) And (mobjImg IsNot Nothing) Then
            mstrNewText = HeaderText.Trim

            ' The loop runs from 0 to nSpace inclusive, so nSpace + 1 spaces are prepended: six
            ' spaces for a 16-pixel image.
            For i As Integer = 0 To nSpace
                mstrNewText = " " & mstrNewText
            Next i
            ' Only the left alignment with an image gets padding; every other combination is just
            ' trimmed.
            HeaderText = mstrNewText & "  "

        Else
            HeaderText = HeaderText.Trim
        End If

        ' A "|" in the header text becomes a line break, so "Data|Inizio" shows as two lines. The
        ' guard is still off here, so these assignments do not recurse.
        HeaderText = HeaderText.Replace("|", vbCrLf)
        mblnSemaforo = True
    End Sub
    <Category("EcAspetto")> _
    <Description("Immagine nella cella header.")> _
    Public Property Image() As Image
        Get
            Return mobjImg
        End Get
        Set(ByVal value As Image)
            ' The image and alignment setters call setText without checking the guard, so any
            ' change reformats the header at once.
            mobjImg = value
            setText()
        End Set
    End Property

    <Category("EcAspetto")> _
    <Description("Determina l'allineamento dell'immagine nella cella header.")> _
    Public Property ImageAlignment() As UecDataGridViewColumn.ColumnHeaderImageAlign
        Get
            Return mobjImgAlignment
        End Get
        Set(ByVal value As UecDataGridViewColumn.ColumnHeaderImageAlign)
            mobjImgAlignment = value
            setText()
        End Set
    End Property
    ''' <summary>
    ''' Sorted and AutoDropDown are only stored; nothing in this class reads them.
    ''' </summary>
    Public Property Sorted() As UecDataGridViewColumnSortMode
        Get
            Return mobjSortMode
        End Get
        Set(ByVal value As UecDataGridViewColumnSortMode)
            mobjSortMode = value
        End Set
    End Property

    Public Property AutoDropDown() As Boolean
        Get
            Return mblnAutoDropDown
        End Get
        Set(ByVal value As Boolean)
            mblnAutoDropDown = value
        End Set
    End Property


End Class
'*****************************class uecTextControl EDITING CONTROL
Public Class UecTextControl
    Inherits uecText
    Implements IDataGridViewEditingControl

    ''' <summary>
    ''' Set by the grid through the interface. It is also the only route by which this control
    ''' notifies its grid, so while it is Nothing edits raise no dirty notification.
    ''' </summary>
    Private mobjDataGridViewControl As DataGridView
    ''' <summary>
    ''' Raised on text changes and digit key presses, then read and reset through
    ''' EditingControlValueChanged.
    ''' </summary>
    Private mblnValueIsChanged As Boolean = False
    Private mintRowIndexNum As Integer
    Private mintColumnIndexNum As Integer
    Private mblnInizializzato As Boolean = False
    Private mstrComboSql As String
    Private mobjSelectedBackColor As Color
    Private mobjSelectedForeColor As Color


    Public Sub New()
        ' qst sub New viene richiamata sul nuovo oggetto UecTextCoontrol
    End Sub

#Region "IDataGridViewEditingControl Members"

    'applica lo stile della cella al controllo di editing
    Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As System.Windows.Forms.DataGridViewCellStyle) Implements System.Windows.Forms.IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        Me.Font = dataGridViewCellStyle.Font
        Me.ForeColor = dataGridViewCellStyle.ForeColor
    End Sub

    'Proprietà per accedere al data grid che contiene la cella in edit
    Public Property EditingControlDataGridView() As System.Windows.Forms.DataGridView Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return mobjDataGridViewControl
        End Get
        Set(ByVal value As System.Windows.Forms.DataGridView)
            mobjDataGridViewControl = value
        End Set
    End Property

    ' proprietà per lo stato della cella in edit.  Se cambiata il data grid si chaiterà sul valore corrente della cella.
    Public Property EditingControlFormattedValue() As Object Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            ' A combo list with a non-empty ValueMember returns its key. Otherwise the value type
            ' follows ControlType: TextD for decimals, TextL for longs, TextS for everything else.
            If CommandType = uecText.eCmdType.ecCmdComboList AndAlso ValueMember IsNot Nothing AndAlso ValueMember.Length > 0 Then
                Return SelectedValue
            ElseIf ControlType = uecText.eTxtType.ecTxtDecimal Then
                Return TextD
            ElseIf ControlType = uecText.eTxtType.ecTxtLong Then
                Return TextL
            Else
                ' GetEditingControlFormattedValue repeats these branches, so the two must stay in
                ' step.
                Return TextS
            End If
        End Get
        Set(ByVal value As Object)
            ' As the getter: a combo list with a ValueMember takes the key (Mono's BeginEdit sets it back).
            If CommandType = uecText.eCmdType.ecCmdComboList AndAlso ValueMember IsNot Nothing AndAlso ValueMember.Length > 0 Then SelectedValue = value Else Text = CType(value, String)
        End Set
    End Property

    'Indice di riga della cella (vera implementazione)
    Public Property EditingControlRowIndex() As Integer Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return mintRowIndexNum
        End Get
        Set(ByVal value As Integer)
            mintRowIndexNum = value
        End Set
    End Property
    ''Indice di colonna della cella (vera implementazione)
    Public Property EditingControlColumnIndex() As Integer
        Get
            ' This property is not part of IDataGridViewEditingControl, so the grid does not set
            ' it through the interface. Combo-click and drop-down events carry whatever column
            ' index was last stored here.
            Return mintColumnIndexNum
        End Get
        Set(ByVal vintColIndex As Integer)
            mintColumnIndexNum = vintColIndex
        End Set
    End Property

    Public Property EditingControlValueChanged() As Boolean Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return mblnValueIsChanged
        End Get
        Set(ByVal value As Boolean)
            mblnValueIsChanged = value
        End Set
    End Property

    'deve analizzare i tasti premuti nel controllo di editing, e determinare se inviare
    'queste pressioni al controllo stesso di editing oppure al data grid.  Questo implementazione ritorna True
    'per le chiavi premute che non vengono trattate dal Data Grid.
    Public Function EditingControlWantsInputKey(ByVal keyData As System.Windows.Forms.Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlWantsInputKey

        ' Masking with KeyCode drops Shift, Control and Alt. Ctrl+C therefore reduces to C and
        ' stays with the control, so the text box can handle copy.
        Select Case keyData And Keys.KeyCode
            Case Keys.Back, Keys.Enter, Keys.Space, _
                Keys.End, Keys.Home, Keys.Left, Keys.Up, _
                Keys.Right, Keys.Down, Keys.Select, Keys.Delete, _
                Keys.D0, Keys.D1, Keys.D2, Keys.D3, Keys.D4, _
                Keys.D5, Keys.D6, Keys.D7, Keys.D8, Keys.D9, _
                Keys.A, Keys.B, Keys.C, Keys.D, Keys.E, Keys.F, _
                Keys.G, Keys.H, Keys.I, Keys.J, Keys.K, Keys.L, _
                Keys.M, Keys.N, Keys.O, Keys.P, Keys.Q, Keys.R, _
                Keys.S, Keys.T, Keys.U, Keys.V, Keys.W, Keys.X, Keys.Y, Keys.Z, _
                Keys.Separator, Keys.Decimal, Keys.OemPeriod, Keys.OemOpenBrackets
                Return True
            Case Else
                ' Any other key, such as Tab, Escape, F2, Page Up or the numeric-keypad digits,
                ' returns False whatever dataGridViewWantsInputKey says, leaving it to the grid's
                ' own key handling.
                Return False
        End Select
    End Function

    'cerca un cursore da utilizzare per il PanelControlloEditing una volta che la cella va in editing
    Public ReadOnly Property EditingPanelCursor() As System.Windows.Forms.Cursor Implements System.Windows.Forms.IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return MyBase.Cursor
        End Get
    End Property

    'ottiene il valore 'formattato' della cella
    Public Function GetEditingControlFormattedValue(ByVal context As System.Windows.Forms.DataGridViewDataErrorContexts) As Object Implements System.Windows.Forms.IDataGridViewEditingControl.GetEditingControlFormattedValue
        ' The context argument is ignored; the result is the same as the
        ' EditingControlFormattedValue getter.
        If CommandType = uecText.eCmdType.ecCmdComboList AndAlso ValueMember IsNot Nothing AndAlso ValueMember.Length > 0 Then
            Return SelectedValue
        ElseIf ControlType = uecText.eTxtType.ecTxtDecimal Then
            Return TextD
        ElseIf ControlType = uecText.eTxtType.ecTxtLong Then
            Return TextL
        Else
            Return TextS
        End If
    End Function


    'ho inteso abilitare o dsabilitare qualcosa
    Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements System.Windows.Forms.IDataGridViewEditingControl.PrepareEditingControlForEdit
        ' Mono's grid keeps the focus, so the select-on-enter of the text box never runs there.
        If selectAll AndAlso TypeOf Controls(0) Is TextBox Then CType(Controls(0), TextBox).SelectAll()
    End Sub

    'determina se la funzione di edit deve reavvenire al cambiamento di selezione.  Questa impostazione come default torna falso
    Public ReadOnly Property RepositionEditingControlOnValueChange() As Boolean Implements System.Windows.Forms.IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            ' False tells the grid not to move or resize the editing control when its value
            ' changes.
            Return False
        End Get
    End Property

#End Region


    '*-----------------------------------------------------------------------------------
    '* TextChanged dell'oggetto
    '* questa sub non verrà richiamata.  l'evento On'Evento di UecText
    '*-----------------------------------------------------------------------------------
    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)

        ' Outside a grid the override does nothing at all. Even MyBase.OnTextChanged is skipped,
        ' so TextChanged handlers only fire while the control is hosted.
        If Me.EditingControlDataGridView IsNot Nothing Then
            mblnValueIsChanged = True
            'notifica il  DataGridView che lo stato della cella in edit è cambiato
            EditingControlDataGridView.NotifyCurrentCellDirty(True)
            ' The grid is marked dirty before base handlers run, so those handlers already see the
            ' cell as modified.
            MyBase.OnTextChanged(e)
        End If

    End Sub

    '*-----------------------------------------------------------------------------------
    '* Click di command comobo
    '*-----------------------------------------------------------------------------------
    Private Sub UecTextControl_ComboClick(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.ComboClick
        ' The click is forwarded only when the host is a UecDataGridView; in any other grid it is
        ' silently dropped.
        If Me.EditingControlDataGridView IsNot Nothing Then
            If TypeOf Me.EditingControlDataGridView Is UecDataGridView Then
                CType(EditingControlDataGridView, UecDataGridView).OnComboClick(Me, New UecComboClickGridEventArgs(Me.EditingControlColumnIndex, Me.EditingControlRowIndex, Me.Text, Me.SelectedValue))
            End If
        End If
    End Sub


    '*-----------------------------------------------------------------------------------
    '* Evento DropDown di editcontrol
    '*-----------------------------------------------------------------------------------
    Private Sub UecTextControl_DropDown(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.DropDown
        If Me.EditingControlDataGridView IsNot Nothing Then
            If TypeOf Me.EditingControlDataGridView Is UecDataGridView Then
                ' The cell event arguments use the stored column and row indexes, so
                ' EditingControlColumnIndex must be set before a drop-down can report the right
                ' cell.
                CType(EditingControlDataGridView, UecDataGridView).OnDropDown(Me, New DataGridViewCellEventArgs(Me.EditingControlColumnIndex, Me.EditingControlRowIndex))
            End If
        End If
    End Sub


    '*-----------------------------------------------------------------------------------
    '* Spinge i caratteri digitati nella casella di testo
    '* disattiva funzioni di wrapping delle frecce freccia
    '*-----------------------------------------------------------------------------------
    <System.Runtime.InteropServices.DllImport("USER32.DLL", CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, _
        ByVal msg As Integer, ByVal wParam As IntPtr, _
        ByVal lParam As IntPtr) As IntPtr
    End Function

    '*
    Protected Overrides Function ProcessKeyEventArgs(ByRef m As System.Windows.Forms.Message) As Boolean

        'se il controllo contiene una casella di testo verranno inviati i tasti premuti
        If TypeOf Controls(0) Is TextBox Then
            ' Controls(0) assumes the base control has at least one child; with no children this
            ' index access throws.
            Dim TB As TextBox
            TB = CType(Controls(0), TextBox)
            'Si invia il messaggio (tasto premuto alla casella di testo), e non viene gestito da qui
            If TB IsNot Nothing And Me.CommandType <> eCmdType.ecCmdComboList Then
                ' USER32's SendMessage does nothing under Mono: there the message goes to the text box's WndProc.
                If EcBase.InstalledOS() = EcBase.eInstalledOS.Unix Then ReflectMessage(TB.Handle, m) Else SendMessage(TB.Handle, m.Msg, m.WParam, m.LParam)
                ' Returning True marks the message as handled, so the base processing does not see
                ' it as well.
                ProcessKeyEventArgs = True
            Else
                ' Combo lists keep the base behaviour, so their keys are not pushed into the text
                ' box as typing.
                ProcessKeyEventArgs = MyBase.ProcessKeyEventArgs(m)
            End If
        Else
            Return MyBase.ProcessKeyEventArgs(m)
        End If
    End Function


    '*-----------------------------------------------------------------------------------
    '* Verifica se set valore digitato del tasto è valido
    '*-----------------------------------------------------------------------------------
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)

        ' Base handlers run first. Only digits set the changed flag here; other characters count
        ' as edits through OnTextChanged.
        MyBase.OnKeyPress(e)
        If Char.IsDigit(e.KeyChar) Then
            mblnValueIsChanged = True
            If Me.EditingControlDataGridView IsNot Nothing Then
                Me.EditingControlDataGridView.NotifyCurrentCellDirty(True)
            End If
        End If
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Applies only to read-only cells and combo lists, where the arrows must still move
        ' between cells.
        If Me.ReadOnly Or Me.CommandType = eCmdType.ecCmdComboList Then
            'renderlo sensibile alle frecce
            Select Case keyData
                ' Keys.KeyCode And Keys.Left equals Keys.Left, so the case matches only a bare
                ' arrow. Shift+Left and other combinations fall through untouched.
                Case Keys.KeyCode And Keys.Left
                    Me.OnKeyDown(New KeyEventArgs(keyData))


                Case Keys.KeyCode And Keys.Right
                    Me.OnKeyDown(New KeyEventArgs(keyData))
                Case Keys.KeyCode And Keys.Up
                    Me.OnKeyDown(New KeyEventArgs(keyData))

                Case Keys.KeyCode And Keys.Down
                    Me.OnKeyDown(New KeyEventArgs(keyData))

            End Select
        End If
        ' The base still processes every key, including arrows already passed to OnKeyDown above.
        Return (MyBase.ProcessCmdKey(msg, keyData))
    End Function


    '*-----------------------------------------------------------------------------------
    '* Verifica KeyDown ???
    '*-----------------------------------------------------------------------------------
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

        ' All four arrows reach the grid only when the host is a UecDataGridView. In any other
        ' host they are swallowed, because the base OnKeyDown is not called.
        Select Case e.KeyCode
            Case Keys.Left
                If Me.EditingControlDataGridView IsNot Nothing Then
                    If TypeOf Me.EditingControlDataGridView Is UecDataGridView Then
                        ' A left arrow moves to the grid when the caret is at position 0, or when
                        ' the cell is read-only or a combo list; otherwise it moves the caret
                        ' within the text.
                        If Me.SelectionStart = 0 Or Me.ReadOnly Or Me.CommandType = eCmdType.ecCmdComboList Then
                            CType(Me.EditingControlDataGridView, UecDataGridView).OnLeftArrow(Me)
                        ElseIf Me.SelectionStart <> 0 Then
                            MyBase.OnKeyDown(e)
                        End If
                    End If
                End If
            Case Keys.Right
                If Me.EditingControlDataGridView IsNot Nothing Then
                    If TypeOf Me.EditingControlDataGridView Is UecDataGridView Then
                        ' For the text "abc", caret 3 sends the key to OnRightArrow, while caret 1
                        ' lets the base move the caret one place right.
                        If Me.SelectionStart = Me.txtText.Text.Length Or Me.ReadOnly Or Me.CommandType = eCmdType.ecCmdComboList Then
                            CType(Me.EditingControlDataGridView, UecDataGridView).OnRightArrow(Me)
                        ElseIf Me.SelectionStart <> Me.Text.Length Then
                            MyBase.OnKeyDown(e)
                        End If
                    End If
                End If
            Case Keys.Up
                If Me.EditingControlDataGridView IsNot Nothing Then
                    If TypeOf Me.EditingControlDataGridView Is UecDataGridView Then
                        ' Up and Down always go to the grid and never to the base, so they cannot
                        ' move inside a multi-line text.
                        CType(Me.EditingControlDataGridView, UecDataGridView).OnUpArrow(Me)
                    End If
                End If
            Case Keys.Down
                If Me.EditingControlDataGridView IsNot Nothing Then
                    If TypeOf Me.EditingControlDataGridView Is UecDataGridView Then
                        CType(Me.EditingControlDataGridView, UecDataGridView).OnDownArrow(Me)
                    End If
                End If
            ' Every non-arrow key keeps the base uecText handling.
            Case Else
                MyBase.OnKeyDown(e)
        End Select
    End Sub


    '*-----------------------------------------------------------------------------------
    '* Tratta l'evento click.
    '* se la cella è un comando
    '*-----------------------------------------------------------------------------------
    Friend Sub CheckBeginEditActions()

        ' il click viene gestito solo se è una cella di comando e non è in readonly
        If (Me.CommandType = eCmdType.ecCmdCommand Or Me.CommandType = eCmdType.ecCmdCommandReadOnly Or Me.CommandType = eCmdType.ecCmdPadLock) Then
            ' Hit-testing uses the live cursor position converted to client coordinates, not click
            ' arguments. The call must therefore happen while the pointer is still over the
            ' clicked spot.
            If cmdText.Bounds.Contains(Me.PointToClient(Cursor.Position)) Then

                If Me.CommandType = eCmdType.ecCmdPadLock Then
                    ' A padlock click flips ReadOnly and swaps the icon to match; unlocking also
                    ' moves focus into the text box so typing can start.
                    Me.ReadOnly = Not Me.ReadOnly
                    If Me.ReadOnly Then
                        Me.cmdText.Image = My.Resources.LucchettoChiuso
                    Else
                        Me.cmdText.Image = My.Resources.LucchettoAperto
                        Me.txtText.Focus()
                    End If
                End If
                ' Raised for command, read-only command and padlock cells alike, after any padlock
                ' toggle.
                Me.OnCommandClick(New System.EventArgs)
            End If
            'se è una cella combo, si deve aprire il popup e permettere la selezione
        ElseIf Me.CommandType = eCmdType.ecCmdCombo Or Me.CommandType = eCmdType.ecCmdComboList Then
            'la funzione viene richiamata se la cella non si trova in modalità readonly
            If Not Me.ReadOnly Then
                ' The popup opens only when the click falls on the combo button, and never on a
                ' read-only cell.
                If cmdCbo.Bounds.Contains(Me.PointToClient(Cursor.Position)) Then
                    Me.DroppedDown = True
                End If
            End If
        End If
    End Sub

End Class
End Namespace
