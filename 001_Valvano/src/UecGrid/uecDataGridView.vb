' Extends DataGridView with painted row-header text, images and tooltips, column-header images,
' automatic editing on click or arrow navigation, drag-and-drop row reordering and external drops,
' and column widths stored in an INI file. A drag runs through shared fields in a fixed order.
' OnMouseDown records the source row and a drag rectangle and sets DraggingSource. OnMouseMove
' starts DoDragDrop once the pointer leaves that rectangle. OnDragOver tracks the hovered row so
' OnCellPainting can draw an insertion line. OnDragDrop raises ExternalDragDrop or RowMoved, and
' resetting DraggingSource restores AllowDrop and the selection mode. The row-header lists are
' read at RowIndex + 1, so entry 0 belongs to the top-left corner cell.
Imports System.ComponentModel

Namespace UecGrid
    Public Class UecDataGridView
        Inherits DataGridView

#Region " Eventi pubblici "

        ''' <summary>
        ''' The grid's own handlers never raise these three events; they are raised only through the
        ''' public OnCommandClick, OnComboClick and OnDropDown relays, which pass on the caller's
        ''' sender unchanged.
        ''' </summary>
        Public Event UecCellCommandClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Public Event UecCellComboClick(ByVal sender As Object, ByVal e As UecComboClickGridEventArgs)
        Public Event UecCellDropDown(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        ''' <summary>
        ''' Raised in OnDragDrop before any row is touched; a handler that sets Cancel leaves the
        ''' rows in their original order.
        ''' </summary>
        Public Event RowMoved(ByVal sender As Object, ByVal e As UecDataGridViewRowMovedEventArgs)
        ''' <summary>
        ''' Raised for Copy drops with the target row index and the dropped data in the first format
        ''' the data object lists.
        ''' </summary>
        Public Event ExternalDragDrop(ByVal sender As Object, ByVal e As UecDataGridViewExternalDropEventArgs)

#End Region

#Region " Proprieta' pubbliche "

        ''' <summary>
        ''' Entry i is drawn in the header of row i - 1 and entry 0 in the corner cell. Rows beyond
        ''' the list's length get no text.
        ''' </summary>
        <Category("EcAspetto"),
        Description("Lista delle stringhe di testo da inserire nella colonna degli header delle righe.")>
        Public Property RowsHeaderColumn As List(Of String)
            Get
                Return mlstRowsHeaderColumn
            End Get
            Set(ByVal value As List(Of String))
                ' Clears and refills the existing list instead of replacing it, so a reference
                ' obtained earlier from the getter stays in use. A Nothing value makes AddRange
                ' throw after the list has already been cleared.
                mlstRowsHeaderColumn.Clear()
                mlstRowsHeaderColumn.AddRange(value)
            End Set
        End Property

        ''' <summary>
        ''' Uses the same RowIndex + 1 indexing as RowsHeaderColumn; Nothing entries are skipped
        ''' when painting, so rows can be left without an image.
        ''' </summary>
        <Category("EcAspetto"),
        Description("Lista delle immagini da inserire nella colonna degli header delle righe.")>
        Public Property RowsHeaderColumnImage As List(Of System.Drawing.Image)
            Get
                Return mlstRowsHeaderColumnImage
            End Get
            Set(ByVal value As List(Of System.Drawing.Image))
                mlstRowsHeaderColumnImage.Clear()
                mlstRowsHeaderColumnImage.AddRange(value)
            End Set
        End Property

        ''' <summary>
        ''' Entries that are Nothing or empty show no tooltip for their row; entry 0 is used when
        ''' the pointer is over the corner cell.
        ''' </summary>
        <Category("EcAspetto"),
        Description("Lista delle tooltip da visualizzare nella colonna degli header delle righe.")>
        Public Property RowsHeaderColumnTip As List(Of String)
            Get
                Return mlstRowsHeaderColumnTip
            End Get
            Set(ByVal value As List(Of String))
                mlstRowsHeaderColumnTip.Clear()
                mlstRowsHeaderColumnTip.AddRange(value)
            End Set
        End Property

        ''' <summary>
        ''' Passed as the display time to ToolTip.Show in OnMouseMove; the DefaultValue attribute
        ''' matches the field's initial 5000.
        ''' </summary>
        <Category("EcAspetto"),
        Description("Durata di visualizzazione delle tooltip (ms) nella colonna degli header delle righe."),
        DefaultValue(5000)>
        Public Property RowsHeaderColumnTipDuration As Integer
            Get
                Return mintRowsHeaderColumnTipDuration
            End Get
            Set(ByVal value As Integer)
                mintRowsHeaderColumnTipDuration = value
            End Set
        End Property

        ''' <summary>
        ''' OnCellPainting maps the vertical part to StringFormat.LineAlignment and the horizontal
        ''' part to Alignment; any value outside the nine named ones, such as NotSet, is centred.
        ''' </summary>
        <Category("EcAspetto"),
        Description("Allineamento delle stringhe di testo da inserire nella colonna degli header delle righe.")>
        Public Property RowsHeaderTextAlign As DataGridViewContentAlignment
            Get
                Return meRowsHeaderTextAlign
            End Get
            Set(ByVal value As DataGridViewContentAlignment)
                meRowsHeaderTextAlign = value
            End Set
        End Property

        ''' <summary>
        ''' Left, right, top and bottom placements are inset by one pixel from the cell edge; any
        ''' other value is centred.
        ''' </summary>
        <Category("EcAspetto"),
        Description("Allineamento delle immagini da inserire nella colonna degli header delle righe.")>
        Public Property RowsHeaderImageAlign As DataGridViewContentAlignment
            Get
                Return meRowsHeaderImageAlign
            End Get
            Set(ByVal value As DataGridViewContentAlignment)
                meRowsHeaderImageAlign = value
            End Set
        End Property

        <Category("EcAspetto"),
        Description("Determina se disegnare le celle customizzate sempre o solo quando sono selezionate.")>
        Public Property PaintOnlySelected() As Boolean
            Get
                Return mblnPaintOnlySelected
            End Get
            Set(ByVal value As Boolean)
                mblnPaintOnlySelected = value
            End Set
        End Property

        ''' <summary>
        ''' When False, SetBeginEdit returns at once, so clicks and the arrow-navigation methods no
        ''' longer move the current cell into edit mode.
        ''' </summary>
        <Category("EcAspetto"),
        Description("Se true, selezionando una cella si entra automaticamente in modalita' di editing.")>
        Public Property AutoEdit() As Boolean
            Get
                Return mblnAutoEdit
            End Get
            Set(ByVal value As Boolean)
                mblnAutoEdit = value
            End Set
        End Property

        <Category("EcAspetto"),
        Description("Se true, la griglia viene ingrigita quando disabilitata")>
        Public Property GrayOnDisable As Boolean
            Get
                Return mblnGrayOnDisable
            End Get
            Set(ByVal value As Boolean)
                mblnGrayOnDisable = value
            End Set
        End Property

        <Category("EcDragDrop"),
        Description("Consente all'utente di spostare le righe all'interno del controllo.")>
        Public Property AllowReorder() As Boolean
            Get
                Return mblnReorderEnabled
            End Get
            Set(ByVal value As Boolean)
                mblnReorderEnabled = value
                ' Enabling reordering also turns on dragging and dropping, because a row must be
                ' both dragged and dropped onto this grid; switching reordering off leaves both
                ' flags as they are.
                If value Then
                    AllowDrop = True
                    AllowDrag = True
                End If
            End Set
        End Property

        <Category("EcDragDrop"),
        Description("Consente all'utente di trascinare dati da questo controllo.")>
        Public Property AllowDrag() As Boolean
            Get
                Return mblnDrag
            End Get
            Set(ByVal value As Boolean)
                ' Checked by OnMouseDown and OnMouseMove before a drag is started; while it is
                ' False, DraggingSource cannot become True.
                mblnDrag = value
            End Set
        End Property

        <Category("EcDragDrop"),
        Description("Consente al controllo di ricevere i dati trascinati.")>
        Public Overrides Property AllowDrop() As Boolean
            Get
                Return MyBase.AllowDrop
            End Get
            Set(ByVal value As Boolean)
                ' While mblnSemaforo is True the assignment comes from outside DraggingSource, so
                ' it is also remembered in mblnPreviousDrop and will be restored when the grid
                ' stops being a drag source.
                MyBase.AllowDrop = value
                If mblnSemaforo Then
                    mblnPreviousDrop = value
                End If
            End Set
        End Property

#End Region

#Region " Proprieta' private "

        ''' <summary>
        ''' Setting this switches the grid in and out of the drag-source state. Setting it to False
        ''' runs on every mouse-up and drop, not only after real drags, so mblnPreviousDrop must
        ''' always mirror the AllowDrop value chosen from outside.
        ''' </summary>
        Private Property DraggingSource() As Boolean
            Get
                Return mblnSource
            End Get
            Set(ByVal value As Boolean)
                mblnSource = value
                ' Without AllowDrag the grid can never be a source, and the flag is forced back to
                ' False without restoring anything.
                If Not Me.AllowDrag Then
                    mblnSource = False
                ElseIf Not Me.AllowReorder And value Then
                    mblnPreviousDrop = AllowDrop
                    ' Clearing mblnSemaforo stops the AllowDrop setter from overwriting the
                    ' just-saved value with False.
                    mblnSemaforo = False
                    AllowDrop = False
                    mblnSemaforo = True
                ElseIf Not value And AllowDrag Then
                    ' Ends a drag, or a plain click: restores dropping and undoes the
                    ' FullRowSelect mode set in OnMouseDown.
                    AllowDrop = mblnPreviousDrop
                    ' The first selected row is remembered and selected again after the mode
                    ' change, so the row the user pressed keeps its selection across the mode
                    ' switch.
                    Dim selIdx As Integer = -1
                    If Me.SelectedRows.Count > 0 Then
                        selIdx = Me.SelectedRows(0).Index
                    End If
                    MyBase.SelectionMode = mdsmPreviousSelectionMode
                    If selIdx <> -1 Then
                        Me.Rows(selIdx).Selected = True
                    End If
                End If
            End Set
        End Property

#End Region

#Region " Metodi ed eventi privati "

        ''' <summary>
        ''' Set by checkImg and read by calcolaPosizione and OnCellPainting, so checkImg must run
        ''' before either of them uses it for a cell.
        ''' </summary>
        Private currImage As Image
        Private dgrRowSelected As DataGridViewRow = Nothing
        ''' <summary>
        ''' An area of SystemInformation.DragSize centred on the mouse-down point; Empty means no
        ''' drag is armed. With a 4x4 drag size and a press at (100, 50), the rectangle starts at
        ''' (98, 48), and a drag begins only once the pointer leaves it.
        ''' </summary>
        Private mrctDragDropRectangle As Rectangle = New Rectangle()
        ''' <summary>
        ''' The row pressed in OnMouseDown; it is also the row handed to DoDragDrop.
        ''' </summary>
        Private mintDragDropSourceIndex As Integer
        ''' <summary>
        ''' Row under the drop point, or Rows.Count when the drop lands on empty space below the
        ''' last row.
        ''' </summary>
        Private mintDragDropTargetIndex As Integer
        ''' <summary>
        ''' Row currently hovered during a drag, used to place the insertion line; -1 means no line
        ''' is drawn.
        ''' </summary>
        Private mintDragDropCurrentIndex As Integer = -1
        Private mblnPaintOnlySelected As Boolean = False
        Private mblnReorderEnabled As Boolean = False
        Private mblnSource As Boolean = False
        ''' <summary>
        ''' Set when a drag leaves the grid and cleared by DragOver, mouse-up and drop.
        ''' QueryContinueDrag uses it to end the source state when the drop lands elsewhere and this
        ''' grid's OnDragDrop will not run.
        ''' </summary>
        Private mblnExit As Boolean = False
        Private mblnClear As Boolean = False
        ''' <summary>
        ''' The AllowDrop value to restore when the grid stops being a drag source.
        ''' </summary>
        Private mblnPreviousDrop As Boolean = False
        Private mblnDrag As Boolean = False
        ''' <summary>
        ''' True except during DraggingSource's own temporary change of AllowDrop.
        ''' </summary>
        Private mblnSemaforo As Boolean = True
        ''' <summary>
        ''' The selection mode to return to after a drag. It is updated by the shadowed
        ''' SelectionMode setter and by OnMouseDown.
        ''' </summary>
        Private mdsmPreviousSelectionMode As DataGridViewSelectionMode = DataGridViewSelectionMode.RowHeaderSelect
        Private mlstRowsHeaderColumn As New List(Of String)()
        Private mlstRowsHeaderColumnImage As New List(Of Image)()
        Private mlstRowsHeaderColumnTip As New List(Of String)()
        Private mintRowsHeaderColumnTipDuration As Integer = 5000
        Private mblnAutoEdit As Boolean = True
        Private meRowsHeaderTextAlign As DataGridViewContentAlignment = DataGridViewContentAlignment.MiddleCenter
        Private meRowsHeaderImageAlign As DataGridViewContentAlignment = DataGridViewContentAlignment.MiddleCenter
        ''' <summary>
        ''' Shown and hidden relative to Parent, so its position is computed in the parent's
        ''' coordinates.
        ''' </summary>
        Private mtipRowHeader As New ToolTip()
        Private mblnTipRowHeaderShown As Boolean = False
        ''' <summary>
        ''' Row whose tooltip is showing, so the tip is shown again only when the pointer moves to a
        ''' different row.
        ''' </summary>
        Private mintTipRowHeaderRow As Integer = -1

#Region " Size griglia in funzione di INI "

        Private mstrIniName As String = String.Empty
        Private mstrIniSection As String = String.Empty
        Private mblnSaveColumnsWidth As Boolean = False
        ''' <summary>
        ''' Stays True until InitGridDataFromINI runs with a file and section set. Until then
        ''' OnColumnWidthChanged saves nothing, so applying the stored widths does not write them
        ''' straight back.
        ''' </summary>
        Private mblnInitializingColWidth As Boolean = True
        Private mblnGrayOnDisable As Boolean = True

        ''' <summary>
        ''' File INI su cui salvare i dati della griglia. Se viene specificato 
        ''' il nome del file senza percorso, vengono utilizzati i meccanismi delle 
        ''' funzioni IniGet e IniSet per desumerlo
        ''' </summary>
        <Category("EcComportamento"),
        Description("File INI su cui salvare i dati della griglia. Se viene specificato il nome del file senza percorso, vengono utilizzati i meccanismi delle funzioni IniGet e IniSet per desumerlo")>
        Public Property IniName() As String
            Get
                Return mstrIniName
            End Get
            Set(ByVal value As String)
                mstrIniName = value
            End Set
        End Property

        ''' <summary>
        ''' Nome della sezione del file INI su cui salvare i dati della griglia
        ''' </summary>
        <Category("EcComportamento"),
        Description("Nome della sezione del file INI su cui salvare i dati della griglia.")>
        Public Property IniSection() As String
            Get
                Return mstrIniSection
            End Get
            Set(ByVal value As String)
                mstrIniSection = value
            End Set
        End Property

        ''' <summary>
        ''' Indica se memorizzare o meno le larghezze delle colonne della griglia 
        ''' su file INI
        ''' </summary>
        <Category("EcComportamento"),
        Description("Indica se memorizzare o meno le larghezze delle colonne della griglia su file INI.")>
        Public Property SaveColumnsWidth() As Boolean
            Get
                Return mblnSaveColumnsWidth
            End Get
            Set(ByVal value As Boolean)
                ' Saving also needs IniName and IniSection to be non-empty and InitGridDataFromINI
                ' to have run first.
                mblnSaveColumnsWidth = value
            End Set
        End Property

#End Region

#End Region

#Region " Gestione selectionMode "

        ''' <summary>
        ''' Shadows the base property so that each mode chosen from outside is also saved in
        ''' mdsmPreviousSelectionMode. Internal code switches MyBase.SelectionMode directly so the
        ''' saved mode survives a drag. Callers holding a plain DataGridView reference bypass this
        ''' setter.
        ''' </summary>
        Public Shadows Property SelectionMode() As System.Windows.Forms.DataGridViewSelectionMode
            Get
                Return MyBase.SelectionMode
            End Get
            Set(ByVal value As System.Windows.Forms.DataGridViewSelectionMode)
                MyBase.SelectionMode = value
                mdsmPreviousSelectionMode = value
            End Set
        End Property

#End Region

#Region " Gestione ENTER CELLA TESTO PER RICALCOLO "

        ''' <summary>
        ''' Header cells (negative indexes) are skipped; only UecTextDataGridViewCell cells are told
        ''' through PerformLeave that they are being left.
        ''' </summary>
        Private Sub UecDataGridView_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Me.CellLeave
            If ((e.RowIndex >= 0) AndAlso (e.ColumnIndex >= 0)) AndAlso (TypeOf Me(e.ColumnIndex, e.RowIndex) Is UecTextDataGridViewCell) Then
                CType(Me(e.ColumnIndex, e.RowIndex), UecTextDataGridViewCell).PerformLeave()
            End If
        End Sub

#End Region

#Region " Gestione selezione su click e modo edit "

        Private Sub UecDataGridView_QueryContinueDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.QueryContinueDragEventArgs) Handles Me.QueryContinueDrag
            ' Escape is turned into a Cancel so the Cancel branch below resets the drag state in
            ' the same call.
            If (e.EscapePressed) Then
                e.Action = DragAction.Cancel
            End If
            Select Case e.Action
                Case DragAction.Drop
                    ' The pointer left the grid before the drop, so the drop goes to another
                    ' target and the source state must end here.
                    If mblnExit Then
                        mblnExit = False
                        DraggingSource = False
                    End If
                    ' Without reordering, this grid cannot receive its own drop, so OnDragDrop
                    ' will not reset the state and it is reset here.
                    If Not Me.AllowReorder And DraggingSource Then
                        DraggingSource = False
                    End If
                Case DragAction.Cancel
                    ' Clearing the hover index removes the insertion line the next time the grid
                    ' repaints.
                    mintDragDropCurrentIndex = -1
                    DraggingSource = False
                    mblnExit = False
            End Select
        End Sub

        Private Sub UecDataGridView_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Me.CellClick
            ' Clicks on data cells start editing, and combo-list text cells also open their
            ' drop-down at once. Clicks on a column header (row -1) or a row header (column -1)
            ' commit any edit in progress. A click on the corner cell does nothing.
            If (e.ColumnIndex >= 0) AndAlso (e.RowIndex >= 0) Then
                'gestione della pressione nelle colonne testo combo list
                If (TypeOf Me(e.ColumnIndex, e.RowIndex) Is UecTextDataGridViewCell) AndAlso (CType(Me(e.ColumnIndex, e.RowIndex), UecTextDataGridViewCell).CommandType = uecText.eCmdType.ecCmdComboList) Then
                    Me.SetBeginEdit(e.RowIndex, e.ColumnIndex, True)
                Else
                    Me.SetBeginEdit(e.RowIndex, e.ColumnIndex, False)
                End If
            Else
                If (e.RowIndex = -1) AndAlso (e.ColumnIndex >= 0) Then
                    If (Me.IsCurrentCellInEditMode) Then
                        Me.EndEdit()
                    End If
                ElseIf (e.ColumnIndex = -1) AndAlso (e.RowIndex >= 0) Then
                    If (Me.IsCurrentCellInEditMode) Then
                        Me.EndEdit()
                    End If
                End If
            End If
        End Sub

        Public Overrides Function GetClipboardContent() As DataObject
            ' While a cell is being edited, only that cell's text is copied instead of the
            ' selected block. The edit is committed first so the copied value is the one typed. An
            ' empty or Nothing value yields a DataObject with no text.
            If (Me.IsCurrentCellInEditMode) Then
                Me.CommitEdit(0)
                Dim oDataObj As DataObject = New DataObject()
                If (Not Me.CurrentCell Is Nothing) AndAlso (Not Me.CurrentCell.Value Is Nothing) AndAlso (Me.CurrentCell.Value.ToString().Length > 0) Then
                    oDataObj.SetText(Me.CurrentCell.Value.ToString())
                End If
                Return oDataObj
            Else
                Return MyBase.GetClipboardContent()
            End If
        End Function

#End Region

#Region " Gestione selectionChanged"

        Protected Overrides Sub OnSelectionChanged(ByVal e As System.EventArgs)
            MyBase.OnSelectionChanged(e)
        End Sub

        ''' <summary>
        ''' Evento che scaturisce quando si modifica la larghezza di una o piu' 
        ''' colonne della griglia. Implementato per salvare le larghezze 
        ''' delle colonne su file INI
        ''' </summary>
        Protected Overrides Sub OnColumnWidthChanged(ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs)
            ' Joins every column width in collection order with "|": widths 80, 120 and 60 give
            ' "80|120|60", with no separator after the column whose Index is Count - 1. The string
            ' is stored under the grid's Name plus "_ColsWidth", the same key InitGridDataFromINI
            ' reads.
            If SaveColumnsWidth AndAlso (IniName.Length > 0) AndAlso (IniSection.Length > 0) AndAlso (mblnInitializingColWidth = False) Then
                Dim col As DataGridViewColumn
                Dim widthList As String = ""
                For Each col In MyBase.Columns
                    widthList = widthList & col.Width.ToString
                    If col.Index < Me.Columns.Count - 1 Then
                        widthList = widthList & "|"
                    End If
                Next
                ' The string is empty only when the grid has no columns, and then nothing is
                ' written.
                If widthList.Length > 0 Then
                    EcSystem.IniSet(IniName, IniSection, Me.Name & "_ColsWidth", widthList)
                End If
            End If
            MyBase.OnColumnWidthChanged(e)
        End Sub

#End Region

#Region " Gestione disegno"

        ''' <summary>
        ''' Paints in three layers: an image on column headers of UecDataGridViewColumn columns,
        ''' text and images in the row-header column, and the insertion line during a drag. The pen
        ''' and string format are created on every call and released in Finally.
        ''' </summary>
        Protected Overrides Sub OnCellPainting(ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs)
            'crea una penna per disegnare il bordo del rettangolo
            'gestione delle immagini nelle cella testatata
            Dim oPen As New Pen(Color.Black, 3)
            Dim oStringFormat As New StringFormat()
            Try
                ' AndAlso keeps checkImg from running for data cells. When it returns True it has
                ' also loaded currImage for the next lines.
                If (e.RowIndex = -1) AndAlso checkImg(e.ColumnIndex) Then
                    e.PaintBackground(e.ClipBounds, False)
                    Dim p As Point = e.CellBounds.Location
                    ' Example: a 100-pixel-wide header with a centred 16-pixel image gets an X
                    ' offset of 42 from the cell's left edge.
                    p.X += calcolaPosizione(e.ColumnIndex, e.CellBounds.Width)
                    ' Y is computed from the cell height alone: a 30-pixel header and a 16-pixel
                    ' image give Y = 7.
                    p.Y = CInt(e.CellBounds.Height / 2 - Me.currImage.Height / 2)
                    e.Graphics.DrawImage(currImage, p)
                    ' Content is painted after the image so the header text lies on top of it;
                    ' Handled stops the default painting.
                    e.PaintContent(e.ClipBounds)
                    e.Handled = True
                Else
                    MyBase.OnCellPainting(e)
                End If

                'Disegno colonna testi Auxiliary
                If ((Not mlstRowsHeaderColumn Is Nothing) AndAlso (mlstRowsHeaderColumn.Count > 0) And e.ColumnIndex = -1) Or ((Not mlstRowsHeaderColumnImage Is Nothing) AndAlso (mlstRowsHeaderColumnImage.Count > 0) And e.ColumnIndex = -1) Then
                    e.PaintBackground(e.ClipBounds, False)
                    ' Example: a 4-entry list covers the corner cell and rows 0 to 2. Row 3 fails
                    ' the bound check, and unless an image is drawn, Handled stays False and the
                    ' default header painting is used.
                    If ((Not mlstRowsHeaderColumn Is Nothing) AndAlso (mlstRowsHeaderColumn.Count > 0) And e.ColumnIndex = -1) AndAlso ((e.RowIndex + 1) < mlstRowsHeaderColumn.Count) Then
                        'Reset Aligment Flag
                        Select Case Me.RowsHeaderTextAlign
                            Case DataGridViewContentAlignment.TopLeft
                                oStringFormat.LineAlignment = StringAlignment.Near
                                oStringFormat.Alignment = StringAlignment.Near
                            Case DataGridViewContentAlignment.TopCenter
                                oStringFormat.LineAlignment = StringAlignment.Near
                                oStringFormat.Alignment = StringAlignment.Center
                            Case DataGridViewContentAlignment.TopRight
                                oStringFormat.LineAlignment = StringAlignment.Near
                                oStringFormat.Alignment = StringAlignment.Far
                            Case DataGridViewContentAlignment.MiddleLeft
                                oStringFormat.LineAlignment = StringAlignment.Center
                                oStringFormat.Alignment = StringAlignment.Near
                            Case DataGridViewContentAlignment.MiddleCenter
                                oStringFormat.LineAlignment = StringAlignment.Center
                                oStringFormat.Alignment = StringAlignment.Center
                            Case DataGridViewContentAlignment.MiddleRight
                                oStringFormat.LineAlignment = StringAlignment.Center
                                oStringFormat.Alignment = StringAlignment.Far
                            Case DataGridViewContentAlignment.BottomLeft
                                oStringFormat.LineAlignment = StringAlignment.Far
                                oStringFormat.Alignment = StringAlignment.Near
                            Case DataGridViewContentAlignment.BottomCenter
                                oStringFormat.LineAlignment = StringAlignment.Far
                                oStringFormat.Alignment = StringAlignment.Center
                            Case DataGridViewContentAlignment.BottomRight
                                oStringFormat.LineAlignment = StringAlignment.Far
                                oStringFormat.Alignment = StringAlignment.Far
                            Case Else
                                oStringFormat.LineAlignment = StringAlignment.Center
                                oStringFormat.Alignment = StringAlignment.Center
                        End Select
                        ' The text uses the grid's font in black, inside the cell shrunk by one
                        ' pixel at the top and the bottom.
                        e.Graphics.DrawString(mlstRowsHeaderColumn(e.RowIndex + 1), Me.Font, Brushes.Black, New Rectangle(e.CellBounds.X, e.CellBounds.Y + 1, e.CellBounds.Width, e.CellBounds.Height - 2), oStringFormat)
                        e.Handled = True
                    End If

                    'Disegna dito
                    If (Not mlstRowsHeaderColumnImage Is Nothing) AndAlso (mlstRowsHeaderColumnImage.Count > 0) And e.ColumnIndex = -1 AndAlso e.RowIndex + 1 < mlstRowsHeaderColumnImage.Count AndAlso Not mlstRowsHeaderColumnImage(e.RowIndex + 1) Is Nothing Then
                        ' Example for MiddleCenter: a cell at X 0, Y 40, 40 pixels wide and 22
                        ' high, with a 16x16 image, gives X = 12 and Y = 43. Right and bottom
                        ' placements subtract one more pixel so the image stays inside the edge.
                        Dim _startX As Integer
                        Dim _StartY As Integer
                        Select Case Me.RowsHeaderImageAlign
                            Case DataGridViewContentAlignment.TopLeft
                                _startX = e.CellBounds.X + 1
                                _StartY = e.CellBounds.Y + 1
                            Case DataGridViewContentAlignment.TopCenter
                                _startX = CInt(e.CellBounds.X + (e.CellBounds.Width - mlstRowsHeaderColumnImage(e.RowIndex + 1).Width) / 2)
                                _StartY = e.CellBounds.Y + 1
                            Case DataGridViewContentAlignment.TopRight
                                _startX = CInt(e.CellBounds.X + (e.CellBounds.Width - mlstRowsHeaderColumnImage(e.RowIndex + 1).Width) - 1)
                                _StartY = e.CellBounds.Y + 1
                            Case DataGridViewContentAlignment.MiddleLeft
                                _startX = e.CellBounds.X + 1
                                _StartY = CInt(e.CellBounds.Y + (e.CellBounds.Height - mlstRowsHeaderColumnImage(e.RowIndex + 1).Height) / 2)
                            Case DataGridViewContentAlignment.MiddleCenter
                                _startX = CInt(e.CellBounds.X + (e.CellBounds.Width - mlstRowsHeaderColumnImage(e.RowIndex + 1).Width) / 2)
                                _StartY = CInt(e.CellBounds.Y + (e.CellBounds.Height - mlstRowsHeaderColumnImage(e.RowIndex + 1).Height) / 2)
                            Case DataGridViewContentAlignment.MiddleRight
                                _startX = CInt(e.CellBounds.X + (e.CellBounds.Width - mlstRowsHeaderColumnImage(e.RowIndex + 1).Width) - 1)
                                _StartY = CInt(e.CellBounds.Y + (e.CellBounds.Height - mlstRowsHeaderColumnImage(e.RowIndex + 1).Height) / 2)
                            Case DataGridViewContentAlignment.BottomLeft
                                _startX = e.CellBounds.X + 1
                                _StartY = CInt(e.CellBounds.Y + (e.CellBounds.Height - mlstRowsHeaderColumnImage(e.RowIndex + 1).Height) - 1)
                            Case DataGridViewContentAlignment.BottomCenter
                                _startX = CInt(e.CellBounds.X + (e.CellBounds.Width - mlstRowsHeaderColumnImage(e.RowIndex + 1).Width) / 2)
                                _StartY = CInt(e.CellBounds.Y + (e.CellBounds.Height - mlstRowsHeaderColumnImage(e.RowIndex + 1).Height) - 1)
                            Case DataGridViewContentAlignment.BottomRight
                                _startX = CInt(e.CellBounds.X + (e.CellBounds.Width - mlstRowsHeaderColumnImage(e.RowIndex + 1).Width) - 1)
                                _StartY = CInt(e.CellBounds.Y + (e.CellBounds.Height - mlstRowsHeaderColumnImage(e.RowIndex + 1).Height) - 1)
                            Case Else
                                _startX = CInt(e.CellBounds.X + (e.CellBounds.Width - mlstRowsHeaderColumnImage(e.RowIndex + 1).Width) / 2)
                                _StartY = CInt(e.CellBounds.Y + (e.CellBounds.Height - mlstRowsHeaderColumnImage(e.RowIndex + 1).Height) / 2)
                        End Select
                        ' The image is drawn after the text, so where they overlap the image
                        ' covers it.
                        e.Graphics.DrawImage(mlstRowsHeaderColumnImage(e.RowIndex + 1), _startX, _StartY)
                        e.Handled = True
                    End If
                End If

                ' During a reorder, no line is drawn when hovering the source row or the row just
                ' below it, because a drop there would leave the order unchanged. Example: with
                ' source 2, hovering row 2 or 3 shows nothing and hovering row 5 shows a line. For
                ' drops from outside, a line is drawn wherever AllowDrop is on.
                If (
                    ((DraggingSource And Me.AllowReorder And Not (mintDragDropCurrentIndex = mintDragDropSourceIndex + 1)) Or (Me.AllowDrop And Not DraggingSource)) And (mintDragDropCurrentIndex >= 0) And
                    ((Me.AllowReorder And DraggingSource And Not (e.RowIndex = mintDragDropSourceIndex)) Or (Me.AllowDrop And Not DraggingSource))
                ) Then
                    ' Drawn on every cell of the hovered row, along its top edge, in a 3-pixel
                    ' black pen. A hover index equal to RowCount means the empty space below the
                    ' rows, and the line then goes under the last row.
                    If (e.RowIndex = mintDragDropCurrentIndex And mintDragDropCurrentIndex < Me.RowCount) Then
                        e.Graphics.DrawLine(oPen, e.CellBounds.Left, e.CellBounds.Top - 1, e.CellBounds.Right, e.CellBounds.Top - 1)
                    ElseIf (mintDragDropCurrentIndex = Me.RowCount And e.RowIndex = Me.Rows.Count - 1) Then
                        e.Graphics.DrawLine(oPen, e.CellBounds.Left, e.CellBounds.Bottom, e.CellBounds.Right, e.CellBounds.Bottom)
                    End If
                End If
            Catch ex As Exception

            Finally
                oPen.Dispose()
                oStringFormat.Dispose()
            End Try
        End Sub

#End Region

#Region " Gestione Drag and Drop "

        Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
            ' A drag can start only on a data row, and only from its row header or when the whole
            ' grid is in FullRowSelect mode.
            Dim bCanDrag As Boolean = AllowDrag And (MyBase.HitTest(e.X, e.Y).RowIndex >= 0)
            If bCanDrag Then
                If bCanDrag Then
                    If (MyBase.HitTest(e.X, e.Y).ColumnIndex = -1 Or SelectionMode = DataGridViewSelectionMode.FullRowSelect) Then
                        Dim oSize As New Drawing.Size
                        oSize = SystemInformation.DragSize ' Retrieve the size of a drag rectangle based on the system setting
                        ' Example: with a 4x4 drag size and a press at (100, 50), the armed
                        ' rectangle starts at (98, 48).
                        mrctDragDropRectangle = New Rectangle(New Point(CInt(e.X - (oSize.Width / 2)), CInt(e.Y - (oSize.Height / 2))), oSize)
                        ' Set the current index which contains the data to be dragged.
                        mintDragDropSourceIndex = MyBase.HitTest(e.X, e.Y).RowIndex
                        ' The switch to FullRowSelect goes through MyBase so the shadowed setter
                        ' does not overwrite the mode saved on the previous line; DraggingSource =
                        ' False later restores it.
                        DraggingSource = True
                        mblnExit = False
                        mdsmPreviousSelectionMode = SelectionMode
                        MyBase.SelectionMode = DataGridViewSelectionMode.FullRowSelect
                        Me.Rows(MyBase.HitTest(e.X, e.Y).RowIndex).Selected = True
                    Else
                        ' An Empty rectangle keeps OnMouseMove from starting a drag for this
                        ' press.
                        mrctDragDropRectangle = Rectangle.Empty 'setto empty la  rectangle object
                    End If
                End If
            Else
                mrctDragDropRectangle = Rectangle.Empty 'setta il rectangle object to empty
            End If

            ' The base handler runs last, so normal click selection and the CellClick editing
            ' still happen after the drag state is set.
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
            ' Ends the source state on every mouse-up, including plain clicks that armed a drag
            ' but never moved far enough to start one.
            If (AllowDrag Or AllowDrop) Then
                DraggingSource = False
                mblnExit = False
            End If
            MyBase.OnMouseUp(e)
        End Sub

        Protected Overrides Sub OnDragLeave(ByVal e As System.EventArgs)
            ' Tells QueryContinueDrag that a drop would now land outside this grid.
            mblnExit = True
            mintDragDropCurrentIndex = -1 ' Reset the current index because no drop is possible outside of the control
            ' Repaints so the insertion line disappears.
            Me.Invalidate()
            MyBase.OnDragLeave(e)
        End Sub

        ''' <summary>
        ''' Gestione Tooltip nella colonna delle header rows
        ''' </summary>
        Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
            ' DoDragDrop is modal, so the QueryContinueDrag, DragOver and DragDrop handlers run
            ' before it returns. The row object itself is the drag data that OnDragDrop reads back
            ' by type.
            If AllowDrag And ((e.Button And MouseButtons.Left) = MouseButtons.Left) And Not (mrctDragDropRectangle = Rectangle.Empty) And Not mrctDragDropRectangle.Contains(e.X, e.Y) Then
                Me.DoDragDrop(Me.Rows(mintDragDropSourceIndex), DragDropEffects.All)
            Else
                Dim objHitInfo As DataGridView.HitTestInfo = HitTest(e.X, e.Y)
                ' Stiamo attraverso la colonna delle header rows
                If objHitInfo.ColumnIndex = -1 Then
                    ' A tooltip is shown again only when the hovered header row changes and that
                    ' row's entry is non-empty. Its position is converted to parent coordinates: a
                    ' grid at Left 10, Top 20 with the pointer at (5, 40) puts the tip at (17,
                    ' 62).
                    If (mblnTipRowHeaderShown = False Or mintTipRowHeaderRow <> objHitInfo.RowIndex) AndAlso (Not Me.Parent Is Nothing) AndAlso (objHitInfo.RowIndex + 1 < mlstRowsHeaderColumnTip.Count) AndAlso (Not mlstRowsHeaderColumnTip(objHitInfo.RowIndex + 1) Is Nothing) AndAlso (mlstRowsHeaderColumnTip(objHitInfo.RowIndex + 1).Length > 0) Then
                        ' Cambiato indice riga, visualizza il tooltip
                        mtipRowHeader.Hide(Me.Parent)
                        mtipRowHeader.Show(mlstRowsHeaderColumnTip(objHitInfo.RowIndex + 1), Me.Parent, New Point(Me.Left + e.X + 2, Me.Top + e.Y + 2), mintRowsHeaderColumnTipDuration)
                        mintTipRowHeaderRow = objHitInfo.RowIndex
                        mblnTipRowHeaderShown = True
                    ElseIf (mblnTipRowHeaderShown AndAlso (mintTipRowHeaderRow <> objHitInfo.RowIndex) AndAlso (Not Me.Parent Is Nothing)) Then
                        mtipRowHeader.Hide(Me.Parent)
                        mblnTipRowHeaderShown = False
                    End If
                ElseIf (mblnTipRowHeaderShown AndAlso (Not Me.Parent Is Nothing)) Then
                    mtipRowHeader.Hide(Me.Parent)
                    mblnTipRowHeaderShown = False
                End If
            End If
            MyBase.OnMouseMove(e)
        End Sub

        ''' <summary>
        ''' Nasconde la tooltip attiva per le colonne esterne
        ''' </summary>
        Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
            ' Without this, a row-header tip could stay visible after the pointer leaves the grid,
            ' because OnMouseMove no longer runs.
            If (mblnTipRowHeaderShown AndAlso (Not Me.Parent Is Nothing)) Then
                mtipRowHeader.Hide(Me.Parent)
                mblnTipRowHeaderShown = False
            End If
            MyBase.OnMouseLeave(e)
        End Sub

        Protected Overrides Sub OnDragOver(ByVal e As System.Windows.Forms.DragEventArgs)
            mblnExit = False
            If (Me.AllowDrop) Then
                ' Move when the drag started in this grid, Copy otherwise; OnDragDrop chooses
                ' between reordering and ExternalDragDrop from this effect.
                If (mblnSource) Then
                    e.Effect = DragDropEffects.Move
                ElseIf (Not mblnSource) Then
                    e.Effect = DragDropEffects.Copy
                End If

                ' DragEventArgs carries screen coordinates, so they are converted to client
                ' coordinates before hit-testing.
                Dim type As DataGridViewHitTestType = Me.HitTest(Me.PointToClient(New Point(e.X, e.Y)).X, Me.PointToClient(New Point(e.X, e.Y)).Y).Type
                Dim index As Integer
                If (type = DataGridViewHitTestType.None) Then
                    ' Empty space below the last row maps to Rows.Count: with rows 0 to 4 the
                    ' index is 5, and the line is drawn under row 4.
                    index = Me.Rows.Count
                Else
                    index = Me.HitTest(Me.PointToClient(New Point(e.X, e.Y)).X, Me.PointToClient(New Point(e.X, e.Y)).Y).RowIndex
                End If

                ' The grid is repainted only when the hovered row changes, not on every DragOver.
                If (mintDragDropCurrentIndex <> index) Then
                    ' New target row index
                    mintDragDropCurrentIndex = index
                    Me.Invalidate() ' Invalidate the whole control
                End If
            End If
            MyBase.OnDragOver(e)
        End Sub

        Protected Overrides Sub OnDragDrop(ByVal drgevent As System.Windows.Forms.DragEventArgs)
            Dim point As Point = Me.PointToClient(New Point(drgevent.X, drgevent.Y))
            Dim infoAddItem As Boolean = False
            ' Uses the same mapping as OnDragOver: the row under the point, or Rows.Count for
            ' empty space. Drops on the column header (index -1) are ignored below.
            mintDragDropTargetIndex = Me.HitTest(point.X, point.Y).RowIndex

            If (Me.HitTest(point.X, point.Y).Type = DataGridViewHitTestType.None) Then
                mintDragDropTargetIndex = Me.Rows.Count
            End If

            If Me.AllowDrop And (mintDragDropTargetIndex > -1) And (mintDragDropCurrentIndex <= Me.RowCount) Then
                Select Case drgevent.Effect
                    Case DragDropEffects.Copy
                        mintDragDropCurrentIndex = -1
                        ' Only the first format the data object lists is handed to the event.
                        Dim dropP As String() = drgevent.Data.GetFormats()
                        Try
                            RaiseEvent ExternalDragDrop(Me, New UecDataGridViewExternalDropEventArgs(mintDragDropTargetIndex, drgevent.Data.GetData(dropP(0))))
                        Catch ex As Exception
                            ' Any exception from reading the data, or from an ExternalDragDrop
                            ' handler, is rethrown as UecDroppedDataConversionException carrying
                            ' the data and the effect.
                            Throw New UecDroppedDataConversionException(My.Resources.strUecGridErr01, drgevent.Data, drgevent.Effect)
                        End Try
                        Try
                            ' The dropped-at row is selected and column 0 made current, unless a
                            ' cell is being edited.
                            If Not Me.IsCurrentCellInEditMode Then
                                Me.Rows(mintDragDropTargetIndex).Selected = True
                                Me.CurrentCell = MyBase.Item(0, mintDragDropTargetIndex)
                            End If
                        Catch ex As Exception

                        Finally
                            Me.Invalidate()
                        End Try

                    Case DragDropEffects.Move
                        ' Example: moving row 1 onto row 4 gives target 4, reduced to 3 because
                        ' removing row 1 shifts the later rows up, so the row lands just before
                        ' the old row 4. Moving row 3 onto row 1 keeps target 1. Dropping just
                        ' below the source gives target = source, and nothing happens.
                        If mintDragDropCurrentIndex <= Me.RowCount And mblnReorderEnabled Then
                            If mintDragDropSourceIndex < mintDragDropCurrentIndex Then
                                mintDragDropTargetIndex -= 1
                            End If

                            mintDragDropCurrentIndex = -1

                            If (mintDragDropSourceIndex <> mintDragDropTargetIndex) Then
                                ' The row object put into the drag data by OnMouseMove; it is
                                ' removed and inserted again instead of copied.
                                Dim dragedRow As DataGridViewRow = CType(drgevent.Data.GetData(GetType(DataGridViewRow)), DataGridViewRow)
                                'Scaturisce l'evento RowMoved, passandogli gli indici della 
                                'riga originale e della riga di destinazione
                                Dim eventArgs As New UecDataGridViewRowMovedEventArgs(mintDragDropSourceIndex, mintDragDropTargetIndex, dragedRow, infoAddItem)
                                RaiseEvent RowMoved(Me, eventArgs)
                                If (eventArgs.Cancel = False) Then
                                    ' The row is removed before it is inserted, which is why the
                                    ' target was reduced above. Both calls act on the Rows
                                    ' collection directly, which DataGridView allows only when it
                                    ' is not data-bound.
                                    Me.Rows.RemoveAt(mintDragDropSourceIndex)
                                    Me.Rows.Insert(mintDragDropTargetIndex, dragedRow)
                                    If (Not Me.IsCurrentCellInEditMode) Then
                                        Me.Rows(mintDragDropTargetIndex).Selected = True
                                        Me.CurrentCell = MyBase.Item(0, mintDragDropTargetIndex)
                                    End If
                                End If
                                Me.Invalidate()
                            End If
                        End If
                End Select
            End If
            ' Every drop ends the source state, restoring AllowDrop and the selection mode, even
            ' when nothing was moved.
            DraggingSource = False
            mblnExit = False
            MyBase.OnDragDrop(drgevent)
        End Sub

#End Region

#Region "Metodi pubblici"

        ''' <summary>
        ''' Metodo che serve uno dei due alla colonna dei comandi, l'altro passa da DataGridViewComboColumn
        ''' </summary>
        Public Sub OnCommandClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
            ' Relays a command click as UecCellCommandClick, keeping the caller's sender rather
            ' than the grid.
            RaiseEvent UecCellCommandClick(sender, e)
        End Sub

        Public Sub OnComboClick(ByVal sender As Object, ByVal e As UecComboClickGridEventArgs)
            ' Relays a combo click as UecCellComboClick with its arguments unchanged.
            RaiseEvent UecCellComboClick(sender, e)
        End Sub

        Public Sub OnDropDown(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
            ' Relays a drop-down request as UecCellDropDown with its arguments unchanged.
            RaiseEvent UecCellDropDown(sender, e)
        End Sub

        ''' <summary>
        ''' Invoca il previsto per la eacellformatting
        ''' </summary>
        Public Sub InvokeCellFormatting(ByVal e As DataGridViewCellFormattingEventArgs)
            ' Makes the protected OnCellFormatting callable from outside, so the grid's formatting
            ' and its CellFormatting subscribers run for the given arguments.
            Me.OnCellFormatting(e)
        End Sub

#Region " Metodi per gestione larghezza colonne su file INI "

        ''' <summary>
        ''' Imposta la larghezza delle colonne della griglia in base al contenuto dell'INI
        ''' </summary>
        Public Sub InitGridDataFromINI()
            ' Nothing happens, and width saving stays switched off, unless both IniName and
            ' IniSection are set.
            If (IniName.Length > 0) AndAlso (IniSection.Length > 0) Then
                Dim widthList As String = EcSystem.IniGet(IniName, IniSection, Me.Name & "_ColsWidth", "")
                Dim avws As String()
                If (widthList.Length > 0) Then
                    ' Reads back the "|"-joined list written by OnColumnWidthChanged and applies
                    ' the widths by column position. Example: "80|abc" on three columns sets
                    ' column 0 to 80, leaves column 1 because its entry is not numeric, and stops
                    ' before column 2.
                    avws = widthList.Split("|"c)
                    If (Not avws Is Nothing) Then
                        Dim avwsLen As Integer = avws.GetUpperBound(0) + 1
                        Dim col As DataGridViewColumn
                        For Each col In MyBase.Columns
                            If col.Index >= avwsLen Then
                                Exit For
                            End If
                            If (IsNumeric(avws(col.Index))) Then
                                ' Setting Width raises OnColumnWidthChanged, but nothing is saved
                                ' yet because mblnInitializingColWidth is still True.
                                col.Width = Integer.Parse(avws(col.Index))
                            End If
                        Next
                    End If
                End If
                ' From here on, user resizes are written to the INI file.
                mblnInitializingColWidth = False
            End If
        End Sub

#End Region

#End Region

#Region "Metodi privati"

        ''' <summary>
        ''' Moves to the nearest visible column on the left in the same row and does nothing at the
        ''' leftmost visible column. The search stops at the first visible column even when
        ''' SetBeginEdit ignores it because the column is read-only or AutoEdit is off.
        ''' </summary>
        Friend Overloads Sub OnLeftArrow(ByVal sender As Object)
            Dim vintColIndex As Integer = Me.CurrentCellAddress.X - 1
            While vintColIndex >= 0
                If Me.Columns(vintColIndex).Visible Then
                    Me.SetBeginEdit(Me.CurrentCellAddress.Y, vintColIndex)
                    Exit While
                End If
                vintColIndex -= 1
            End While
        End Sub

        <Obsolete("Usare l'overload Friend senza parametro e", False)>
        Overloads Sub OnLeftArrow(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
            Dim shiftInd As Integer = e.ColumnIndex - 1
            Dim theColVisible As Boolean = False
            Dim shiftRow As Integer = 0

            If (shiftInd = -1) Then
                shiftInd = Me.ColumnCount - 1
                shiftRow = 1
            End If

            While (shiftInd <> e.ColumnIndex) AndAlso (Not theColVisible)
                theColVisible = Me.Columns(shiftInd).Visible
                shiftInd -= 1

                If shiftInd < 0 And Not theColVisible Then
                    shiftInd = Me.Columns.Count - 1
                    shiftRow = 1
                End If
            End While

            If theColVisible And (e.RowIndex - shiftRow >= 0) Then
                Me.SetBeginEdit(e.RowIndex - shiftRow, shiftInd + 1)
            End If
        End Sub

        ''' <summary>
        ''' Moves to the nearest visible column on the right in the same row and stays put at the
        ''' rightmost visible column.
        ''' </summary>
        Friend Overloads Sub OnRightArrow(ByVal sender As Object)
            Dim vintColIndex As Integer = Me.CurrentCellAddress.X + 1
            While vintColIndex < Me.Columns.Count
                If Me.Columns(vintColIndex).Visible Then
                    Me.SetBeginEdit(Me.CurrentCellAddress.Y, vintColIndex)
                    Exit While
                End If
                vintColIndex += 1
            End While
        End Sub

        <Obsolete("Usare l'overload Friend senza parametro e", False)>
        Overloads Sub OnRightArrow(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
            ' Wraps past the last column to the first visible column of the next row. Example with
            ' four columns: from column 3, index 4 equals ColumnCount, so it restarts at column 0
            ' of the row below, if that row exists.
            Dim shiftInd As Integer = e.ColumnIndex + 1
            Dim theColVisible As Boolean = False
            Dim shiftRow As Integer = 0

            If (shiftInd = Me.ColumnCount) Then
                shiftInd = 0
                shiftRow = 1
            End If

            While (shiftInd <> e.ColumnIndex) AndAlso (Not theColVisible)
                theColVisible = Me.Columns(shiftInd).Visible
                shiftInd += 1

                If shiftInd = Me.Columns.Count And Not theColVisible Then
                    shiftInd = 0
                    shiftRow = 1
                End If
            End While

            If theColVisible And (e.RowIndex + shiftRow < Me.Rows.Count) Then
                Me.SetBeginEdit(e.RowIndex + shiftRow, shiftInd - 1)
            End If
        End Sub

        ''' <summary>
        ''' Moves to the nearest visible row above in the same column and does nothing on the first
        ''' visible row.
        ''' </summary>
        Friend Overloads Sub OnUpArrow(ByVal sender As Object)
            Dim vintRowIndex As Integer = Me.CurrentCellAddress.Y - 1
            While vintRowIndex >= 0
                If Me.Rows(vintRowIndex).Visible Then
                    Me.SetBeginEdit(vintRowIndex, Me.CurrentCellAddress.X)
                    Exit While
                End If
                vintRowIndex -= 1
            End While
        End Sub

        <Obsolete("Usare l'overload Friend senza parametro e", False)>
        Overloads Sub OnUpArrow(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
            ' Moves exactly one row up, without checking row visibility.
            If e.RowIndex > 0 Then
                Me.SetBeginEdit(e.RowIndex - 1, e.ColumnIndex)
            End If
        End Sub

        ''' <summary>
        ''' Moves to the nearest visible row below in the same column. Rows.Count includes the
        ''' new-row placeholder when AllowUserToAddRows is on, so that row can be reached.
        ''' </summary>
        Friend Overloads Sub OnDownArrow(ByVal sender As Object)
            Dim vintRowIndex As Integer = Me.CurrentCellAddress.Y + 1
            While vintRowIndex < Me.Rows.Count
                If Me.Rows(vintRowIndex).Visible Then
                    Me.SetBeginEdit(vintRowIndex, Me.CurrentCellAddress.X)
                    Exit While
                End If
                vintRowIndex += 1
            End While
        End Sub

        <Obsolete("Usare l'overload Friend senza parametro e", False)>
        Overloads Sub OnDownArrow(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
            ' Moves exactly one row down, without checking row visibility.
            If e.RowIndex < Me.Rows.Count - 1 Then
                Me.SetBeginEdit(e.RowIndex + 1, e.ColumnIndex)
            End If
        End Sub

        ''' <summary>
        ''' Returns the image's X offset inside a column header; only called after checkImg has
        ''' confirmed the column type and loaded currImage. Example for a 100-pixel cell and a
        ''' 16-pixel image: centre 42, left 1, right 83. Any other alignment value returns 0.
        ''' </summary>
        Private Function calcolaPosizione(ByVal colIndex As Integer, ByVal cellWidth As Integer) As Integer
            Dim x As Integer
            Select Case CType(Me.Columns(colIndex), UecDataGridViewColumn).ImageAlignment
                Case UecDataGridViewColumn.ColumnHeaderImageAlign.CenterImageAlignment
                    x = CInt(cellWidth / 2 - Me.currImage.Width / 2)
                Case UecDataGridViewColumn.ColumnHeaderImageAlign.LeftImageAlignment
                    x = 1
                Case UecDataGridViewColumn.ColumnHeaderImageAlign.RightImageAlignment
                    x = cellWidth - (Me.currImage.Width + 1)
            End Select
            Return x
        End Function

        ''' <summary>
        ''' Returns True only for a UecDataGridViewColumn that has an Image, storing that image in
        ''' currImage as a side effect. A negative index, such as the row-header column, returns
        ''' False.
        ''' </summary>
        Private Function checkImg(ByVal colIndex As Integer) As Boolean
            Dim res As Boolean = False
            If colIndex >= 0 Then
                If TypeOf Me.Columns(colIndex) Is UecDataGridViewColumn Then
                    If CType(Me.Columns(colIndex), UecDataGridViewColumn).Image IsNot Nothing Then
                        res = True
                        currImage = CType(Me.Columns(colIndex), UecDataGridViewColumn).Image
                    End If
                End If
            End If
            Return res
        End Function

        ''' <summary>
        ''' Acts only for a data cell in a non-read-only column while AutoEdit is on. It makes the
        ''' cell current and starts editing with its text selected. For a UecTextDataGridViewCell in
        ''' a UecDataGridViewColumn, it opens the combo when the column has AutoDropDown or the
        ''' caller forces it, the cell is a combo or combo-list type, not UecReadOnly and not
        ''' already open. In every other case it runs CheckBeginEditActions instead.
        ''' </summary>
        Private Sub SetBeginEdit(ByVal vintRowIndex As Integer, ByVal vintColIndex As Integer, ByVal vblnForceDropDown As Boolean)
            Try
                If (vintRowIndex >= 0) AndAlso (vintColIndex >= 0) AndAlso (Me.AutoEdit) AndAlso Not Me.Columns(vintColIndex).ReadOnly Then
                    Me.CurrentCell = Me.Rows(vintRowIndex).Cells(vintColIndex)
                    Me.BeginEdit(True)
                    Dim uecCol As UecDataGridViewColumn = Nothing
                    Dim uecCell As UecTextDataGridViewCell = Nothing
                    If TypeOf Me.Columns(vintColIndex) Is UecDataGridViewColumn Then
                        uecCol = CType(Me.Columns(vintColIndex), UecDataGridViewColumn)
                    End If
                    If TypeOf Me.Rows(vintRowIndex).Cells(vintColIndex) Is UecTextDataGridViewCell Then
                        uecCell = CType(Me.Rows(vintRowIndex).Cells(vintColIndex), UecTextDataGridViewCell)
                    End If
                    If uecCol IsNot Nothing AndAlso uecCell IsNot Nothing Then
                        If (uecCol.AutoDropDown) Or vblnForceDropDown Then 'qui intendiamo capire se dobbiamo aprire la combo che può essere una combolist o una combo diversa dalla list..
                            If (uecCell.CommandType = uecText.eCmdType.ecCmdCombo) Or (uecCell.CommandType = uecText.eCmdType.ecCmdComboList) Then
                                If Not uecCell.UecReadOnly AndAlso Not uecCell.DroppedDown Then
                                    uecCell.DroppedDown = True
                                Else
                                    uecCell.CheckBeginEditActions()
                                End If
                            Else
                                uecCell.CheckBeginEditActions()
                            End If
                        Else
                            uecCell.CheckBeginEditActions()
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try
        End Sub

        Private Sub SetBeginEdit(ByVal vintRowIndex As Integer, ByVal vintColIndex As Integer)
            ' Used by arrow navigation, which never forces the drop-down; only the column's
            ' AutoDropDown can open it.
            SetBeginEdit(vintRowIndex, vintColIndex, False)
        End Sub

        Private Sub UecDataGridView_RowsAdded(sender As Object, e As DataGridViewRowsAddedEventArgs) Handles Me.RowsAdded
            ' Requests a layout pass after rows are added, but only while the grid is disabled.
            If Not Me.Enabled Then
                Me.PerformLayout()
            End If
        End Sub

        Private Sub UecDataGridView_RowsRemoved(sender As Object, e As DataGridViewRowsRemovedEventArgs) Handles Me.RowsRemoved
            ' Same as for added rows: a layout pass after rows are removed, only while the grid is
            ' disabled.
            If Not Me.Enabled Then
                Me.PerformLayout()
            End If
        End Sub

#End Region

    End Class
End Namespace
