' Builds a composite input control that shows its value in an editable TextBox or a read-only
' Label, with an optional side button that can run a command, toggle a padlock or open a drop-down
' list. SetLayout picks which inner control is visible and how big it is, from CommandType,
' ReadOnly, Enabled and BorderWidth. SetFormat and TextForLabel shape the text that is shown. A
' ComboInit overload supplies the list source: a column configuration plus SQL, a DataTable, or
' any list object. OpenDropDown fills and shows that list, and a pick is written back into Text
' and into any bound controls. Text changes raise PropertyChanged for the typed views TextS, TextL
' and TextD and for the selection properties.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D


''' <summary>
''' Designer metadata: double-clicking the control in the designer wires a TextChanged handler, and
''' the property grid selects TextS first.
''' </summary>
<System.ComponentModel.DefaultEvent("TextChanged")> _
<Global.System.ComponentModel.DefaultProperty("TextS")> _
<Global.System.ComponentModel.Description("EC Text Box")> _
<Global.System.Drawing.ToolboxBitmap(GetType(uecText))> _
Public Class uecText
    Inherits UserControl
    Implements INotifyPropertyChanged

#Region "Dichiarazioni"


    ''' <summary>
    ''' Chooses the key filter in txtText_KeyPress and the default alignment and format in SetType.
    ''' Long accepts digits and signs. Decimal also accepts '.' and ','. Text accepts any character.
    ''' </summary>
    Public Enum eTxtType As Integer
        ecTxtLong = 0
        ecTxtDecimal = 1
        ecTxtText = 2
    End Enum
    ''' <summary>
    ''' Chooses the side button and the layout in SetLayout. CommandReadOnly forces ReadOnly on.
    ''' PadLock lets the user flip ReadOnly with cmdText. ComboList is drawn by the visual-style
    ''' renderers in OnPaint when they are supported.
    ''' </summary>
    Public Enum eCmdType As Integer
        ecCmdNone = 0
        ecCmdCombo = 1
        ecCmdCommand = 2
        ecCmdComboList = 3
        ecCmdCommandReadOnly = 4
        ecCmdPadLock = 5
    End Enum
    ''' <summary>
    ''' With ecCrTab, txtText_KeyPress turns Enter into a move to the next control; ecCrNone lets
    ''' Enter through unchanged.
    ''' </summary>
    Public Enum eSubstCR As Integer
        ecCrNone = 0
        ecCrTab = 1
    End Enum
    ''' <summary>
    ''' Holds the behaviour settings behind ControlType, CommandType, SubstCR, Alarm, MaxValue,
    ''' MinValue and TextFormat. When Max and Min are both zero, txtText_Leave does no range
    ''' clamping.
    ''' </summary>
    Private Structure tPropr
        Dim Type As eTxtType
        Dim Cmd As eCmdType
        Dim SubstCR As eSubstCR
        Dim Alarm As Boolean
        Dim Max As Single
        Dim Min As Single
        Dim TextFormat As String
    End Structure
    ''' <summary>
    ''' Drop-down state filled by ComboInitPriv. Readers try the sources in this order: DatList,
    ''' then DatCombo, then SQL over ConDati. Grid with ConConf names the column layout; otherwise
    ''' CfgCols does, and CfgCols(0).Field is the display column that Text is matched against.
    ''' </summary>
    Private Structure tCombo
        Dim Grid As String
        Dim Sql As String
        Dim MaxRows As Integer
        Dim ConConf As Data.Common.DbConnection
        Dim ConDati As Data.Common.DbConnection
        Dim CfgCols() As EcCtl.tCols
        Dim DatCombo As DataTable
        Dim DatList As Object
        ''' <summary>
        ''' Holds tBound entries. On a pick or a text match, each entry's control receives the named
        ''' column of the chosen row.
        ''' </summary>
        Dim Bound As Collection
        Dim ClsEcCtl As EcCtl
        ''' <summary>
        ''' Visual state used by OnPaint for ComboList drawing. The mouse handlers and OnTextChanged
        ''' set it, then invalidate.
        ''' </summary>
        Dim Status As Windows.Forms.VisualStyles.ComboBoxState
        Dim ValueMember As String
        Dim SelValue As Object
    End Structure
    ''' <summary>
    ''' Pairs a control outside this one with the column name whose value it shows when the combo
    ''' selection changes.
    ''' </summary>
    Private Structure tBound
        Dim Ctrl As Control
        Dim ColName As String
    End Structure
    Private mudtPropr As New tPropr
    Private mudtCbo As New tCombo
    ''' <summary>
    ''' Set on Enter when txtText has the focus, and used up by the next Click. That click reselects
    ''' the whole text instead of leaving just the caret where the mouse landed.
    ''' </summary>
    Private mblnFocus As Boolean = False
    ''' <summary>
    ''' True while the drop-down is open and its list has focus. OpenDropDown sets it after Show.
    ''' Each close path clears it, so mDropDown_Closing does its restore work only for closes that
    ''' were not a pick, and the control's Click does not reopen an open list.
    ''' </summary>
    Private mblnLvwFocus As Boolean
    ''' <summary>
    ''' Created once in New and hosted again in a new ToolStripDropDown each time the list opens, so
    ''' its items and size are rebuilt on every open.
    ''' </summary>
    Private WithEvents mlvwCombo As ListView
    Private mDropDownHost As ToolStripControlHost
    Private WithEvents mDropDown As ToolStripDropDown
    ''' <summary>
    ''' Time of the last cancelled close; OpenDropDown ignores requests that arrive within 200 ms of
    ''' it. New starts it at a date far in the past, so the first open is always allowed.
    ''' </summary>
    Private mdtDropDownClosingTime As Date
    ''' <summary>
    ''' Row index remembered from a mouse pick when ValueMember is set and no DatList is bound.
    ''' SelectedIndex returns it when only the configuration connection identifies the source. -1
    ''' means no pick.
    ''' </summary>
    Private mintSelIndex As Integer = -1
    ''' <summary>
    ''' Set once in New. OnPaint uses it to choose ButtonRenderer or TextBoxRenderer for the
    ''' ComboList text area, and the pixel offsets that go with each.
    ''' </summary>
    Private Vista As Boolean = False
    ''' <summary>
    ''' When set, this control replaces the ListView as the drop-down content, and its Close event
    ''' delivers the user's choice.
    ''' </summary>
    Private WithEvents mctlCustomComboCtrl As ICustomComboCtrl = Nothing
    Private mReadOnlyBackColor As Color = Color.LemonChiffon
    Private mReadOnlyForeColor As Color = SystemColors.WindowText
    ''' <summary>
    ''' When not Nothing, TextForLabel shows this object's string instead of the formatted text, so
    ''' the label can differ from the stored value.
    ''' </summary>
    Private mobjDisplayValue As Object = Nothing
    ''' <summary>
    ''' The inner control that currently shows the value, either txtText or lblText. SetLayout
    ''' reassigns, places and sizes it. OnPaint and OpenDropDown read its Text and Font.
    ''' </summary>
    Private mctlDisplay As Control = Nothing
    Private mintBorderWidth As Integer = 0
    Private mcolBorderColor As Color = Color.Black
    Private mcolHighLightedBorderColor As Color = Color.Black
    ''' <summary>
    ''' The explicit highlight set through HighLighted. The HighLighted getter ORs it with the hover
    ''' flag below.
    ''' </summary>
    Private mblnHighLighted As Boolean = False
    ''' <summary>
    ''' Set and cleared by the mouse enter and leave handlers when HighLightOnMouseHover is on. It
    ''' never changes the explicit flag.
    ''' </summary>
    Private mblnHighLightedByMouse As Boolean = False
    Private mblnHighLightOnMouseHover As Boolean = False
    Private mblnSelectTextOnEnter As Boolean = True

    ''' <summary>
    ''' Raised by OnCommandClick after every cmdText click, including PadLock toggles.
    ''' </summary>
    Public Event CommandClick(ByVal Sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' Raised by OpenDropDown before the list is filled and sized, so a handler can still change
    ''' the source.
    ''' </summary>
    Public Event DropDown(ByVal Sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' Raised after a picked row's text has been written to the control, whether the pick came from
    ''' the ListView or from the custom control.
    ''' </summary>
    Public Event ComboClick(ByVal Sender As Object, ByVal e As EventArgs)
    Public Event ReadOnlyArrowTyped(ByVal e As KeyEventArgs)
    ''' <summary>
    ''' Lets data bindings follow the control. txtText_TextChanged, the Text setter and SetLocked
    ''' raise it with the names of the properties affected.
    ''' </summary>
    Public Event PropertyChanged(ByVal obj As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged


#End Region
#Region "Eventi client"
    Public Sub New()
        ' Defaults for the behaviour structure are set before InitializeComponent creates the
        ' inner controls, so their handlers see sane values.
        Me.mudtPropr.Alarm = False
        Me.mudtPropr.Cmd = eCmdType.ecCmdNone
        Me.mudtPropr.Max = 0
        Me.mudtPropr.Min = 0
        Me.mudtPropr.SubstCR = eSubstCR.ecCrTab
        Me.mudtPropr.TextFormat = ""
        Me.mudtCbo.Status = System.Windows.Forms.VisualStyles.ComboBoxState.Normal

        ' Chiamata richiesta da Progettazione windows form.
        InitializeComponent()

        ' Aggiungere il codice di inizializzazione dopo la chiamata a InitializeComponent().

        If EcBase.InstalledOS() >= EcBase.eInstalledOS.Vista_WindowsServer2008 Then
            ' On Windows Vista or later, OnPaint draws the ComboList text area as a button instead
            ' of a text box.
            Me.Vista = True
        Else
            Me.Vista = False
        End If

        ' Details view with full-row, single selection, one-click activation and no header clicks.
        ' Together with the hover handler below, the ListView behaves like a combo list.
        Me.mlvwCombo = New System.Windows.Forms.ListView
        Me.mlvwCombo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.mlvwCombo.View = System.Windows.Forms.View.Details
        Me.mlvwCombo.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.mlvwCombo.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.mlvwCombo.HideSelection = False
        Me.mlvwCombo.MultiSelect = False
        Me.mlvwCombo.FullRowSelect = True
        Me.mlvwCombo.ShowGroups = False

        ' Far-past date, so the 200 ms reopen guard in OpenDropDown never blocks the first open.
        mdtDropDownClosingTime = New Date(2000, 1, 1)

        ' Until SetLayout runs, the text box is the display, so OnPaint and OpenDropDown always
        ' have a control to read from.
        If Me.mctlDisplay Is Nothing Then
            Me.mctlDisplay = Me.txtText
        End If
        ' Passes the shadowed BorderStyle on to both inner controls, so the outer UserControl
        ' keeps no border of its own.
        Me.txtText.BorderStyle = Me.BorderStyle
        Me.lblText.BorderStyle = Me.BorderStyle
    End Sub
#End Region
#Region "Eventi di oggetti derivati da control base"

    ''' <summary>
    ''' Draws the optional outer border. For ComboList mode with visual styles, it also draws the
    ''' whole visible surface, meaning the text area and the drop-down arrow, because SetLayout
    ''' hides the inner label and button in that case.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        'http://groups.google.it/group/it.comp.lang.visual-basic/browse_thread/thread/5ee54ce278e41a7b/84fa5d0ca20d9bed?hl=en&q=comoboboxrenderer&rnum=5#84fa5d0ca20d9bed 

        MyBase.OnPaint(e)
        Dim ePush As VisualStyles.PushButtonState
        Dim ecbo As VisualStyles.ComboBoxState
        Dim eTextB As VisualStyles.TextBoxState
        Dim rctArea As Rectangle
        Dim rctText As Rectangle
        Dim eHorzAlign As Integer
        Dim colBorder As Color

        ' A disabled control gets a gray border. The highlight colour is used only when the
        ' control is editable, or in the two modes whose button stays active while read-only
        ' (CommandReadOnly, PadLock).
        If Me.BorderWidth > 0 Then
            If Not Me.Enabled Then
                colBorder = Color.Gray
            ElseIf (Me.HighLighted And (Not Me.ReadOnly Or Me.CommandType = eCmdType.ecCmdCommandReadOnly Or Me.CommandType = eCmdType.ecCmdPadLock)) Then
                colBorder = Me.HighLightedBorderColor
            Else
                colBorder = Me.BorderColor
            End If
            ' The pen is centred on a rectangle inset by half the width, so the stroke stays
            ' inside the client area. With BorderWidth 4, the rectangle starts at (2,2) and
            ' measures Width-4 by Height-4.
            e.Graphics.DrawRectangle(New Pen(colBorder, Me.BorderWidth), CInt(Math.Truncate(Me.BorderWidth / 2)), CInt(Math.Truncate(Me.BorderWidth / 2)), Me.Width - Me.BorderWidth, Me.Height - Me.BorderWidth)
        End If

        Select Case Me.CommandType
            Case eCmdType.ecCmdComboList
                If ComboBoxRenderer.IsSupported Then
                    ' These values are TextFormatFlags: Left 0, HorizontalCenter 1, Right 2. The
                    ' "+ 4" passed to the renderers adds VerticalCenter.
                    Select Case Me.TextAlign
                        Case HorizontalAlignment.Center
                            eHorzAlign = 1
                        Case HorizontalAlignment.Left
                            eHorzAlign = 0
                        Case HorizontalAlignment.Right
                            eHorzAlign = 2
                    End Select

                    rctArea = Me.DisplayRectangle

                    ' Worked example for a 100x20 display rectangle, a 17 px arrow and BorderWidth
                    ' 2: the text area is x=1, y=1, width 100-17+2-4+2=83, height 20+2-4=18. The
                    ' arrow is then drawn at x=100-17-2=81, from y=2, with height 16.
                    If Me.Vista Then
                        rctArea.X = rctArea.X + (Me.BorderWidth - 1)
                        rctArea.Y = rctArea.Y + (Me.BorderWidth - 1)
                        rctArea.Height = Me.DisplayRectangle.Height + 2 - Me.BorderWidth * 2
                        rctArea.Width = Me.DisplayRectangle.Width - Me.cmdCbo.DisplayRectangle.Width + 2 - Me.BorderWidth * 2 + 2
                        rctText = rctArea
                        ButtonRenderer.DrawButton(e.Graphics, rctArea, Me.mctlDisplay.Text, Me.mctlDisplay.Font, eHorzAlign + 4, False, Me.mudtCbo.Status)
                        rctArea.X = Me.DisplayRectangle.Width - Me.cmdCbo.DisplayRectangle.Width - Me.BorderWidth
                        rctArea.Y = Me.DisplayRectangle.Y + Me.BorderWidth
                        rctArea.Width = Me.cmdCbo.DisplayRectangle.Width
                        rctArea.Height = Me.DisplayRectangle.Height - Me.BorderWidth * 2
                        ComboBoxRenderer.DrawDropDownButton(e.Graphics, rctArea, Me.mudtCbo.Status)
                    Else
                        ' Without Vista rendering, the text area is inset by the full border and
                        ' the arrow keeps the text area's top and height.
                        rctArea.X = rctArea.X + Me.BorderWidth
                        rctArea.Y = rctArea.Y + Me.BorderWidth
                        rctArea.Height = Me.DisplayRectangle.Height - Me.BorderWidth * 2
                        rctArea.Width = Me.DisplayRectangle.Width - Me.cmdCbo.DisplayRectangle.Width - Me.BorderWidth * 2
                        rctText = rctArea
                        TextBoxRenderer.DrawTextBox(e.Graphics, rctArea, Me.mctlDisplay.Text, Me.mctlDisplay.Font, eHorzAlign + 4, Me.mudtCbo.Status)
                        rctArea.X = Me.DisplayRectangle.Width - Me.cmdCbo.DisplayRectangle.Width - Me.BorderWidth
                        rctArea.Width = Me.cmdCbo.DisplayRectangle.Width
                        ComboBoxRenderer.DrawDropDownButton(e.Graphics, rctArea, Me.mudtCbo.Status)
                    End If
                End If

                ' Dotted focus cue inset 4 px inside the text area. When the renderers are not
                ' supported, rctText stays an empty rectangle.
                If Me.Focused Then
                    Dim myPen As Pen = New Pen(Color.Black)
                    myPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
                    e.Graphics.DrawRectangle(myPen, rctText.Left + 4, rctText.Top + 4, rctText.Width - 9, rctText.Height - 8)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Pressed state for the ComboList drawing. OnMouseEnter sets Hot, and OnMouseLeave and
    ''' OnTextChanged return it to Normal. Each handler invalidates so OnPaint redraws with the new
    ''' state.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        If ComboBoxRenderer.IsSupported Then
            Select Case Me.CommandType
                Case eCmdType.ecCmdComboList
                    Me.mudtCbo.Status = System.Windows.Forms.VisualStyles.ComboBoxState.Pressed
                    Me.Invalidate()
            End Select
        End If
    End Sub
    Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
        MyBase.OnMouseEnter(e)
        If ComboBoxRenderer.IsSupported Then
            Select Case Me.CommandType
                Case eCmdType.ecCmdComboList
                    Me.mudtCbo.Status = System.Windows.Forms.VisualStyles.ComboBoxState.Hot
                    Me.Invalidate()
            End Select

            ' Hover highlight of the border, checked only when visual styles are supported. It
            ' sets only the mouse flag, so an explicit highlight is never changed by the mouse.
            If Me.HighLightOnMouseHover And Not Me.HighLighted Then
                Me.mblnHighLightedByMouse = True
                Me.Invalidate()
            End If
        End If
    End Sub
    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        MyBase.OnMouseLeave(e)
        If ComboBoxRenderer.IsSupported Then
            Select Case Me.CommandType
                Case eCmdType.ecCmdComboList
                    Me.mudtCbo.Status = System.Windows.Forms.VisualStyles.ComboBoxState.Normal
                    Me.Invalidate()
            End Select

            ' Clears only the mouse flag. If HighLighted was set explicitly, the border stays
            ' highlighted after the mouse leaves.
            If Me.HighLightOnMouseHover And Me.HighLighted Then
                Me.mblnHighLightedByMouse = False
                Me.Invalidate()
            End If
        End If
    End Sub
    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
        MyBase.OnTextChanged(e)
        If ComboBoxRenderer.IsSupported Then
            Select Case Me.CommandType
                Case eCmdType.ecCmdComboList
                    Me.mudtCbo.Status = System.Windows.Forms.VisualStyles.ComboBoxState.Normal
                    Me.Invalidate()
            End Select
        End If
    End Sub
    ''' <summary>
    ''' The inner controls receive the mouse enter and leave events instead of the UserControl, so
    ''' the hover highlighting is repeated for them.
    ''' </summary>
    Private Sub ctrls_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtText.MouseEnter, cmdText.MouseEnter, cmdCbo.MouseEnter, lblText.MouseEnter
        If Me.HighLightOnMouseHover And Not Me.HighLighted Then
            Me.mblnHighLightedByMouse = True
            Me.Invalidate()
        End If
    End Sub
    Private Sub ctrls_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtText.MouseLeave, cmdText.MouseLeave, cmdCbo.MouseLeave, lblText.MouseLeave
        If Me.HighLightOnMouseHover And Me.HighLighted Then
            Me.mblnHighLightedByMouse = False
            Me.Invalidate()
        End If
    End Sub
    ''' <summary>
    ''' While disabled, the inner backgrounds keep the system control colour set by SetLocked; the
    ''' new colour is applied once SetLocked runs again.
    ''' </summary>
    Private Sub uecText_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.BackColorChanged
        If Me.Enabled Then
            Me.txtText.BackColor = Me.BackColor
            Me.lblText.BackColor = Me.BackColor
        End If
    End Sub
    ''' <summary>
    ''' In ComboList mode, a click on the drawn surface opens the list, unless it is already open or
    ''' the control is read-only. In other modes, only the first click after Enter reselects the
    ''' text, and then the flag is reset.
    ''' </summary>
    Private Sub uecText_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        Select Case Me.CommandType
            Case eCmdType.ecCmdComboList
                If Not Me.mblnLvwFocus And Not Me.ReadOnly Then
                    ' Reuses the arrow-button path, so the 200 ms reopen guard in OpenDropDown
                    ' also applies to clicks on the surface.
                    Call cmdCbo_Click(cmdCbo, New System.EventArgs)
                End If
            Case Else
                If Me.mblnFocus Then
                    Me.SelectTxt()
                    Me.mblnFocus = False
                End If
        End Select
    End Sub
    Private Sub uecText_CursorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.CursorChanged
        Me.txtText.Cursor = Me.Cursor
        Me.lblText.Cursor = Me.Cursor
    End Sub
    ''' <summary>
    ''' SetLayout hides the buttons while disabled, and SetLocked picks the disabled colours, so
    ''' both are reapplied with the current read-only state.
    ''' </summary>
    Private Sub uecText_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.EnabledChanged
        Call Me.SetLocked(Me.ReadOnly)
    End Sub
    ''' <summary>
    ''' Selects the whole text when SelectTextOnEnter is on, and records whether the text box really
    ''' got the focus, for the Click handler.
    ''' </summary>
    Private Sub uecText_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
        Call Me.SelectTxt()
        Me.mblnFocus = Me.txtText.Focused
    End Sub
    ''' <summary>
    ''' OnPaint measures and draws with mctlDisplay.Font in ComboList mode, so a repaint is needed
    ''' after the font is copied.
    ''' </summary>
    Private Sub uecText_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.FontChanged
        Me.txtText.Font = Me.Font
        Me.lblText.Font = Me.Font
        Me.Invalidate()
    End Sub
    Private Sub uecText_ForeColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ForeColorChanged
        Me.txtText.ForeColor = Me.ForeColor
        Me.lblText.ForeColor = Me.ForeColor
    End Sub
    ''' <summary>
    ''' Repaints so the dotted focus rectangle in OnPaint appears; LostFocus below removes it the
    ''' same way.
    ''' </summary>
    Private Sub uecText_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        Me.Invalidate()
    End Sub
    ''' <summary>
    ''' Keyboard handling for the button modes. In ComboList, F4 without Alt or Space opens the
    ''' list, and any other key jumps to the next item whose display column starts with that key,
    ''' wrapping to the top. In CommandReadOnly, the same two keys act as a click on cmdText.
    ''' </summary>
    Private Sub uecText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case Me.CommandType
            Case eCmdType.ecCmdCombo
            Case eCmdType.ecCmdComboList
                If (e.KeyCode = Windows.Forms.Keys.F4 And Not e.Alt) Or e.KeyCode = Windows.Forms.Keys.Space Then
                    If Not Me.DroppedDown Then Me.DroppedDown = True
                Else

                    ' questa parte è inserita per gestire una particolarita della combo
                    ' (menù a tendina) posto in primo piano
                    ' se premo su di una chiave, rispetto al contenuto della combo
                    ' ritrovo il primo valore che inizia con quella chiave premuta
                    ' e do la possibilità ad un utente di poter inserire
                    ' nella cella l'eventuale valore
                    ' in pratica è una ricerca per chiave di inizio della parola
                    ' in sequenza come è inserita nella combo

                    ' determino il valore dalla combo convertendolo da testo
                    Dim mkey As KeysConverter = New Windows.Forms.KeysConverter
                    ' The search string is the key's name as given by KeysConverter, not the
                    ' character typed.
                    Dim mcarattere As String = mkey.ConvertToString(e.KeyCode)
                    ' verifico nel contenuto della combo se esiste un elemento 
                    ' che inizi con il carattere trovato, utile per il 
                    ' posizionamento automatico sul medesimo elemento, se trovo
                    ' una parola che inizia con la medesima sequenza di carattere

                    If Me.mudtCbo.DatList IsNot Nothing AndAlso _
                        Me.mudtCbo.CfgCols.Length > 0 Then
                        ' mSelIndex is where the forward scan starts from. It stays 0 unless the
                        ' current text begins with the key and matches an item.
                        Dim mSelIndex As Integer = 0
                        Dim mNextItem(0) As Object
                        Dim mValue As String = String.Empty

                        ' Starting after the current item lets repeated presses of one letter step
                        ' through the matches. With Apple, Avocado, Banana and Text Apple,
                        ' pressing A finds Avocado. With Text Avocado, the forward scan finds
                        ' nothing, and the wrap scan returns Apple.
                        If Me.Text.StartsWith(mcarattere) Then
                            For mint As Integer = 0 To GetObjValue(Me.mudtCbo.DatList, "Count", Nothing) - 1
                                mNextItem(0) = mint
                                Dim mItem As Object = GetObjValue(Me.mudtCbo.DatList, "Item", mNextItem)
                                If Me.Text = GetObjValue(mItem, Me.mudtCbo.CfgCols(0).Field, Nothing) Then
                                    mSelIndex = mint
                                    Exit For
                                End If
                            Next
                        End If

                        ' Forward scan from the item after the current one to the end. Items whose
                        ' display value is Nothing are skipped.
                        If mSelIndex < GetObjValue(Me.mudtCbo.DatList, "Count", Nothing) - 1 Then
                            For mint As Integer = mSelIndex + 1 To GetObjValue(Me.mudtCbo.DatList, "Count", Nothing) - 1
                                mNextItem(0) = mint
                                Dim mItem As Object = GetObjValue(Me.mudtCbo.DatList, "Item", mNextItem)
                                Dim mvalueItem As Object = GetObjValue(mItem, Me.mudtCbo.CfgCols(0).Field, Nothing)
                                If Not mvalueItem Is Nothing Then
                                    If CType(mvalueItem, String).StartsWith(mcarattere) Then
                                        mValue = GetObjValue(mItem, Me.mudtCbo.CfgCols(0).Field, Nothing)
                                        Exit For
                                    End If
                                End If
                            Next
                        End If

                        ' The wrap scan covers index 0 through the current item. It runs only when
                        ' the current item is not the first, since a start at 0 has already been
                        ' covered by the forward scan.
                        If mValue.Length <= 0 AndAlso mSelIndex > 0 Then
                            For mint As Integer = 0 To mSelIndex
                                mNextItem(0) = mint
                                Dim mItem As Object = GetObjValue(Me.mudtCbo.DatList, "Item", mNextItem)
                                If CType(GetObjValue(mItem, Me.mudtCbo.CfgCols(0).Field, Nothing), String).StartsWith(mcarattere) Then
                                    mValue = GetObjValue(mItem, Me.mudtCbo.CfgCols(0).Field, Nothing)
                                    Exit For
                                End If
                            Next
                        End If

                        ' Text changes only on a match, so a key that no item starts with leaves
                        ' the value as it was.
                        If mValue.Length > 0 Then
                            Me.Text = mValue
                        End If
                    End If

                End If
            Case eCmdType.ecCmdCommand
                'do nothing

            Case eCmdType.ecCmdCommandReadOnly
                If (e.KeyCode = Windows.Forms.Keys.F4 And Not e.Alt) Or e.KeyCode = Windows.Forms.Keys.Space Then
                    Call Me.cmdText_Click(Me.cmdText, New System.EventArgs())
                End If

        End Select
    End Sub
    Private Sub uecText_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus
        Me.Invalidate()
    End Sub
    ''' <summary>
    ''' Every resize repositions the button and the inner controls, since their sizes come from
    ''' ClientSize and BorderWidth.
    ''' </summary>
    Private Sub uecText_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Call Me.SetLayout()
    End Sub
#End Region
#Region "Eventi oggetti derivati"

    ''' <summary>
    ''' The arrow button and the keyboard shortcuts both end up here, so all opens go through
    ''' OpenDropDown.
    ''' </summary>
    Private Sub cmdCbo_Click(ByVal sender As System.Object, _
                             ByVal e As System.EventArgs) _
                         Handles cmdCbo.Click
        Call OpenDropDown()
    End Sub
    Private Sub cmdText_Click(ByVal eventSender As System.Object, _
                              ByVal e As System.EventArgs) _
                              Handles cmdText.Click

        ' PadLock mode flips ReadOnly and shows the matching lock image, focusing the text only
        ' when it becomes editable. Other modes just focus the text. CommandClick is raised
        ' afterwards in every mode.
        If Me.CommandType = eCmdType.ecCmdPadLock Then
            Me.ReadOnly = Not Me.ReadOnly
            If Me.ReadOnly Then
                Me.cmdText.Image = My.Resources.LucchettoChiuso
            Else
                Me.cmdText.Image = My.Resources.LucchettoAperto
                Me.txtText.Focus()
            End If

        Else
            Me.txtText.Focus()
        End If
        Me.OnCommandClick(e)

    End Sub
    ''' <summary>
    ''' Clicks on the inner controls are passed on as the UserControl's own Click, which the
    ''' uecText_Click handler then handles.
    ''' </summary>
    Private Sub txtText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtText.Click
        Me.OnClick(e)
    End Sub
    Private Sub lblText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblText.Click
        Me.OnClick(e)
    End Sub

    ''' <summary>
    ''' Forwarding double-clicks lets users of the control handle one DoubleClick event, whichever
    ''' inner control was hit.
    ''' </summary>
    Private Sub lblText_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblText.DoubleClick
        Me.OnDoubleClick(e)
    End Sub

    Private Sub txtText_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtText.DoubleClick
        Me.OnDoubleClick(e)
    End Sub

    ''' <summary>
    ''' Overridable, so a derived control can react to button clicks before or instead of the event.
    ''' </summary>
    Protected Overridable Sub OnCommandClick(ByVal e As System.EventArgs)
        RaiseEvent CommandClick(Me, e)
    End Sub

    ''' <summary>
    ''' Keys reach the control's own KeyDown listeners, and uecText_KeyDown, only while the control
    ''' is editable. In Combo mode, F4 (without Alt) or Alt+Down or Alt+Up opens the list; in
    ''' Command mode, they click the button.
    ''' </summary>
    Private Sub txtText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtText.KeyDown
        If Not Me.ReadOnly Then
            Select Case Me.CommandType
                Case eCmdType.ecCmdCombo
                    If (e.KeyCode = Keys.F4 And Not e.Alt) _
                        Or (e.KeyCode = Keys.Down And e.Alt) _
                        Or (e.KeyCode = Keys.Up And e.Alt) Then
                        Call cmdCbo_Click(Me.cmdCbo, New System.EventArgs())
                    End If
                Case eCmdType.ecCmdCommand
                    If (e.KeyCode = Keys.F4 And Not e.Alt) _
                        Or (e.KeyCode = Keys.Down And e.Alt) _
                        Or (e.KeyCode = Keys.Up And e.Alt) Then
                        Call cmdText_Click(Me.cmdText, New System.EventArgs())
                    End If
            End Select
            Me.OnKeyDown(e)
        End If
    End Sub
    ''' <summary>
    ''' Characters below 32, such as Backspace and Enter, always pass the filter. Printable
    ''' characters outside the allowed set for Long or Decimal are marked handled, which drops them
    ''' from the text box.
    ''' </summary>
    Private Sub txtText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtText.KeyPress
        Select Case Asc(e.KeyChar)
            Case Is < 32
            Case Else
                Select Case Me.ControlType
                    Case eTxtType.ecTxtLong
                        If InStr("0123456789-+", e.KeyChar) = 0 Then
                            e.Handled = True
                        End If
                    Case eTxtType.ecTxtDecimal
                        If InStr("0123456789.,-+", e.KeyChar) = 0 Then
                            e.Handled = True
                        End If
                End Select
        End Select

        ' ecCrTab is the default set in the constructor. Enter is swallowed and the form selects
        ' the next control in tab order, as Tab would (Mono's SendKeys sends nothing here).
        If Me.SubstCR = eSubstCR.ecCrTab Then
            If e.KeyChar = vbCr Then
                e.Handled = True
                Me.ParentForm.SelectNextControl(Me, True, True, True, True)
            End If
        End If
        ' Handled characters are not forwarded, so KeyPress listeners on the control see only the
        ' characters that were accepted.
        If Not e.Handled Then Me.OnKeyPress(e)

    End Sub
    ''' <summary>
    ''' Runs the leave-time clamping and formatting on demand, without the focus having to move.
    ''' </summary>
    Public Sub PerformLeave()
        Call Me.txtText_Leave(Me.txtText, New System.EventArgs)
    End Sub
    Private Sub txtText_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtText.Leave

        ' Skipped while the parent form is being disposed, and when the control is read-only, so
        ' values shown read-only are never rewritten.
        If (Not Me.ParentForm Is Nothing) AndAlso (Me.ParentForm.Disposing OrElse Me.ParentForm.IsDisposed) Then Exit Sub
        If Me.ReadOnly Then Exit Sub
        Dim sTxt As String
        ' The range check runs only for numeric types, and only when at least one bound is
        ' non-zero. With Min 1, Max 10 and input 15, Text becomes 10; with input -3, it becomes 1.
        ' The second test reads the text already clamped by the first.
        If Me.ControlType <> eTxtType.ecTxtText And _
            (Me.MaxValue <> 0 Or Me.MinValue <> 0) Then
            If Val_(Me.txtText.Text) > Me.MaxValue Then Me.Text = Me.MaxValue
            If Val_(Me.txtText.Text) < Me.MinValue Then Me.Text = Me.MinValue
        End If
        sTxt = Me.SetFormat(Me.txtText.Text)
        ' Characters below space, such as CR, LF and Tab, become spaces, so the value and the
        ' label stay on one line.
        If (sTxt.Length > 0) Then
            Dim Buffer As Char() = sTxt.ToCharArray()
            For i As Integer = 0 To Buffer.GetUpperBound(0)
                If (Buffer(i) < ChrW(&H20)) Then
                    Buffer(i) = ChrW(&H20)
                End If
            Next
            sTxt = New String(Buffer)
        End If
        ' Writes only when the text differs, avoiding a needless TextChanged round with its
        ' notifications and bound-control updates.
        If Me.txtText.Text <> sTxt Then
            Me.txtText.Text = sTxt
            Me.lblText.Text = Me.TextForLabel(sTxt)
        End If
    End Sub
    ''' <summary>
    ''' Refreshes the label, notifies bindings for every view of the value, and raises the control's
    ''' TextChanged. Then, if a DatList is bound, each bound control receives its column from the
    ''' first item whose display column equals Text.
    ''' </summary>
    Private Sub txtText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtText.TextChanged
        Me.lblText.Text = Me.TextForLabel(Me.SetFormat(Me.txtText.Text))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("SelectedValue"))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("SelectedIndex"))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Text"))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("TextS"))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("TextD"))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("TextL"))
        Me.OnTextChanged(e)
        ' Bound always exists when DatList is set, because ComboInitPriv creates or clears it
        ' after storing the source.
        If Me.mudtCbo.DatList Is Nothing Then Exit Sub
        If Me.mudtCbo.Bound.Count <= 0 Then Exit Sub

        Dim NextItem(0) As Object
        For Each vBound As tBound In Me.mudtCbo.Bound
            For i As Integer = 0 To GetObjValue(Me.mudtCbo.DatList, "Count", Nothing) - 1
                NextItem(0) = i
                Dim objItem As Object = GetObjValue(Me.mudtCbo.DatList, "Item", NextItem)

                If Me.Text = GetObjValue(objItem, Me.mudtCbo.CfgCols(0).Field, Nothing) Then
                    vBound.Ctrl.Text = GetObjValue(objItem, vBound.ColName, Nothing)
                    Exit For
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Hovering selects and focuses the row under the pointer, as a standard combo list does.
    ''' </summary>
    Private Sub mlvwCombo_MouseMove(ByVal sender As Object, _
                                    ByVal e As System.Windows.Forms.MouseEventArgs) _
                                    Handles mlvwCombo.MouseMove
        Dim myHitTestInfo As ListViewHitTestInfo = Me.mlvwCombo.HitTest(e.Location)
        If Not myHitTestInfo.Item Is Nothing Then
            myHitTestInfo.Item.Selected = True
            myHitTestInfo.Item.Focused = True
        End If
    End Sub
    ''' <summary>
    ''' Commits the clicked row. Bound controls get their columns from the selected ListView row.
    ''' The index is remembered when ValueMember is set and no DatList is bound. Then the drop-down
    ''' closes, the buttons are re-enabled and the first column becomes the text, before ComboClick
    ''' fires.
    ''' </summary>
    Private Sub mlvwCombo_MouseClick(ByVal sender As Object, _
                                     ByVal e As System.Windows.Forms.MouseEventArgs) _
                                     Handles mlvwCombo.MouseClick
        Dim myHitTestInfo As ListViewHitTestInfo = Me.mlvwCombo.HitTest(e.Location)
        If Not myHitTestInfo.Item Is Nothing Then
            myHitTestInfo.Item.Selected = True
            myHitTestInfo.Item.Focused = True
            For Each vBound As tBound In Me.mudtCbo.Bound
                vBound.Ctrl.Text = EcBase.GetCell(Me.mlvwCombo, vBound.ColName, -1)
            Next
            If Me.mudtCbo.ValueMember IsNot Nothing AndAlso Me.mudtCbo.ValueMember.Length > 0 AndAlso _
                Me.mudtCbo.DatList Is Nothing AndAlso Me.mudtCbo.ConConf IsNot Nothing Then
                Me.mintSelIndex = Me.mlvwCombo.SelectedIndices(0)
            ElseIf Me.mudtCbo.ValueMember IsNot Nothing AndAlso Me.mudtCbo.ValueMember.Length > 0 AndAlso _
                Me.mudtCbo.DatList Is Nothing AndAlso Me.mudtCbo.ConConf Is Nothing Then
                Me.mintSelIndex = Me.mlvwCombo.SelectedIndices(0)
            End If
            ' The first sub-item holds the first column, the one shown as the value.
            Dim mstrtext As String = Me.mlvwCombo.SelectedItems(0).SubItems(0).Text
            ' Cleared before Close, so mDropDown_Closing skips its restore work and records no
            ' closing time; this path restores the buttons itself.
            Me.mblnLvwFocus = False
            Me.mDropDown.Close()
            Me.cmdText.Enabled = True
            Me.cmdCbo.Enabled = True
            Me.Enabled = True
            ' Writing txtText raises txtText_TextChanged, which refreshes the label, sends the
            ' notifications and updates bound controls from DatList.
            Me.txtText.Text = mstrtext
            RaiseEvent ComboClick(Me, e)

            Me.Invalidate()
        End If
    End Sub
    Private Sub mlvwCombo_KeyPress(ByVal sender As Object, _
                                   ByVal e As System.Windows.Forms.KeyPressEventArgs) _
                                   Handles mlvwCombo.KeyPress
        ' Keys.Enter has the value 13, which is the character code of a carriage return, so this
        ' catches Enter pressed in the list.
        If (Asc(e.KeyChar) = Keys.Enter) Then
            If Me.mlvwCombo.SelectedItems.Count > 0 Then
                Dim mstrtext As String = Me.mlvwCombo.SelectedItems(0).SubItems(0).Text
                Me.mblnLvwFocus = False
                Me.mDropDown.Close()
                Me.cmdText.Enabled = True
                Me.cmdCbo.Enabled = True
                Me.Enabled = True
                Me.txtText.Text = mstrtext
                RaiseEvent ComboClick(Me, e)

                Me.Invalidate()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handles a close that was not a pick, while mblnLvwFocus is still True. It records the time
    ''' for the reopen guard, re-enables the buttons and returns the drawn combo to its Normal
    ''' state.
    ''' </summary>
    Private Sub mDropDown_Closing(ByVal sender As Object, _
                                  ByVal e As System.Windows.Forms.ToolStripDropDownClosingEventArgs) _
                                  Handles mDropDown.Closing
        If Me.mblnLvwFocus Then
            Me.mdtDropDownClosingTime = Now
            Application.DoEvents()
            Me.mblnLvwFocus = False
            Me.cmdText.Enabled = True
            Me.cmdCbo.Enabled = True
            Me.mudtCbo.Status = System.Windows.Forms.VisualStyles.ComboBoxState.Normal
            Me.cmdCbo.RePaint(System.Windows.Forms.VisualStyles.ComboBoxState.Normal)
            Me.Invalidate()
            Me.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' blnValid False closes without a choice and leaves Text as it was. When True, the custom
    ''' control's SelectedText becomes Text after the drop-down has closed, and then ComboClick
    ''' fires.
    ''' </summary>
    Private Sub mctlCustomComboCtrl_Close(ByVal blnValid As Boolean) Handles mctlCustomComboCtrl.Close
        Dim mstrText As String = String.Empty
        If blnValid Then

            'if click by mouse outside the list controls, the dropdown
            'closes and the value is not set
            mintSelIndex = -1
            mstrText = Me.mctlCustomComboCtrl.SelectedText
        End If
        Me.mblnLvwFocus = False
        Me.mDropDown.Close()

        Me.cmdText.Enabled = True
        Me.cmdCbo.Enabled = True
        Me.Enabled = True
        If blnValid Then
            Me.Text = mstrText
            RaiseEvent ComboClick(Me, New System.EventArgs())
        End If
        Me.Invalidate()
    End Sub

#End Region
#Region "Proprietà di riconfigurazione"
    ''' <summary>
    ''' While set, the text box turns red with white text. Clearing restores the read-only, enabled
    ''' or disabled colours by the same rules as SetLocked. The label keeps its colours while the
    ''' alarm is on.
    ''' </summary>
    <Global.System.ComponentModel.Description("Stato di allarme del controllo"), _
        Global.System.ComponentModel.Category("EcComportamento")> _
    Public Property Alarm() As Boolean
        Get
            Return Me.mudtPropr.Alarm
        End Get
        Set(ByVal value As Boolean)
            Me.mudtPropr.Alarm = value
            If Me.mudtPropr.Alarm Then
                'cambio il colore Almeno di sfondo ma anche quello del testo
                'potrebbe essere utile se la proprieta visible è impostata a falso 
                'così evidenzio quando un'operazione è andata storta
                Me.txtText.BackColor = Color.Red
                Me.txtText.ForeColor = Color.White

            Else
                If Me.txtText.ReadOnly Then
                    Me.txtText.BackColor = Me.mReadOnlyBackColor
                    Me.txtText.ForeColor = Me.mReadOnlyForeColor
                    Me.lblText.BackColor = Me.mReadOnlyBackColor
                    Me.lblText.ForeColor = Me.mReadOnlyForeColor
                Else
                    If Me.txtText.Enabled Then
                        Me.txtText.BackColor = Me.BackColor
                    Else
                        Me.txtText.BackColor = System.Drawing.SystemColors.Control
                    End If
                    Me.txtText.ForeColor = SystemColors.WindowText
                    If Me.lblText.Enabled Then
                        Me.lblText.BackColor = Me.BackColor
                    Else
                        Me.lblText.BackColor = System.Drawing.SystemColors.Control
                    End If
                    Me.lblText.ForeColor = SystemColors.WindowText
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Hidden from the designer, always reports False and ignores any assignment. The size stays
    ''' under the control's own layout in SetLayout.
    ''' </summary>
    <Browsable(False)> _
    Public Overloads Property AutoSize() As Boolean
        Get
            Return False
        End Get

        Set(ByVal value As Boolean)
        End Set
    End Property
    <Browsable(False)> _
    Public Overloads Property AutoSizeMode() As Boolean
        Get
            Return False
        End Get

        Set(ByVal value As Boolean)
        End Set
    End Property
    ''' <summary>
    ''' Read by OpenDropDown and by both SelectedValue accessors. The SelectedValue setter
    ''' uppercases it and adds a WHERE or AND filter on ValueMember.
    ''' </summary>
    <Global.System.ComponentModel.Description("Istruzione Sql per compilare le righe della lista della combo"), _
        Global.System.ComponentModel.Category("EcAspetto")> _
    Public Property ComboSql() As String
        Get
            Return Me.mudtCbo.Sql
        End Get
        Set(ByVal value As String)
            Me.mudtCbo.Sql = value
        End Set
    End Property
    ''' <summary>
    ''' ReadOnly is forced on while the old mode is still stored, then the new mode is stored and
    ''' the layout rebuilt. Leaving that mode later does not clear ReadOnly.
    ''' </summary>
    <Global.System.ComponentModel.Description("Tipo del pulsante interno del controllo"), _
        Global.System.ComponentModel.Category("EcComportamento")> _
    Public Property CommandType() As eCmdType
        Get
            'commandtype rappresenta proprio il tipo di pulsante
            Return Me.mudtPropr.Cmd
        End Get
        Set(ByVal value As eCmdType)
            If value = eCmdType.ecCmdCommandReadOnly Then
                Me.ReadOnly = True
            End If
            Me.mudtPropr.Cmd = value
            Call Me.SetCommand()
            Call Me.SetLayout()
        End Set
    End Property
    ''' <summary>
    ''' SetType resets the alignment and replaces TextFormat with the type's default, so set a
    ''' custom format after setting ControlType.
    ''' </summary>
    <Global.System.ComponentModel.Description("Tipologia di dato contenuto nel controllo"), _
        Global.System.ComponentModel.Category("EcComportamento")> _
    Public Property ControlType() As eTxtType
        'il tipo di controllo di input che posso gestire
        Get
            Return Me.mudtPropr.Type
        End Get
        Set(ByVal value As eTxtType)
            Me.mudtPropr.Type = value
            Call Me.SetType()
        End Set
    End Property
    ''' <summary>
    ''' With no image, the button shows "..." as its caption; with an image, it shows no text.
    ''' </summary>
    <Global.System.ComponentModel.Description("Immagine da visualizzare sul pulsante"), _
        Global.System.ComponentModel.Category("EcAspetto")> _
    Public Property Image() As Image
        Get
            Return Me.cmdText.Image
        End Get
        Set(ByVal value As Image)
            Me.cmdText.Image = value
            Me.cmdText.Text = IIf(value Is Nothing, "...", "")
        End Set
    End Property
    ''' <summary>
    ''' Shadows the base BorderStyle. The UserControl itself stays borderless and the style goes to
    ''' the inner text box and label.
    ''' </summary>
    Private meBorderStyle As BorderStyle = BorderStyle.Fixed3D
    <Description("Tipo di bordo del controllo"), Category("EcAspetto"),
      DefaultValue(BorderStyle.Fixed3D)> _
    Public Shadows Property BorderStyle() As System.Windows.Forms.BorderStyle
        Get
            Return meBorderStyle
        End Get
        Set(ByVal value As System.Windows.Forms.BorderStyle)
            meBorderStyle = value
            txtText.BorderStyle = value
            lblText.BorderStyle = value
        End Set
    End Property
    ''' <summary>
    ''' OnPaint paints a frame this many pixels wide, and SetLayout insets the inner controls by the
    ''' same amount on each side.
    ''' </summary>
    <Global.System.ComponentModel.Description("Spessore del bordo della casella di testo"), _
    Global.System.ComponentModel.Category("EcAspetto"), Global.System.ComponentModel.DefaultValue(0)> _
    Public Property BorderWidth() As Integer
        Get
            Return Me.mintBorderWidth
        End Get
        Set(ByVal value As Integer)
            Me.mintBorderWidth = value
            Call Me.SetLayout()
            Me.Invalidate()
        End Set
    End Property
    <Global.System.ComponentModel.Description("Colore del bordo normale della casella di testo"), _
    Global.System.ComponentModel.Category("EcAspetto")> _
    Public Property BorderColor() As Color
        Get
            Return Me.mcolBorderColor
        End Get
        Set(ByVal value As Color)
            Me.mcolBorderColor = value
            Me.Invalidate()
        End Set
    End Property
    <Global.System.ComponentModel.Description("Colore del bordo evidenziato della casella di testo"), _
     Global.System.ComponentModel.Category("EcAspetto")> _
    Public Property HighLightedBorderColor() As Color
        Get
            Return Me.mcolHighLightedBorderColor
        End Get
        Set(ByVal value As Color)
            Me.mcolHighLightedBorderColor = value
            Me.Invalidate()
        End Set
    End Property
    <Global.System.ComponentModel.Description("Stato di evidenziazione del bordo della casella di testo"), _
    Global.System.ComponentModel.Category("EcAspetto"), Global.System.ComponentModel.DefaultValue(False)> _
    Public Property HighLighted() As Boolean
        Get
            ' True when highlighted either explicitly or by the mouse. The setter changes only the
            ' explicit flag.
            Return Me.mblnHighLighted Or Me.mblnHighLightedByMouse
        End Get
        Set(ByVal value As Boolean)
            Me.mblnHighLighted = value
            Me.Invalidate()
        End Set
    End Property
    <Global.System.ComponentModel.Description("Evidenziazione automatica del bordo della casella di testo al passaggio del mouse"), _
    Global.System.ComponentModel.Category("EcAspetto"), Global.System.ComponentModel.DefaultValue(False)> _
    Public Property HighLightOnMouseHover() As Boolean
        Get
            Return Me.mblnHighLightOnMouseHover
        End Get
        Set(ByVal value As Boolean)
            Me.mblnHighLightOnMouseHover = value
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Clamped to 1..100: 0 becomes 1 and 250 becomes 100. OpenDropDown shows at most this many
    ''' rows and adds a scroll bar width when there are more items.
    ''' </summary>
    <Global.System.ComponentModel.Description("Numero massimo di elementi da visualizzare nell'elenco a discesa"), _
        Global.System.ComponentModel.Category("EcComportamento")> _
     Public Property MaxDropDownItems() As Integer
        Get
            'massimo numero di righe che si possono riportare in combo
            Return Me.mudtCbo.MaxRows
        End Get
        Set(ByVal value As Integer)
            If value < 1 Then value = 1
            If value > 100 Then value = 100
            Me.mudtCbo.MaxRows = value
        End Set
    End Property
    <Global.System.ComponentModel.Description("Lunghezza massima della stringa"), _
        Global.System.ComponentModel.Category("EcComportamento")> _
    Public Property MaxLength() As Integer
        'lunghezza massima della stringa
        Get
            Return Me.txtText.MaxLength
        End Get
        Set(ByVal value As Integer)
            ' 0 maps to 255 and -1 maps to 32767; any other value passes to the text box
            ' unchanged.
            If value = 0 Then
                Me.txtText.MaxLength = 255
            ElseIf value = -1 Then
                Me.txtText.MaxLength = 32767
            Else
                Me.txtText.MaxLength = value
            End If
        End Set
    End Property
    <Global.System.ComponentModel.Description("Valore numerico massimo"), _
        Global.System.ComponentModel.Category("EcComportamento")> _
    Public Property MaxValue() As Single
        Get
            Return Me.mudtPropr.Max
        End Get
        Set(ByVal value As Single)
            Me.mudtPropr.Max = value
        End Set
    End Property
    <Global.System.ComponentModel.Description("Valore numerico minimo"), _
        Global.System.ComponentModel.Category("EcComportamento")> _
    Public Property MinValue() As Single
        Get
            Return Me.mudtPropr.Min
        End Get
        Set(ByVal value As Single)
            Me.mudtPropr.Min = value
        End Set
    End Property
    ''' <summary>
    ''' In CommandReadOnly mode, any value is turned into True. The label is refreshed because in
    ''' ComboList mode the space available for the text depends on ReadOnly.
    ''' </summary>
    <Global.System.ComponentModel.Description("Determina se è possibile modificare il testo del controllo"), _
        Global.System.ComponentModel.Category("EcComportamento")> _
    Public Shadows Property [ReadOnly]() As Boolean
        Get
            Return Me.txtText.ReadOnly
        End Get
        Set(ByVal value As Boolean)
            If Me.CommandType = eCmdType.ecCmdCommandReadOnly Then value = True
            Call Me.SetLocked(value)
            Me.lblText.Text = Me.TextForLabel(Me.SetFormat(Me.Text))
        End Set
    End Property
    <Global.System.ComponentModel.Description("Ottiene o imposta un valore che indica se selezionare o meno tutto il testo in una casella di testo quando prende il fuoco"), _
        Global.System.ComponentModel.Category("EcComportamento"), Global.System.ComponentModel.DefaultValue(True)> _
    Public Property SelectTextOnEnter() As Boolean
        Get
            Return Me.mblnSelectTextOnEnter
        End Get
        Set(ByVal value As Boolean)
            Me.mblnSelectTextOnEnter = value
        End Set
    End Property
    <Global.System.ComponentModel.Description("Indica il colore di sfondo di una casella di testo di sola lettura"), _
        Global.System.ComponentModel.Category("EcAspetto")> _
    Public Property ReadOnlyBackColor() As Color
        Get
            Return Me.mReadOnlyBackColor
        End Get
        Set(ByVal value As Color)
            Me.mReadOnlyBackColor = value
            Call Me.SetLocked(Me.ReadOnly)
        End Set
    End Property
    <Global.System.ComponentModel.Description("Indica il colore del testo di una casella di testo di sola lettura"), _
        Global.System.ComponentModel.Category("EcAspetto")> _
    Public Property ReadOnlyForeColor() As Color
        Get
            Return Me.mReadOnlyForeColor
        End Get
        Set(ByVal value As Color)
            Me.mReadOnlyForeColor = value
            Call Me.SetLocked(Me.ReadOnly)
        End Set
    End Property
    ''' <summary>
    ''' The inverse view of ReadOnly, hidden from the designer. In CommandReadOnly mode it stays
    ''' False.
    ''' </summary>
    <Browsable(False)> _
    Public Property [ReadWrite]() As Boolean
        'disabilita la modifica del controllo al valore
        Get
            Return Not Me.txtText.ReadOnly
        End Get
        Set(ByVal value As Boolean)
            If Me.CommandType = eCmdType.ecCmdCommandReadOnly Then value = False
            Call Me.SetLocked(Not value)
        End Set
    End Property

    ''' <summary>
    ''' Set only through ComboInit. Names the column that SelectedValue returns and searches.
    ''' </summary>
    Public ReadOnly Property ValueMember() As String
        'colonna associata alla combo che viene assunta come valore
        Get
            Return Me.mudtCbo.ValueMember
        End Get
    End Property
    ''' <summary>
    ''' Finds the row whose display column equals Text and returns its ValueMember column. Sources
    ''' are tried in order: DatList, DatCombo, then a query run again on the data connection.
    ''' Returns Nothing when no row matches or no source applies.
    ''' </summary>
    <Browsable(False)> _
    Public Property SelectedValue() As Object
        Get
            If Not Me.mudtCbo.DatList Is Nothing Then
                If Me.mudtCbo.ValueMember <> "" Then
                    Dim NextItem(0) As Object
                    For i As Integer = 0 To GetObjValue(Me.mudtCbo.DatList, "Count", Nothing) - 1
                        NextItem(0) = i
                        Dim objItem As Object = GetObjValue(Me.mudtCbo.DatList, "Item", NextItem)

                        ' Here the item's display value passes through SubstCrLf with a space
                        ' before being compared; SelectedIndex compares the raw value.
                        If Me.Text = SubstCrLf(GetObjValue(objItem, Me.mudtCbo.CfgCols(0).Field, Nothing), " ") Then
                            Return GetObjValue(objItem, Me.mudtCbo.ValueMember, Nothing)
                        End If
                    Next
                End If
            ElseIf Not Me.mudtCbo.DatCombo Is Nothing Then
                If Me.mudtCbo.ValueMember <> "" AndAlso Me.mudtCbo.DatCombo.Columns.Contains(Me.mudtCbo.ValueMember) AndAlso _
                    Me.mudtCbo.DatCombo.Columns.Count > 0 Then

                    For Each objRowCbo As System.Data.DataRow In Me.mudtCbo.DatCombo.Rows
                        ' Rows with a DBNull display value are skipped, so they never match.
                        If Not IsDBNull(objRowCbo.Item(Me.mudtCbo.CfgCols(0).Field)) AndAlso Me.Text = objRowCbo.Item(Me.mudtCbo.CfgCols(0).Field) Then
                            Return objRowCbo.Item(Me.mudtCbo.ValueMember)
                        End If
                    Next
                End If
            ElseIf Me.mudtCbo.DatList Is Nothing And Not Me.mudtCbo.ValueMember Is Nothing Then
                Dim rs As Data.Common.DbDataReader
                Dim sTable As String = String.Empty
                Dim strSQL As String = String.Empty

                'IT: se ho a disposizione solo una connessione e ho definito come ValueMember un valore
                'allora restituisco il valore di questo ValueMember per il DisplayMemeber figurante
                'negli elementi della combo
                'Nel caso della connessione Conf a disposizione questa funzionalità non può essere gestita 
                'perchè Valuemember può solo essere impostata programmaticamente e non può essere codificata
                'EN : if I use combo without dataset but with only one connection I return the selectedValue
                'referring the column defined as Valuemember

                If Me.mudtCbo.ConConf Is Nothing AndAlso Not Me.mudtCbo.ConDati Is Nothing AndAlso _
                    Me.mudtCbo.ConDati.State = ConnectionState.Open AndAlso Me.ComboSql.Length > 0 Then

                    ' Data connection alone: ComboSql runs again, and rows are scanned with
                    ' CfgCols(0).Field as the display column until Text matches.
                    rs = Nothing
                    Dim sError As String = String.Empty
                    Dim objRet As Object = Nothing

                    If DaoObj.EcForwardOnly(rs, Me.ComboSql, Me.mudtCbo.ConDati, sError) = eDataErr.daoNormal Then
                        Do While rs.Read
                            If Not IsDBNull(rs(Me.mudtCbo.CfgCols(0).Field)) AndAlso Me.Text = rs(Me.mudtCbo.CfgCols(0).Field) Then
                                objRet = rs(Me.mudtCbo.ValueMember)
                                Exit Do
                            End If
                        Loop
                    End If
                    Call DaoObj.EcObjClose(rs)
                    Return objRet

                ElseIf Not Me.mudtCbo.ConConf Is Nothing AndAlso _
                    Not Me.mudtCbo.ConDati Is Nothing AndAlso _
                    Me.mudtCbo.ConConf.State = ConnectionState.Open AndAlso _
                    Me.mudtCbo.ConDati.State = ConnectionState.Open AndAlso _
                    Me.mudtCbo.Grid.Length > 0 AndAlso _
                    Me.ComboSql.Length > 0 Then

                    ' Both connections open: the display column comes from the GridCols
                    ' configuration for Grid on ConConf, and the data query runs on ConDati.
                    Dim rsCombo As System.Data.Common.DbDataReader = Nothing
                    Dim sError As String = String.Empty
                    Dim objRet As Object = Nothing

                    If DaoObj.EcForwardOnly(rsCombo, Me.ComboSql, Me.mudtCbo.ConDati, sError) = eDataErr.daoNormal Then
                        Dim rsConf As System.Data.Common.DbDataReader = Nothing
                        Dim sError2 As String = String.Empty
                        Dim strCol As String = String.Empty
                        If DaoObj.EcForwardOnly(rsConf, _
                                                "SELECT * FROM GridCols " & _
                                                "WHERE Grid='" & Replace(Me.mudtCbo.Grid, "'", "''") & "' " & _
                                                "ORDER BY [Order]", _
                                                Me.mudtCbo.ConConf, _
                                                sError2) = eDataErr.daoNormal AndAlso rsConf.Read() Then
                            ' Only the first configuration row is read. Without one, nothing is
                            ' looked up.
                            strCol = rsConf("Field")

                            If rsConf("Alias") & "" <> "" Then
                                strCol = rsConf("Alias")
                            End If
                        End If
                        Call DaoObj.EcObjClose(rsConf)
                        ' If no configuration row was read, strCol stays empty, no data row is
                        ' read and the result is Nothing.
                        Do While strCol.Length > 0 AndAlso rsCombo.Read
                            If Not IsDBNull(rsCombo(strCol)) AndAlso Me.Text = rsCombo(strCol) Then
                                objRet = rsCombo(Me.mudtCbo.ValueMember)
                                Exit Do
                            End If
                        Loop
                    End If
                    Call DaoObj.EcObjClose(rsCombo)
                    Return objRet
                End If
            End If
            Return Nothing
        End Get
        Set(ByVal value As Object)
            ' The reverse lookup: the first row whose ValueMember equals value gives its display
            ' column to Text. With list or table sources, a value that matches nothing leaves Text
            ' unchanged; with the query source, Text is blanked.
            If Not Me.mudtCbo.DatList Is Nothing Then
                If Me.mudtCbo.ValueMember <> "" Then
                    Dim NextItem(0) As Object
                    For i As Integer = 0 To GetObjValue(Me.mudtCbo.DatList, "Count", Nothing) - 1
                        NextItem(0) = i
                        Dim objListaErroria As Object = GetObjValue(Me.mudtCbo.DatList, "Item", NextItem)
                        ' Equals takes the type into account: a boxed Integer 5 does not equal a
                        ' boxed Long 5, so the value must have the column's type.
                        If (Not value Is Nothing) AndAlso value.Equals(GetObjValue(objListaErroria, Me.mudtCbo.ValueMember, Nothing)) Then
                            Me.Text = GetObjValue(objListaErroria, Me.mudtCbo.CfgCols(0).Field, Nothing)
                            Exit For
                        End If
                    Next
                End If
            ElseIf Not Me.mudtCbo.DatCombo Is Nothing Then
                If Me.mudtCbo.ValueMember <> "" AndAlso _
                    Me.mudtCbo.DatCombo.Columns.Contains(Me.mudtCbo.ValueMember) AndAlso _
                     Me.mudtCbo.DatCombo.Columns.Count > 0 Then

                    For Each objRowCbo As System.Data.DataRow In Me.mudtCbo.DatCombo.Rows
                        ' The = operator compares Object values with late binding, so, unlike the
                        ' Equals test above, numeric values of different types can match here.
                        If objRowCbo.Item(Me.mudtCbo.ValueMember) = value Then
                            Me.Text = objRowCbo.Item(Me.mudtCbo.CfgCols(0).Field) & ""
                            Exit For
                        End If
                    Next
                End If
            ElseIf Me.mudtCbo.DatList Is Nothing And Not Me.mudtCbo.ValueMember Is Nothing Then
                Dim sSelect As String = String.Empty
                Dim rsConf As Data.Common.DbDataReader = Nothing
                Dim sFrom As String = String.Empty
                Dim rs As Data.Common.DbDataReader = Nothing
                Dim sError As String = ""
                'only one dataProvide
                ' With a data connection alone, as the getter, the display column is the first of
                ' CfgCols; else it is the first GridCols row, whose Alias replaces Field when set.
                If (Me.mudtCbo.ConConf Is Nothing AndAlso Me.mudtCbo.ConDati IsNot Nothing) OrElse DaoObj.EcForwardOnly(rsConf, "SELECT * FROM GridCols " & _
                "WHERE Grid='" & Replace(Me.mudtCbo.Grid, "'", "''") & "' " & _
                "ORDER BY [Order]", Me.mudtCbo.ConConf, sError) = eDataErr.daoNormal Then

                    ' On the data-only path, rsConf stays Nothing, so the block runs without
                    ' reading a configuration row and uses CfgCols(0).Field.
                    If rsConf Is Nothing OrElse rsConf.Read() Then
                        Dim strCol As String = If(rsConf Is Nothing, Me.mudtCbo.CfgCols(0).Field, rsConf("Field").ToString)
                        If rsConf IsNot Nothing AndAlso rsConf("Alias") & "" <> "" Then strCol = rsConf("Alias")
                        'Stesso codice della getObjectValue ma in set
                        If Me.ComboSql IsNot Nothing Then
                            ' The SQL is uppercased and cut at " ORDER BY ", then a filter on
                            ' ValueMember is added. Example: "select Name from T where A=1 order
                            ' by Name", with ValueMember Id, becomes "SELECT NAME FROM T WHERE A=1
                            ' AND Id=" followed by SqlFormatField's rendering of the value.
                            Dim sSql As String = Me.ComboSql.ToUpper()
                            If (sSql.Contains(" ORDER BY ")) Then
                                sFrom = sSql.Remove(sSql.IndexOf(" ORDER BY "))
                            Else
                                sFrom = sSql
                            End If
                        End If

                        'IT : sFrom è l'istruzione di SELECT fornita in uso con il metodo ComboInit
                        'EN : sFrom is the SELECT instruction supplied in use with the ComboInit method
                        If sFrom.Contains("WHERE ") Then
                            sFrom &= " AND " & Me.mudtCbo.ValueMember & "=" & DaoObj.SqlFormatField(value, VariantType.Empty)
                        Else
                            sFrom &= " WHERE " & Me.mudtCbo.ValueMember & "=" & DaoObj.SqlFormatField(value, VariantType.Empty)
                        End If


                        '********************************************************************
                        'Tenere conto che se viene modificato
                        'un dato in tabella centrale porta ad un errore
                        'pertanto è stato aggiunto un controllo di errore
                        'in CheckInput antecedente a salva dati.

                        '********************************************************************

                        sError = ""
                        ' Only the first returned row is used. No row, or a failed query, blanks
                        ' the text.
                        If DaoObj.EcForwardOnly(rs, sFrom, Me.mudtCbo.ConDati, sError) = eDataErr.daoNormal Then
                            If rs.Read Then
                                Me.Text = rs(strCol) & ""
                            Else
                                Me.Text = ""
                            End If
                            Call DaoObj.EcObjClose(rs)
                        Else
                            Me.Text = ""
                        End If

                    End If

                End If
                ' Runs on every path, including the data-only one where rsConf is still Nothing.
                Call DaoObj.EcObjClose(rsConf)
            End If
        End Set
    End Property
    <Browsable(False)> _
    Public Property SelectedIndex() As Integer
        Get
            ' Returns the position of the first item whose display column equals Text, in DatList
            ' or DatCombo. When only ConConf identifies the source, it returns the index
            ' remembered from the last mouse pick; otherwise it returns -1.
            If Not Me.mudtCbo.DatList Is Nothing Then
                Dim NextItem(0) As Object
                For i As Integer = 0 To GetObjValue(Me.mudtCbo.DatList, "Count", Nothing) - 1
                    NextItem(0) = i
                    Dim objItem As Object = GetObjValue(Me.mudtCbo.DatList, "Item", NextItem)

                    If Me.Text = GetObjValue(objItem, Me.mudtCbo.CfgCols(0).Field, Nothing) Then
                        Return i
                    End If
                Next
            ElseIf Not Me.mudtCbo.DatCombo Is Nothing Then
                Dim NextItem(0) As Object
                For i As Integer = 0 To Me.mudtCbo.DatCombo.Rows.Count - 1

                    If Not IsDBNull(Me.mudtCbo.DatCombo.Rows(i).Item(Me.mudtCbo.CfgCols(0).Field)) AndAlso Me.Text = Me.mudtCbo.DatCombo.Rows(i).Item(Me.mudtCbo.CfgCols(0).Field) Then
                        Return i
                    End If
                Next
            ElseIf Not Me.mudtCbo.ConConf Is Nothing Then
                Return mintSelIndex
            End If
            Return -1
        End Get
        Set(ByVal value As Integer)
            ' The setter looks the index up in DatList or in the DatCombo rows and writes that
            ' item's display column to Text. With a query source, it does nothing.
            If Not Me.mudtCbo.DatList Is Nothing Then
                Dim NextItem(0) As Object
                NextItem(0) = value

                Dim Track As Object = GetObjValue(Me.mudtCbo.DatList, "Item", NextItem)
                Me.Text = GetObjValue(Track, Me.mudtCbo.CfgCols(0).Field, Nothing)
            ElseIf Not Me.mudtCbo.DatCombo Is Nothing Then
                Me.Text = Me.mudtCbo.DatCombo.Rows(value).Item(Me.mudtCbo.CfgCols(0).Field) & ""
            End If
        End Set
    End Property
    <Browsable(False)> _
    Public Property DroppedDown() As Boolean
        Get
            ' The list counts as dropped only while the current drop-down exists and is visible.
            If Me.mDropDown IsNot Nothing AndAlso Me.mDropDown.Visible Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            ' Acts only in Combo and ComboList modes. Closing goes through the same steps as a
            ' pick, with mblnLvwFocus cleared first, so no closing time is recorded.
            If Me.CommandType = eCmdType.ecCmdCombo Or Me.CommandType = eCmdType.ecCmdComboList Then
                If value And Not Me.DroppedDown Then
                    Me.OpenDropDown()
                ElseIf Not value And Me.DroppedDown Then
                    Me.mblnLvwFocus = False
                    Me.mDropDown.Close()

                    Me.cmdText.Enabled = True
                    Me.cmdCbo.Enabled = True
                    Me.Enabled = True
                End If
            End If
        End Set
    End Property
    <Global.System.ComponentModel.Description("Determina il comportamento del cursore alla pressione del tasto INVIO"), _
        Global.System.ComponentModel.Category("EcComportamento")> _
    Public Property SubstCR() As eSubstCR
        'determino comportamento del controllo alla pressione del tasto invio
        'su tastiera
        Get
            ' Read only by txtText_KeyPress, on each character typed.
            Return Me.mudtPropr.SubstCR
        End Get
        Set(ByVal value As eSubstCR)
            Me.mudtPropr.SubstCR = value
        End Set
    End Property
    <Global.System.ComponentModel.Description("Indica come allineare il testo in un controllo"), _
        Global.System.ComponentModel.Category("EcAspetto")> _
    Public Property TextAlign() As HorizontalAlignment
        'impostazione allineamento del testo
        Get
            Return Me.txtText.TextAlign
        End Get
        Set(ByVal value As HorizontalAlignment)
            ' The label gets the matching ContentAlignment, and OnPaint uses TextAlign to draw the
            ' ComboList text, hence the repaint.
            Me.txtText.TextAlign = value
            Me.lblText.TextAlign = Me.Textbox2LabelAlign(value)
            Me.Invalidate()
        End Set
    End Property
    <Global.System.ComponentModel.Description("Indica come formattare il testo in un controllo"), _
        Global.System.ComponentModel.Category("EcAspetto")> _
    Public Property TextFormat() As String
        Get
            Return Me.mudtPropr.TextFormat
        End Get
        Set(ByVal value As String)
            ' Both the text box and the label are reformatted at once; the label reformats its own
            ' current text.
            Me.mudtPropr.TextFormat = value
            Me.txtText.Text = Me.SetFormat(Me.txtText.Text)
            Me.lblText.Text = Me.TextForLabel(Me.SetFormat(Me.lblText.Text))
        End Set
    End Property
    <Global.System.ComponentModel.Description("Valore (Double) associato al controllo"), _
        Global.System.ComponentModel.Category("EcAspetto"), Global.System.ComponentModel.DefaultValue(0)> _
    Public Property TextD() As Double
        Get
            ' Returns 0 unless the control is Decimal. Otherwise the text is converted with CDbl
            ' under the current culture.
            If Me.ControlType = eTxtType.ecTxtDecimal Then
                Return CDbl(Me.Text)
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Double)
            If Me.ControlType = eTxtType.ecTxtDecimal Then
                ' Writes only when the value differs from Text read as a Double, and also from
                ' Text rounded to a Single. When Text exceeds the Single range, only the Double
                ' test decides.
                If value <> CDbl(Me.Text) Then

                    'IT : Questo codice non riesce a vedere la differenza fra due valori a 17 cifre
                    '     cosi differenti. Ho visto che un singolo può arrivare fino 3.4028234663852886E+38.
                    If CDbl(Me.Text) > 3.4028234663852886E+38 Then
                        Me.Text = value
                    ElseIf value <> CSng(Me.Text) Then
                        Me.Text = value
                    End If

                End If
            End If
        End Set
    End Property
    <Global.System.ComponentModel.Description("Valore (Long) associato al controllo"), _
        Global.System.ComponentModel.Category("EcAspetto"), Global.System.ComponentModel.DefaultValue(0)> _
    Public Property TextL() As Long
        Get
            ' Returns 0 unless the control is Long. Otherwise the text is converted with CLng.
            If Me.ControlType = eTxtType.ecTxtLong Then
                Return CLng(Me.Text)
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Long)
            If Me.ControlType = eTxtType.ecTxtLong Then
                If value <> CLng(Me.Text) Then
                    Me.Text = value
                    Me.txtText.Text = Me.SetFormat(Me.Text)
                    Me.lblText.Text = Me.TextForLabel(Me.SetFormat(Me.Text))
                End If
            End If
        End Set
    End Property
    <Global.System.ComponentModel.Description("Valore (String) associato al controllo"), _
        Global.System.ComponentModel.Category("EcAspetto"), Global.System.ComponentModel.DefaultValue("")> _
    Public Property TextS() As String
        Get
            ' Reads "" and ignores assignments unless the control is Text, so numeric controls
            ' must use TextL or TextD.
            If Me.ControlType = eTxtType.ecTxtText Then
                Return Me.Text
            Else
                Return ""
            End If
        End Get
        Set(ByVal value As String)
            If Me.ControlType = eTxtType.ecTxtText Then
                Me.Text = value
                Me.txtText.Text = Me.SetFormat(Me.Text)
                Me.lblText.Text = Me.TextForLabel(Me.SetFormat(Me.Text))
            End If
        End Set
    End Property
    <Global.System.ComponentModel.Description("Valore (Object) associato al controllo"), _
        Global.System.ComponentModel.Category("EcAspetto")> _
    Public Overrides Property Text() As String
        Get
            ' Always returns the formatted text box content, so a half-typed numeric entry reads
            ' back in its formatted form.
            Return Me.SetFormat(Me.txtText.Text)
        End Get
        Set(ByVal value As String)
            If IsDBNull(value) Then
                Select Case Me.ControlType
                    Case eTxtType.ecTxtText
                        value = ""
                    Case Else
                        value = "0"
                End Select
            End If

            ' Writing txtText raises txtText_TextChanged when the content changes, which sends its
            ' own set of notifications on top of the three below.
            Me.txtText.Text = Me.SetFormat(value)
            Me.lblText.Text = Me.TextForLabel(Me.SetFormat(value))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("TextL"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("TextS"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("TextD"))
        End Set
    End Property
#End Region
#Region "Proprietà non di riconfigurazione"
    <Browsable(False)> _
    Public Property DisplayValue() As Object
        Get
            Return mobjDisplayValue
        End Get
        Set(ByVal value As Object)
            ' The label is rebuilt at once. Setting Nothing brings back the formatted text.
            mobjDisplayValue = value
            Me.lblText.Text = Me.TextForLabel(Me.SetFormat(Me.txtText.Text))
        End Set
    End Property
    <Browsable(False)> _
    Public Property CustomComboCtrl() As ICustomComboCtrl
        Get
            Return mctlCustomComboCtrl
        End Get
        Set(ByVal value As ICustomComboCtrl)
            ' Used from the next OpenDropDown onwards. Nothing brings back the built-in ListView.
            mctlCustomComboCtrl = value
        End Set
    End Property
    Public Property SelectionStart() As Integer
        Get
            Return Me.txtText.SelectionStart
        End Get
        Set(ByVal value As Integer)
            ' Negative positions are ignored, leaving the caret where it was.
            If value >= 0 Then
                Me.txtText.SelectionStart = value
            End If

        End Set
    End Property
    <Global.System.ComponentModel.Description("Se True, se controllo di tipo combo, se c'è una sola colonna visibile nella dropdown, la larghezza della dropdown segue la larghezza del controllo"), _
        Global.System.ComponentModel.Category("EcComportamento"), Global.System.ComponentModel.DefaultValue(False)> _
    Public Property DropDownWidthAsControlWidth() As Boolean = False
#End Region
    Public Sub ComboInit(ByVal vstrGrid As String, _
                         ByRef conEcCols As Data.OleDb.OleDbConnection, _
                         ByVal vstrSql As String, _
                         ByVal vintShowRows As Short, _
                         ByRef conEcDati As Data.OleDb.OleDbConnection, _
                         ByVal vstrValueMember As String)
        'dichiaro la struttura

        ComboInitPriv(vstrGrid, conEcCols, Nothing, vstrSql, conEcDati, Nothing, Nothing, vintShowRows, vstrValueMember)

    End Sub
    Public Sub ComboInit(ByVal vstrGrid As String, _
                         ByRef conEcCols As Data.OleDb.OleDbConnection, _
                         ByVal vstrSql As String, _
                         Optional ByVal vintShowRows As Short = -1, _
                         Optional ByRef conEcDati As Data.OleDb.OleDbConnection = Nothing)

        ' The OleDb data connection is optional; when omitted, ComboInitPriv also uses the
        ' configuration connection for data.
        ComboInitPriv(vstrGrid, conEcCols, Nothing, vstrSql, conEcDati, Nothing, Nothing, vintShowRows, "")

    End Sub
    Public Sub ComboInit(ByRef raudtCols() As EcCtl.tCols, _
                         ByVal vstrSql As String, _
                         ByRef conEcCombo As Data.OleDb.OleDbConnection, _
                         ByVal vstrValueMember As String)
        ' No grid configuration: the column array gives the layout, and the SQL runs on the single
        ' connection given.
        ComboInitPriv("", Nothing, raudtCols, vstrSql, conEcCombo, Nothing, Nothing, -1, vstrValueMember)

    End Sub
    Public Sub ComboInit(ByRef raudtCols() As EcCtl.tCols, _
                         ByVal vstrSql As String, _
                         ByRef conEcCombo As Data.OleDb.OleDbConnection)

        ComboInitPriv("", Nothing, raudtCols, vstrSql, conEcCombo, Nothing, Nothing, -1, "")

    End Sub
    Public Sub ComboInit(ByVal vstrGrid As String, _
                         ByRef conEcCols As Data.OleDb.OleDbConnection, _
                         ByRef datEcDati As System.Data.DataTable, _
                         ByVal vstrValueMember As String)

        ' Rows come from the DataTable, and the configuration connection only describes the
        ' columns.
        ComboInitPriv(vstrGrid, conEcCols, Nothing, "", Nothing, datEcDati, Nothing, -1, vstrValueMember)
    End Sub

    Public Sub ComboInit(ByVal vstrGrid As String, _
                         ByRef conEcCols As Data.OleDb.OleDbConnection, _
                         ByRef datEcDati As System.Data.DataTable)

        ComboInitPriv(vstrGrid, conEcCols, Nothing, "", Nothing, datEcDati, Nothing, -1, "")

    End Sub

    ''' <summary>
    ''' The DbConnection overloads repeat the OleDb ones for any ADO.NET provider.
    ''' </summary>
    Public Sub ComboInit(ByVal vstrGrid As String, _
                                ByRef conEcCols As Data.Common.DbConnection, _
                                ByVal vstrSql As String, _
                                ByVal vintShowRows As Short, _
                                ByRef conEcDati As Data.Common.DbConnection, _
                                ByVal vstrValueMember As String)
        'dichiaro la struttura


        ComboInitPriv(vstrGrid, conEcCols, Nothing, vstrSql, conEcDati, Nothing, Nothing, vintShowRows, vstrValueMember)
    End Sub
    Public Sub ComboInit(ByVal vstrGrid As String, _
                         ByRef conEcCols As Data.Common.DbConnection, _
                         ByVal vstrSql As String, _
                         Optional ByVal vintShowRows As Short = -1, _
                         Optional ByRef conEcDati As Data.Common.DbConnection = Nothing)

        ComboInitPriv(vstrGrid, conEcCols, Nothing, vstrSql, conEcDati, Nothing, Nothing, vintShowRows, "")

    End Sub
    Public Sub ComboInit(ByRef raudtCols() As EcCtl.tCols, _
                         ByVal vstrSql As String, _
                         ByRef conEcCombo As Data.Common.DbConnection, _
                         ByVal vstrValueMember As String)

        ComboInitPriv("", Nothing, raudtCols, vstrSql, conEcCombo, Nothing, Nothing, -1, vstrValueMember)

    End Sub
    Public Sub ComboInit(ByRef raudtCols() As EcCtl.tCols, _
                         ByVal vstrSql As String, _
                         ByRef conEcCombo As Data.Common.DbConnection)

        ComboInitPriv("", Nothing, raudtCols, vstrSql, conEcCombo, Nothing, Nothing, -1, "")

    End Sub
    Public Sub ComboInit(ByVal vstrGrid As String, _
                         ByRef conEcCols As Data.Common.DbConnection, _
                         ByRef datEcDati As System.Data.DataTable, _
                         ByVal vstrValueMember As String)


        ComboInitPriv(vstrGrid, conEcCols, Nothing, "", Nothing, datEcDati, Nothing, -1, vstrValueMember)

    End Sub


    Public Sub ComboInit(ByVal vstrGrid As String, _
                         ByRef conEcCols As Data.Common.DbConnection, _
                         ByRef datEcDati As System.Data.DataTable)


        ComboInitPriv(vstrGrid, conEcCols, Nothing, "", Nothing, datEcDati, Nothing, -1, "")

    End Sub
    Public Sub ComboInit(ByRef raudtCols() As EcCtl.tCols, _
                         ByRef datEcDati As System.Data.DataTable, _
                         ByVal vstrValueMember As String)
        ' The column array and a DataTable: no connection is involved at all.
        ComboInitPriv("", Nothing, raudtCols, "", Nothing, datEcDati, Nothing, -1, vstrValueMember)

    End Sub
    Public Sub ComboInit(ByRef raudtCols() As EcCtl.tCols, _
                         ByRef datEcDati As System.Data.DataTable)
        ComboInitPriv("", Nothing, raudtCols, "", Nothing, datEcDati, Nothing, -1, "")
    End Sub
    Public Sub ComboInit(ByRef raudtCols() As EcCtl.tCols, _
                         ByRef datList As Object, _
                         ByVal vstrValueMember As String)
        ' An arbitrary list object, read by index through its Count and Item members. Each item's
        ' columns are read by the names in the column array.
        ComboInitPriv("", Nothing, raudtCols, "", Nothing, Nothing, datList, -1, vstrValueMember)

    End Sub
    Public Sub ComboInit(ByRef raudtCols() As EcCtl.tCols, _
                         ByRef datList As Object)
        ComboInitPriv("", Nothing, raudtCols, "", Nothing, Nothing, datList, -1, "")
    End Sub
  
    'IT : Senza il metodo ComboBindClear!! 
    Public Sub ComboAddBound(ByVal rctlBound As Control, _
                           ByVal vstrColumnName As String)

        ' Call this after ComboInit, since ComboInitPriv clears the collection and creates it on
        ' first use; before any ComboInit, Bound is Nothing.
        Dim udtBound As tBound

        udtBound.Ctrl = rctlBound
        udtBound.ColName = vstrColumnName
        Me.mudtCbo.Bound.Add(udtBound)
    End Sub
    Public Sub ComboLostFocus(ByVal vstrSql As String)
        Dim rs As Data.Common.DbDataReader = Nothing
        ' Runs the given SQL on the data connection and copies its first row into the bound
        ' controls by column name. A failed query, or one with no row, blanks them.
        If Me.mudtCbo.Bound.Count > 0 Then
            Dim strErr As String = String.Empty
            Dim Sql As String = vstrSql
            Dim bound As tBound
            ' Each bound entry reads the column named by its ColName, so every name must appear in
            ' the query's result.
            If DaoObj.EcForwardOnly(rs, Sql, Me.mudtCbo.ConDati, strErr) = eDataErr.daoNormal AndAlso rs.Read() Then
                For Each bound In Me.mudtCbo.Bound
                    bound.Ctrl.Text = rs(bound.ColName) & ""
                Next
            Else
                For Each bound In Me.mudtCbo.Bound
                    bound.Ctrl.Text = ""
                Next

            End If
            Call DaoObj.EcObjClose(rs)
        End If

    End Sub

    ''' <summary>
    ''' Turns a string array into a one-column list: each string is wrapped in clsStrItem, so the
    ''' column "Item" can be read by name. All strings are shown without scrolling, up to the
    ''' 100-row cap.
    ''' </summary>
    Public Sub SimpleCombo(ByVal vastrList() As String)
        'IT : Riconfigura il controllo per utilizzare una dropdown
        '     contenente  le righe presenti all'interno di vastrList
        'EN : By using this method you can initialize the dropdown with contents in vastrList

        Dim audtCols(0) As EcCtl.tCols
        audtCols(0).ColType = "T"
        audtCols(0).Field = "Item"
        audtCols(0).Visible = 1

        'La UserControl : uecText non ha la proprietà .ColumnWidth
        Me.DropDownWidthAsControlWidth = True

        'Non posso fortemente tipizzare l'oggetto List(Of clsStrItem) perchè non posso
        'modificare il Public Sub  par: object di Me.ComboInit(...)
        Dim ldntDati As New List(Of clsStrItem)
        ' LBound to UBound covers every element, whatever the array's lower bound.
        For intC As Integer = LBound(vastrList) To UBound(vastrList)
            ldntDati.Add(New clsStrItem(vastrList(intC)))
        Next

        Me.ComboInit(audtCols, ldntDati)
        ' Three strings show three rows; 150 strings are capped at 100 by MaxDropDownItems.
        Me.MaxDropDownItems = UBound(vastrList) + 1
    End Sub

    <Global.System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Private Class clsStrItem
        Private _Item As String
        ''' <summary>
        ''' The only column SimpleCombo configures; its name must stay "Item", because the list is
        ''' read by the name in audtCols(0).Field.
        ''' </summary>
        Public Property Item() As String
            Get
                Return Me._Item
            End Get
            Set(ByVal value As String)
                Me._Item = value
            End Set
        End Property

        Public Sub New(ByVal vstrItem As String)
            Me.Item = vstrItem
        End Sub
    End Class
    ''' <summary>
    ''' Builds a new ToolStripDropDown on each call, hosting either the ListView or the custom
    ''' control. It fills and sizes the list, places it below the control (or above, or shifted
    ''' left, when it would leave the virtual screen), then gives it the focus. The buttons stay
    ''' disabled until a close path enables them again.
    ''' </summary>
    Private Sub OpenDropDown()
        ' Example: if the list closed at time t, a click at t+150 ms is ignored and one at t+250
        ' ms opens it.
        If Now - Me.mdtDropDownClosingTime <= TimeSpan.FromMilliseconds(200) Then Exit Sub 'Stops you from reopening the dropdown as soon as it closes

        Dim iCx As Integer
        Dim iCy As Integer
        Dim lngRow As Integer = -1
        Dim intY As Integer
        Dim intX As Integer

        ' The text box takes the focus first, then DropDown is raised, before any list content is
        ' built.
        Me.txtText.Focus()
        RaiseEvent DropDown(Me, New EventArgs)

        If Me.mctlCustomComboCtrl Is Nothing Then
            Me.mDropDownHost = New ToolStripControlHost(CType(Me.mlvwCombo, System.Windows.Forms.Control))
            ' Mono's host would give the list the drop-down's larger font after the list is sized.
            If EcBase.InstalledOS() = EcBase.eInstalledOS.Unix Then Me.mDropDownHost.Font = Me.mlvwCombo.Font
        Else
            Me.mDropDownHost = New ToolStripControlHost(CType(Me.mctlCustomComboCtrl, System.Windows.Forms.Control))
            Me.mDropDownHost.Padding = System.Windows.Forms.Padding.Empty
            Me.mDropDownHost.Margin = System.Windows.Forms.Padding.Empty
            Me.mDropDownHost.AutoSize = False
            If TypeOf Me.mctlCustomComboCtrl Is UserControl Then
                Me.mDropDownHost.Font = CType(Me.mctlCustomComboCtrl, UserControl).Font
                Me.mDropDownHost.BackColor = CType(Me.mctlCustomComboCtrl, UserControl).BackColor
            End If
        End If
        ' The previous drop-down is disposed, its host taken out first so the reused control lives on.
        If Me.mDropDown IsNot Nothing Then Me.mDropDown.Items.Clear() : Me.mDropDown.Dispose()
        Me.mDropDown = New ToolStripDropDown
        Me.mDropDown.Padding = System.Windows.Forms.Padding.Empty
        Me.mDropDown.Margin = System.Windows.Forms.Padding.Empty
        Me.mDropDown.BackColor = Me.mDropDownHost.BackColor

        Me.mDropDown.Items.Add(Me.mDropDownHost)

        If Me.mctlCustomComboCtrl Is Nothing Then
            ' A new EcCtl per open sets the ListView's columns and rows. intWidth receives the
            ' total column width used below.
            Dim clsEcCtl As New EcCtl
            Dim intWidth As Integer
            'combo
            If Me.DropDownWidthAsControlWidth Then
                clsEcCtl.LVWidth = Me.Width
            End If
            ' The column layout comes from CfgCols when there is no configuration connection,
            ' otherwise from the Grid configuration.
            If Me.mudtCbo.ConConf Is Nothing Then
                intWidth = clsEcCtl.LVSet(Me.mlvwCombo, Me.mudtCbo.CfgCols)

            Else
                intWidth = clsEcCtl.LVSet(Me.mlvwCombo, Me.mudtCbo.Grid, Me.mudtCbo.ConConf)

            End If
            ' No data connection means an in-memory source: DatList when DatCombo is Nothing,
            ' otherwise the DatCombo rows.
            If Me.mudtCbo.ConDati Is Nothing Then

                If Me.mudtCbo.DatCombo Is Nothing Then

                    Dim NextItem(0) As Object
                    For i As Integer = 0 To GetObjValue(Me.mudtCbo.DatList, "Count", Nothing) - 1
                        NextItem(0) = i

                        Dim Track As Object = GetObjValue(Me.mudtCbo.DatList, "Item", NextItem)

                        Call clsEcCtl.LVAddRow(Me.mlvwCombo, Track, "", "x", 0S, "\")

                    Next

                Else
                    ' se ho fornito un datcombo lo ciclo per rimepirla 

                    For Each objrow As System.Data.DataRow In Me.mudtCbo.DatCombo.Rows
                        Call clsEcCtl.LVAddRow(Me.mlvwCombo, objrow, "", "x", 0, "\")
                    Next
                End If

                ' The row to preselect is SelectedIndex when it finds a match. Otherwise it is the
                ' first row whose text starts with the displayed text, found by a prefix search
                ' from row 0.
                lngRow = Me.SelectedIndex
                If lngRow = -1 AndAlso Me.mlvwCombo.Items.Count > 0 _
                    AndAlso (Not IsNothing(Me.mlvwCombo.FindItemWithText(Me.mctlDisplay.Text, False, 0, True))) Then

                    lngRow = Me.mlvwCombo.FindItemWithText(Me.mctlDisplay.Text, False, 0, True).Index

                End If

            Else
                ' With a data connection, the list is loaded from the stored SQL, and the
                ' preselected row comes from a prefix match on the displayed text.
                Call clsEcCtl.LVLoad(Me.mlvwCombo, Me.mudtCbo.Sql, Me.mudtCbo.ConDati, "", "x", 0S, "\")
                If Me.mlvwCombo.Items.Count > 0 _
                AndAlso (Not IsNothing(Me.mlvwCombo.FindItemWithText(Me.mctlDisplay.Text, False, 0, True))) Then

                    lngRow = Me.mlvwCombo.FindItemWithText(Me.mctlDisplay.Text, False, 0, True).Index

                End If
            End If

            ' Height is the number of visible rows times the row height, plus the first row's top,
            ' which includes the header. With 30 items, MaxRows 8, rows 17 px high and a first row
            ' at 25, the height is 8*17+25=161.
            Dim iR As Integer = CInt(EcBase.Min(Me.mlvwCombo.Items.Count, Me.mudtCbo.MaxRows))

            If iR > 0 Then
                Dim rect As Rectangle = Me.mlvwCombo.Items(0).Bounds
                intY = iR * rect.Height + rect.Top
                Me.mlvwCombo.Height = intY
            Else
                ' An empty list still gets a small fixed height, so the drop-down can be shown and
                ' closed.
                Me.mlvwCombo.Height = 19
            End If
            ' When some rows are hidden, the width grows by one scroll bar, so the columns are not
            ' covered.
            If iR < Me.mlvwCombo.Items.Count Then
                Me.mlvwCombo.Width = intWidth + SystemInformation.VerticalScrollBarWidth

            Else
                Me.mlvwCombo.Width = intWidth

            End If
        Else
            ' The custom control receives the current text, value and list before it is shown.
            Me.mctlCustomComboCtrl.SelectedText = Me.Text
            Me.mctlCustomComboCtrl.SelectedValue = Me.SelectedValue
            Me.mctlCustomComboCtrl.SelectionList = Me.mudtCbo.DatList

        End If
        EcBase.CtlCoord(Me, iCx, iCy)
        Dim ctl As Control
        If Me.mctlCustomComboCtrl Is Nothing Then
            ctl = Me.mlvwCombo
        Else
            ctl = Me.mctlCustomComboCtrl
        End If
        Dim intDropHeight As Integer
        ' A positive offset opens the list below the control; a negative one opens it above. At y
        ' 900, with the control 20 px high, the list 160 px and the screen 1050 px, 900+20+160 is
        ' not below 1050, so the list opens 160 px above.
        If iCy + Me.Height + ctl.Height < SystemInformation.VirtualScreen.Height Then
            intDropHeight = Me.Height
        Else
            intDropHeight = -ctl.Height
        End If
        Dim intDropWidth As Integer
        ' At x 1800, with a 200 px list on a 1920 px screen, the offset is 1920-200-1800=-80,
        ' which pulls the list left to stay on screen.
        If iCx + ctl.Width < SystemInformation.VirtualScreen.Width Then
            intDropWidth = 0
        Else
            intDropWidth = SystemInformation.VirtualScreen.Width - ctl.Width - iCx
        End If
        Me.mblnLvwFocus = False

        Me.cmdText.Enabled = False
        Me.cmdCbo.Enabled = False
        Me.mDropDown.Show(Me, intDropWidth, intDropHeight)
        ctl.Focus()
        ' The flag becomes True only once the list is shown and focused. From then on,
        ' mDropDown_Closing treats any close as a cancel.
        Me.mblnLvwFocus = True
        ' Preselects and scrolls to the row that matched the current value, so keyboard navigation
        ' starts there.
        If Me.mctlCustomComboCtrl Is Nothing AndAlso lngRow > -1 Then
            Me.mlvwCombo.Items(lngRow).Selected = True
            Me.mlvwCombo.Items(lngRow).Focused = True
            Me.mlvwCombo.EnsureVisible(lngRow)
        End If
        ctl.Select()

    End Sub

#Region "Metodi privati"
    ''' <summary>
    ''' Returns the label text: DisplayValue when set, otherwise the given text, shortened with
    ''' "..." to fit the available width. When shortened, a tooltip holds the full text. The width
    ''' is the drawn combo area for an editable ComboList with visual styles, otherwise the label's
    ''' client width.
    ''' </summary>
    Private Function TextForLabel(ByVal strText As String) As String

        Dim sRet As String = ""
        Dim sVal As String = ""

        If Not Me.DisplayValue Is Nothing Then
            sVal = Me.DisplayValue.ToString() & ""
        Else
            sVal = strText & ""
        End If
        sRet = sVal

        If sVal.Length > 0 Then

            ' Measuring needs a Graphics from the label, so once the label is disposed the text is
            ' returned unshortened.
            If Not lblText.IsDisposed Then

                Dim graphics As System.Drawing.Graphics
                graphics = lblText.CreateGraphics()

                Dim oSize As SizeF
                Dim intWidth As Integer

                oSize = graphics.MeasureString(sVal, lblText.Font)

                'cop_seleziona_000_40_FIX
                'elimina eccezzione da cop_seleziona_000_40
                If Me.CommandType = eCmdType.ecCmdComboList AndAlso ComboBoxRenderer.IsSupported AndAlso (Not Me.ReadOnly) Then
                    intWidth = Me.DisplayRectangle.Width - Me.cmdCbo.DisplayRectangle.Width 'Anche non abibilitati
                Else
                    intWidth = Me.lblText.ClientSize.Width
                End If

                If oSize.Width > intWidth Then
                    Me.objToolTip.RemoveAll()
                    ' Removes one character per pass until the rest plus "..." fits. For example,
                    ' "Description" goes through "Descriptio...", "Descripti..." and so on. When
                    ' not even one character fits, the loop ends with an empty string.
                    Do
                        'Remove the last character, and add ...
                        sRet = sRet.Substring(0, sRet.Length - 1)
                        oSize = graphics.MeasureString(sRet & "...", lblText.Font)

                        If oSize.Width <= intWidth Then
                            'Se il codice si adatta nella larghezza
                            sRet &= "..."
                            Exit Do
                        End If

                    Loop While sRet.Length > 0

                    If sRet.Length = 0 Then 'Se tutta la stinga è posta a vuoto
                        sRet = ""   'Rimuovo quell'eventuale "..."
                    End If

                    'Inserisco il ToolTip
                    If Me.CommandType = eCmdType.ecCmdComboList AndAlso ComboBoxRenderer.IsSupported AndAlso (Not Me.ReadOnly) Then
                        ' In the rendered ComboList mode the label is hidden, so the tooltip goes
                        ' on the control itself.
                        Me.objToolTip.SetToolTip(Me, sVal)
                    Else
                        Me.objToolTip.SetToolTip(Me.lblText, sVal)
                    End If
                Else
                    Me.objToolTip.RemoveAll()
                End If

            End If

        End If
        Return sRet
    End Function
    ''' <summary>
    ''' The label is always centred vertically; only the horizontal part follows the text box.
    ''' </summary>
    Private Function Textbox2LabelAlign(ByVal eTextboxAlign As System.Windows.Forms.HorizontalAlignment) As System.Drawing.ContentAlignment
        Select Case eTextboxAlign
            Case HorizontalAlignment.Center
                Return ContentAlignment.MiddleCenter
            Case HorizontalAlignment.Left
                Return ContentAlignment.MiddleLeft
            Case HorizontalAlignment.Right
                Return ContentAlignment.MiddleRight
        End Select
    End Function
    Private Sub SelectTxt()
        ' Selects the whole text from position 0, so typing replaces the old value; when
        ' SelectTextOnEnter is off, the caret is left alone.
        If Me.SelectTextOnEnter Then
            Me.txtText.SelectionStart = 0
            Me.txtText.SelectionLength = Len(Me.txtText.Text)
        End If
    End Sub
    ''' <summary>
    ''' Applies the read-only state and its colours; a disabled inner control always gets the system
    ''' control colour. Colours, layout and TabStop are applied on every call, but ReadOnly and
    ''' ReadWrite notifications are raised only when the state really changed.
    ''' </summary>
    Private Sub SetLocked(ByVal vblnStatus As Boolean)
        Dim blnNotify As Boolean = (Me.txtText.ReadOnly <> vblnStatus)
        If blnNotify Then
            Me.txtText.ReadOnly = vblnStatus
        End If
        'lo sfondo del controllo viene impostato in questo modo solo 
        'se risulta attivo, quando disattivo lo facciamo noi al suo interno
        If Me.txtText.Enabled Then
            Me.txtText.BackColor = IIf(vblnStatus, Me.mReadOnlyBackColor, Me.BackColor)
        Else
            Me.txtText.BackColor = System.Drawing.SystemColors.Control
        End If
        If Me.lblText.Enabled Then
            Me.lblText.BackColor = IIf(vblnStatus, Me.mReadOnlyBackColor, Me.BackColor)
        Else
            Me.lblText.BackColor = System.Drawing.SystemColors.Control
        End If

        Me.txtText.ForeColor = IIf(vblnStatus, Me.mReadOnlyForeColor, Me.ForeColor)
        Me.lblText.ForeColor = IIf(vblnStatus, Me.mReadOnlyForeColor, Me.ForeColor)

        Me.SetLayout()
        ' Read-only controls drop out of the tab order, so Tab and the Enter-as-Tab handling pass
        ' over them.
        Me.TabStop = Not vblnStatus
        If blnNotify Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ReadOnly"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ReadWrite"))
        End If
    End Sub
    Private Sub SetType()
        'settaggi per il tipo di dato proposto nel controllo
        'e determina l'incolonnamento per la parte numerica
        Select Case Me.ControlType
            Case eTxtType.ecTxtLong
                Me.txtText.TextAlign = HorizontalAlignment.Right
                Me.lblText.TextAlign = Me.Textbox2LabelAlign(HorizontalAlignment.Right)
                ' Assigning TextFormat through its property also reformats both inner controls;
                ' the two lines after the Select format them again.
                Me.TextFormat = "0"
            Case eTxtType.ecTxtDecimal
                Me.txtText.TextAlign = HorizontalAlignment.Right
                Me.lblText.TextAlign = Me.Textbox2LabelAlign(HorizontalAlignment.Right)
                Me.TextFormat = "0.00"
            Case eTxtType.ecTxtText
                Me.txtText.TextAlign = HorizontalAlignment.Left
                Me.lblText.TextAlign = Me.Textbox2LabelAlign(HorizontalAlignment.Left)
                Me.TextFormat = ""
        End Select
        Me.txtText.Text = Me.SetFormat(Me.txtText.Text)
        Me.lblText.Text = Me.TextForLabel(Me.SetFormat(Me.lblText.Text))
    End Sub
    ''' <summary>
    ''' Numeric types pass through Val_ and then through Format with TextFormat: with "0.00", a
    ''' value of 3 becomes "3.00", using the current culture's separator. Text passes through Format
    ''' only when a format is set; otherwise it is returned as given.
    ''' </summary>
    Private Function SetFormat(ByVal vvntText As Object) As String
        Dim sRet As String = ""
        Select Case Me.ControlType
            Case eTxtType.ecTxtLong, eTxtType.ecTxtDecimal
                If Me.TextFormat <> "" Then
                    sRet = Format(Val_(vvntText), Me.TextFormat)
                Else
                    sRet = Val_(vvntText)
                End If
            Case eTxtType.ecTxtText
                If Me.TextFormat <> "" Then
                    sRet = Format(vvntText, Me.TextFormat)
                Else
                    sRet = vvntText
                End If
        End Select
        Return sRet
    End Function
    Private Sub SetCommand()
        Select Case Me.CommandType
            Case eCmdType.ecCmdCombo
        End Select
    End Sub
    Private Sub SetLayout()
        Dim sPropCalc As eCmdType
        ' The And terms bind before Or. A read-only control falls back to the plain layout unless
        ' it is in PadLock or CommandReadOnly mode, and a disabled control always does, which
        ' hides every button.
        If (Me.ReadOnly) And (Me.CommandType <> eCmdType.ecCmdPadLock) And (Me.CommandType <> eCmdType.ecCmdCommandReadOnly) _
        Or (Not Me.Enabled) Then
            sPropCalc = eCmdType.ecCmdNone
        Else
            sPropCalc = Me.CommandType
        End If
        Dim mSizeCtls As Size
        'slot_mp_cur 001 20 090319
        mSizeCtls.Height = Me.ClientSize.Height - Me.BorderWidth * 2 ' altezza controlli interni
        mSizeCtls.Width = Me.ClientSize.Width - Me.BorderWidth * 2 'larghezza controlli negli

        Select Case sPropCalc
            Case eCmdType.ecCmdCommand
                'controllo contenitore per i pulsanti
                'larghezza assegnata ai controlli diminuisce a causa del pulsante
                'slot_mp_cur 001 20 090319
                If Me.ReadOnly Then
                    Me.mctlDisplay = Me.lblText
                    Me.txtText.Visible = False
                    Me.lblText.Visible = True
                Else
                    Me.mctlDisplay = Me.txtText
                    Me.txtText.Visible = True
                    Me.lblText.Visible = False
                End If
                Me.cmdText.Top = 0 + BorderWidth
                Me.cmdText.Left = Me.Width - BorderWidth - Me.cmdText.Width
                mSizeCtls.Width = mSizeCtls.Width - Me.cmdText.Width
                Me.cmdText.Visible = True
                Me.cmdCbo.Visible = False
            Case eCmdType.ecCmdCombo
                'It : non gestito
                Me.mctlDisplay = Me.txtText
                Me.txtText.Visible = True
                Me.lblText.Visible = False
                Me.cmdCbo.Top = 0 + BorderWidth
                Me.cmdCbo.Left = Me.Width - BorderWidth - Me.cmdCbo.Width
                mSizeCtls.Width = mSizeCtls.Width - Me.cmdCbo.Width
                Me.cmdText.Visible = False
                Me.cmdCbo.Visible = True
            Case eCmdType.ecCmdComboList
                'controllo contenitore per lista combo
                'larghezza assegnata ai controlli diminuisce a causa del pulsante apri list
                Me.cmdCbo.Top = 0 + BorderWidth
                Me.cmdCbo.Left = Me.Width - BorderWidth - Me.cmdCbo.Width
                'aggiornato altezza per riaousto 
                mSizeCtls.Height = Me.cmdCbo.Height
                Me.cmdText.Visible = False
                Me.txtText.Visible = False
                ' With visual styles, OnPaint draws the text and the arrow, so both inner controls
                ' are hidden; lblText stays the display only so its text and font can be read.
                If ComboBoxRenderer.IsSupported Then
                    Me.cmdCbo.Visible = False
                    Me.lblText.Visible = False
                Else
                    Me.cmdCbo.Visible = True
                    Me.lblText.Visible = True
                    mSizeCtls.Width = mSizeCtls.Width - Me.cmdCbo.Width
                End If
                Me.mctlDisplay = Me.lblText

            Case eCmdType.ecCmdPadLock
                If Me.ReadOnly Then
                    Me.mctlDisplay = Me.lblText
                    Me.txtText.Visible = False
                    Me.lblText.Visible = True
                Else
                    Me.mctlDisplay = Me.txtText
                    Me.txtText.Visible = True
                    Me.lblText.Visible = False
                End If
                ' The lock button is centred vertically: with an inner height of 20 and a 16 px
                ' button, it sits 2 px below the border.
                Me.cmdText.Top = 0 + BorderWidth + CInt((mSizeCtls.Height - Me.cmdText.Height) / 2)
                Me.cmdText.Left = Me.Width - BorderWidth - Me.cmdText.Width
                mSizeCtls.Width = mSizeCtls.Width - Me.cmdText.Width
                Me.cmdText.Visible = True
                Me.cmdText.Text = ""
                Me.cmdCbo.Visible = False
                If Me.ReadOnly Then
                    Me.cmdText.Image = My.Resources.LucchettoChiuso
                Else
                    Me.cmdText.Image = My.Resources.LucchettoAperto
                End If
            Case eCmdType.ecCmdCommandReadOnly
                Me.mctlDisplay = Me.lblText
                Me.txtText.Visible = False
                Me.lblText.Visible = True
                Me.cmdText.Top = 0 + BorderWidth + CInt((mSizeCtls.Height - Me.cmdText.Height) / 2)
                Me.cmdText.Left = Me.Width - BorderWidth - Me.cmdText.Width
                mSizeCtls.Width = mSizeCtls.Width - Me.cmdText.Width
                Me.cmdText.Visible = True
                Me.cmdCbo.Visible = False

            Case Else
                'controllo contenitore per controllo normale
                If Me.ReadOnly Then
                    Me.mctlDisplay = Me.lblText
                    Me.txtText.Visible = False
                    Me.lblText.Visible = True
                Else
                    Me.mctlDisplay = Me.txtText
                    Me.txtText.Visible = True
                    Me.lblText.Visible = False
                End If
                Me.cmdText.Visible = False
                Me.cmdCbo.Visible = False
        End Select
        ' Every layout places the display control at the border inset and brings it in front of
        ' the buttons.
        Me.mctlDisplay.Top = 0 + BorderWidth
        Me.mctlDisplay.Left = 0 + BorderWidth
        Me.mctlDisplay.Size = mSizeCtls

        Me.mctlDisplay.BringToFront()
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Stores all the source settings at once: sources passed as Nothing clear any earlier ones, so
    ''' only the latest ComboInit counts. With no data connection given, the configuration
    ''' connection serves for data too. Bound controls are dropped, and MaxRows changes only when a
    ''' row count other than -1 is given.
    ''' </summary>
    Private Sub ComboInitPriv(ByVal vstrGrid As String, _
                          ByRef conEcCols As Data.Common.DbConnection, _
                          ByRef raudtCols() As EcCtl.tCols, _
                          ByVal vstrSql As String, _
                          ByRef conEcDati As Data.Common.DbConnection, _
                          ByRef datEcDati As System.Data.DataTable, _
                          ByRef datList As Object, _
                          ByVal vintShowRows As Short, _
                          ByVal vstrValueMember As String)

        'dichiaro la struttura
        Me.mudtCbo.Grid = vstrGrid
        Me.mudtCbo.ConConf = conEcCols
        Me.mudtCbo.CfgCols = raudtCols
        Me.mudtCbo.ValueMember = vstrValueMember
        Me.ComboSql = vstrSql
        If conEcDati Is Nothing Then
            Me.mudtCbo.ConDati = conEcCols
        Else
            Me.mudtCbo.ConDati = conEcDati
        End If
        Me.mudtCbo.DatCombo = datEcDati
        Me.mudtCbo.DatList = datList

        Call Me.ComboBoundClear()

        If vintShowRows <> -1 Then
            'posso variare il numero di righe da visualizzare
            'senza passare di nuovo dal configuratore
            'se non specificato allora considero quello riportato in conf
            Me.mudtCbo.MaxRows = vintShowRows
        End If

    End Sub
    Private Sub ComboBoundClear()
        ' Creates the collection on first use; later calls empty it, so every ComboInit needs its
        ' ComboAddBound calls repeated.
        If Me.mudtCbo.Bound Is Nothing Then
            Me.mudtCbo.Bound = New Collection
        Else
            Me.mudtCbo.Bound.Clear()
        End If
    End Sub
#End Region
    Private Function ParentContainerCtrl() As Control

        Dim ctlChild As Control = Me.Parent
        If Not ctlChild Is Nothing Then
            Do While Not ctlChild.Parent Is Nothing
                ctlChild = ctlChild.Parent
            Loop

        End If
        Return ctlChild

    End Function

    ''' <summary>
    ''' A width change alters how much text fits, so the label is shortened again from the formatted
    ''' Text.
    ''' </summary>
    Private Sub lblText_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblText.SizeChanged
        Me.lblText.Text = Me.TextForLabel(Me.SetFormat(Me.Text))
    End Sub
End Class
