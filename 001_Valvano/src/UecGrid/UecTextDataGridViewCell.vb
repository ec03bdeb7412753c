' Implements a grid text cell that edits through a UecTextControl and, outside editing, draws
' itself as a bitmap of an offscreen uecText set up like that editor. The settings live in the
' cell's fields. InitializeEditingControl copies them to the editor, DetachEditingControl takes
' back a combo-list key, and several setters forward to the editor while it is open. In combo-list
' mode Value holds a key, which GetFormattedValue, Paint and ValueType each resolve against the
' source chosen by ComboType: an object list, a DataTable, a query on DBConnection, or a query
' whose display column comes from the GridCols table on CFGConnection. SelectedValue and SetValue
' keep the key and Value in step through a guard flag, and Clone carries the settings to new
' cells.
Imports System.Data.Common

Imports ElmeTia.PrvFunc
Imports ElmeTia.ColorFunc
Imports ElmeTia.DGVFunc
Imports ElmeTia.DataDicFunc

Namespace UecGrid
    ''' <summary>
    ''' The cell is in combo-list mode whenever CommandType is ecCmdComboList and ValueMember is
    ''' non-empty, and the overrides below test that pair. In that mode Value holds a key, and the
    ''' shown text is looked up from the source named by ComboType.
    ''' </summary>
    Public Class UecTextDataGridViewCell
        Inherits DataGridViewTextBoxCell
#Region "Variabili Locali"
        ''' <summary>
        ''' One offscreen uecText per thread serves every cell of this type that paints on that
        ''' thread. Paint reconfigures it from the cell being drawn and copies its image, so nothing
        ''' it holds belongs to any one cell.
        ''' </summary>
        <ThreadStatic> Protected Shared mobjPaintingCell As New uecText
        ''' <summary>
        ''' Set only while the cell is in edit mode, from InitializeEditingControl to
        ''' DetachEditingControl. WithEvents lets the TextChanged and CommandClick handlers below
        ''' follow whichever editor is current.
        ''' </summary>
        Private WithEvents mobjUecTextControl As UecTextControl
        ''' <summary>
        ''' Chooses how the cell behaves. ecCmdComboList turns on key lookups, ecCmdCommandReadOnly
        ''' forces the read-only colours, and ecCmdNone changes the insets Paint uses.
        ''' </summary>
        Private mintCommandType As uecText.eCmdType
        Private mblnReadOnly As Boolean = False
        Private mobjConnection As DbConnection = Nothing
        ''' <summary>
        ''' A list of EcCtl.tCols. The Field of its first entry names the column shown for a key in
        ''' the object-list, DataTable and SQL lookups. Clones share this same list object.
        ''' </summary>
        Private mlstCols As New ArrayList
        ''' <summary>
        ''' Decides formatting, parsing, the fallback ValueType and which typed setter Paint uses:
        ''' decimal, long or plain text.
        ''' </summary>
        Private mintTextType As uecText.eTxtType
        Private mstrTabella As String
        Private mintDropDownItems As Integer
        ''' <summary>
        ''' Source rows when ComboType is ComboDataTable; GetFormattedValue and Paint scan its Rows
        ''' for the key.
        ''' </summary>
        Private mobjDataTable As DataTable
        ''' <summary>
        ''' Source when ComboType is ComboObjList. It is read through GetObjValue by naming its
        ''' Count and Item members.
        ''' </summary>
        Private mobjObjectList As Object
        Private mstrValueMember As String = String.Empty
        Private mintComboInitType As comboInitType
        Private mobjImage As Image = Nothing
        ''' <summary>
        ''' Limits passed to the editor. A Single declared as Nothing starts at 0, so the flags
        ''' below, not the values, tell whether a limit was given.
        ''' </summary>
        Private msngMinimumValue As Single = Nothing
        Private msngMaximumValue As Single = Nothing
        ''' <summary>
        ''' Set by the MinValue and MaxValue setters and never cleared; only a limit marked here
        ''' reaches the editor.
        ''' </summary>
        Private mblnMinSet As Boolean = False
        Private mblnMaxSet As Boolean = False
        Private mstrTextFormat As String
        Private mobjHorizontalAlignment As HorizontalAlignment
        Private mblnEditable As Boolean = True
        Private mobjSelectedValue As Object
        Private mstrDisplayMember As String = String.Empty
        ''' <summary>
        ''' Nothing until set. When it is non-empty and the cell is read-only, through UecReadOnly
        ''' or ecCmdCommandReadOnly, GetFormattedValue returns it instead of any text built from
        ''' Value.
        ''' </summary>
        Private mstrDisplayValue As String = Nothing
        ''' <summary>
        ''' Grid name matched against the Grid column of the GridCols table for ComboDBCFG lookups.
        ''' </summary>
        Private mstrGrid As String = String.Empty
        ''' <summary>
        ''' Appended after a space to the table query, so it has to be a full clause such as WHERE
        ''' Active = 1.
        ''' </summary>
        Private mstrWhereComboInit As String = String.Empty
        Private mobjCFGConnection As DbConnection = Nothing
        ''' <summary>
        ''' When non-empty, it replaces the table query in the lookups and is handed to the editor.
        ''' </summary>
        Private mstrComboSQL As String = String.Empty
        ''' <summary>
        ''' Used for background and text whenever the cell is read-only and not selected, both in
        ''' Paint and in the editor.
        ''' </summary>
        Private mobjReadOnlyBackColor As Color = Color.LemonChiffon
        Private mobjReadOnlyForeColor As Color = SystemColors.WindowText
        Private mctlCustomComboCtrl As ICustomComboCtrl = Nothing
        ''' <summary>
        ''' Re-entrancy guard. Paint sets it while calling InvokeCellFormatting, so a paint started
        ''' from inside that call does not invoke it again.
        ''' </summary>
        Protected mblmInvokingCellFormatting As Boolean = False
        ''' <summary>
        ''' True from the end of InitializeEditingControl to the start of DetachEditingControl.
        ''' GetValue, SetValue, MaxInputLength and ReadOnlyBackColor forward to the editor only
        ''' while it is set.
        ''' </summary>
        Private mblnEditing As Boolean = False
        ''' <summary>
        ''' Set while the SelectedValue setter writes Value, so that SetValue does not call
        ''' SelectedValue back. Without it the two would call each other without end.
        ''' </summary>
        Private mblnSettingSelectedValue As Boolean = False
        ''' <summary>
        ''' When true, every TextChanged of the editor raises CellValueChanged, so listeners see
        ''' edits before the value is committed.
        ''' </summary>
        Private mblnRaiseValueChangedOnTextChanged As Boolean = False
#End Region
#Region "Metodi Pubblici"
        Public Sub New()
            ' The drop-down width is not tied to the control width unless a caller turns it on.
            ' InitializeEditingControl passes the setting to combo editors, and Clone copies it.
            Me.DropDownWidthAsControlWidth = False
        End Sub
#End Region
#Region "Metodi Privati"
        ''' <summary>
        ''' Fa uscire il controllo dall'editmode
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub PerformLeave()
            ' Does nothing outside edit mode, when no editor is attached.
            If mobjUecTextControl IsNot Nothing Then
                mobjUecTextControl.PerformLeave()
            End If
        End Sub
        ''' <summary>
        ''' Rimuove il controllo custom di editing
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub DetachEditingControl()
            ' Cleared first, so from here on GetValue returns the stored value instead of the
            ' editor's selection, and SetValue no longer writes into the editor.
            mblnEditing = False
            ' For a combo list, the editor's selected key is copied back before the editor goes,
            ' so the user's pick survives the end of editing.
            If mobjUecTextControl IsNot Nothing AndAlso Me.CommandType = uecText.eCmdType.ecCmdComboList AndAlso Me.ValueMember IsNot Nothing AndAlso Me.ValueMember.Length > 0 Then
                Me.SelectedValue = mobjUecTextControl.SelectedValue
                ' This write goes through SetValue with the guard off. That sets SelectedValue
                ' once more and stores the key as the cell's Value through the base class.
                Me.Value = Me.SelectedValue
            End If
            ' A drop-down still open would stay on screen once the editor is gone.
            If mobjUecTextControl IsNot Nothing Then mobjUecTextControl.DroppedDown = False
            ' Under Mono the focus would stay in the text box of the editor taken away: the grid takes it.
            If EcBase.InstalledOS() = EcBase.eInstalledOS.Unix AndAlso mobjUecTextControl IsNot Nothing AndAlso mobjUecTextControl.ContainsFocus Then Me.DataGridView.Focus()
            ' From here DroppedDown reads False, InternalControl returns Nothing, and the property
            ' setters stop forwarding.
            mobjUecTextControl = Nothing
            MyBase.DetachEditingControl()
        End Sub
        ''' <summary>
        ''' Inizializza il controllo custom di editing
        ''' </summary>
        ''' <param name="rowIndex"></param>
        ''' <param name="initialFormattedValue"></param>
        ''' <param name="dataGridViewCellStyle"></param>
        ''' <remarks></remarks>
        Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As System.Windows.Forms.DataGridViewCellStyle)

            ' Combo columns to hand to the editor, with one slot per entry of mlstCols; an empty
            ' list gives an empty array.
            Dim tcolCmb() As EcCtl.tCols
            Dim intInd As Integer

            ReDim tcolCmb(mlstCols.Count - 1)

            ' The base call has to come first, because it creates the editing control that is read
            ' just below. Mono's grid has already created it from EditType; its base would replace it
            ' with a plain text box.
            If EcBase.InstalledOS() <> EcBase.eInstalledOS.Unix Then MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)

            ' EditType names UecTextControl, so the grid's editing control has that type here.
            ' Every setting below is copied to it for this edit.
            mobjUecTextControl = CType(Me.DataGridView.EditingControl, UecTextControl)
            'Assegna tutte le prop del controllo di editing in funzione delle propríeta della cella
            mobjUecTextControl.ControlType = mintTextType
            mobjUecTextControl.TextFormat = mstrTextFormat
            mobjUecTextControl.CommandType = mintCommandType
            mobjUecTextControl.MaxDropDownItems = mintDropDownItems
            mobjUecTextControl.Image = mobjImage
            mobjUecTextControl.EditingControlColumnIndex = Me.ColumnIndex
            mobjUecTextControl.TextAlign = mobjHorizontalAlignment
            mobjUecTextControl.ReadOnlyBackColor = mobjReadOnlyBackColor
            mobjUecTextControl.ReadOnlyForeColor = mobjReadOnlyForeColor
            ' The editor takes the cell's input limit; later changes reach it through the
            ' MaxInputLength setter.
            mobjUecTextControl.MaxLength = MyBase.MaxInputLength
            ' Or evaluates both sides. Either read-only flag gives the read-only colour; otherwise
            ' the editor gets the cell's own Style.BackColor, not the style passed in.
            If mblnReadOnly Or mintCommandType = uecText.eCmdType.ecCmdCommandReadOnly Then
                mobjUecTextControl.BackColor = mobjReadOnlyBackColor
            Else
                mobjUecTextControl.BackColor = Me.Style.BackColor
            End If
            ' Only limits set through MinValue and MaxValue are passed; otherwise the editor keeps
            ' its own.
            If mblnMaxSet Then mobjUecTextControl.MaxValue = msngMaximumValue
            If mblnMinSet Then mobjUecTextControl.MinValue = msngMinimumValue
            mobjUecTextControl.ReadOnly = mblnReadOnly
            mobjUecTextControl.TabStop = True

            ' Columns and data are loaded only for the two combo command types; other editors get
            ' no list.
            If mintCommandType = uecText.eCmdType.ecCmdComboList Or mintCommandType = uecText.eCmdType.ecCmdCombo Then
                'Assegna le colonne visualizzate nel combo
                If Not mlstCols Is Nothing AndAlso mlstCols.Count > 0 Then
                    ' Each ArrayList entry is converted to EcCtl.tCols as it is stored.
                    For intInd = 0 To mlstCols.Count - 1
                        tcolCmb(intInd) = mlstCols(intInd)
                    Next
                End If

                'Carica i dati nella combo
                Select Case mintComboInitType
                    Case comboInitType.ComboDataTable
                        mobjUecTextControl.ComboInit(tcolCmb, Me.DataTable, mstrValueMember)

                    Case comboInitType.ComboObjList
                        mobjUecTextControl.ComboInit(tcolCmb, mobjObjectList, mstrValueMember)

                    Case comboInitType.ComboSelect
                        ' The query is built from select * from, the table name, a space and the
                        ' where clause. For table Items and clause WHERE Active = 1 it reads
                        ' select * from Items WHERE Active = 1. An empty clause adds only a
                        ' trailing space.
                        mobjUecTextControl.ComboInit(tcolCmb, "select * from " & mstrTabella & " " & mstrWhereComboInit, mobjConnection, mstrValueMember)

                    Case comboInitType.ComboDBCFG
                        ' Here the column array is not passed. The grid name, CFGConnection and
                        ' the same table query go to the editor instead.
                        mobjUecTextControl.ComboInit(mstrGrid, mobjCFGConnection, "select * from " & mstrTabella & " " & mstrWhereComboInit, 8S, mobjConnection, mstrValueMember)

                End Select

                ' An empty ComboSql leaves the editor's query as ComboInit set it.
                If mstrComboSQL IsNot Nothing AndAlso mstrComboSQL.Length > 0 Then
                    mobjUecTextControl.ComboSql = mstrComboSQL
                End If
                ' The editor opens on the key the cell already holds.
                mobjUecTextControl.SelectedValue = Me.SelectedValue
                mobjUecTextControl.DropDownWidthAsControlWidth = Me.DropDownWidthAsControlWidth
            End If
            ' The editor's text comes from GetFormattedValue. A combo list therefore opens with
            ' the looked-up display text, and a decimal cell opens with its formatted number.
            mobjUecTextControl.Text = GetFormattedValue(Me.Value, Me.RowIndex, Me.Style, Nothing, Nothing, Nothing)
            ' DisplayValue and the custom combo control are passed for every command type, not
            ' only for combos.
            mobjUecTextControl.DisplayValue = Me.DisplayValue
            mobjUecTextControl.CustomComboCtrl = mctlCustomComboCtrl
            ' Set last, so forwarding from the property setters starts only once the editor is
            ' fully set up. From here GetValue returns the editor's selection for combo lists.
            mblnEditing = True
        End Sub
        ''' <summary>
        ''' Restituisce il valore formattato da metter nella grid
        ''' </summary>
        ''' <param name="value"></param>
        ''' <param name="rowIndex"></param>
        ''' <param name="cellStyle"></param>
        ''' <param name="valueTypeConverter"></param>
        ''' <param name="formattedValueTypeConverter"></param>
        ''' <param name="context"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function GetFormattedValue(ByVal value As Object, ByVal rowIndex As Integer, ByRef cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal valueTypeConverter As System.ComponentModel.TypeConverter, ByVal formattedValueTypeConverter As System.ComponentModel.TypeConverter, ByVal context As System.Windows.Forms.DataGridViewDataErrorContexts) As Object

            ' A read-only cell with a non-empty DisplayValue shows that text for any value. The
            ' branches below run only when this does not apply.
            If (Me.CommandType = uecText.eCmdType.ecCmdCommandReadOnly Or Me.UecReadOnly) AndAlso Me.DisplayValue IsNot Nothing AndAlso Me.DisplayValue.Length > 0 Then
                Return Me.DisplayValue
            End If

            ' Object-list lookup, which needs a non-empty list and a value. Items are read through
            ' GetObjValue by member name: Count, then Item with the index passed in a one-element
            ' argument array.
            If Me.CommandType = uecText.eCmdType.ecCmdComboList AndAlso Me.ValueMember IsNot Nothing AndAlso Me.ValueMember.Length > 0 AndAlso Me.ComboType = comboInitType.ComboObjList AndAlso mobjObjectList IsNot Nothing AndAlso GetObjValue(mobjObjectList, "Count", Nothing) > 0 AndAlso value IsNot Nothing Then
                ' An empty string is not looked up and falls through to the plain formatting at
                ' the end. With ecTxtText it shows as empty text; with ecTxtDecimal and format
                ' 0.00 it shows 0.00.
                If TypeOf value IsNot String OrElse CStr(value).Length <> 0 Then

                    Dim objUserObject(0) As Object
                    Dim intI As Integer
                    Dim objResult As Object

                    ' The upper bound is read once, when the loop starts.
                    For intI = 0 To GetObjValue(mobjObjectList, "Count", Nothing) - 1
                        objUserObject(0) = intI
                        objResult = GetObjValue(mobjObjectList, "Item", objUserObject)

                        ' Keys are compared with Visual Basic's late-bound =, so Integer 5 matches
                        ' a member holding Long 5. The first match wins.
                        If value = GetObjValue(objResult, Me.ValueMember, Nothing) Then
                            ' The Field of the first combo column names the member whose value is
                            ' shown.
                            Return GetObjValue(objResult, Me.ColonneCombo(0).Field, Nothing).ToString
                        End If
                    Next
                    ' A key that is not in the list shows as empty text, not as the key itself.
                    Return ""
                End If
            End If

            ' In a DataTable combo, the row whose ValueMember equals the key gives the text of the
            ' first combo column, as in an object list.
            If Me.CommandType = uecText.eCmdType.ecCmdComboList AndAlso Me.ValueMember IsNot Nothing AndAlso Me.ValueMember.Length > 0 AndAlso Me.ComboType = comboInitType.ComboDataTable AndAlso mobjDataTable IsNot Nothing AndAlso value IsNot Nothing AndAlso (TypeOf value IsNot String OrElse CStr(value).Length <> 0) Then
                ' Rows are scanned in table order. The first row whose ValueMember column equals
                ' the key gives the text of the first combo column; no match gives empty text.
                For Each objRow As DataRow In mobjDataTable.Rows
                    If value = objRow(Me.ValueMember) Then Return objRow(Me.ColonneCombo(0).Field).ToString
                Next
                Return ""
            End If

            ' SQL lookup, which runs only while DBConnection is open. With a closed or missing
            ' connection, control reaches the final Else, which shows the raw key formatted by
            ' text type.
            If Me.CommandType = uecText.eCmdType.ecCmdComboList AndAlso Me.ValueMember IsNot Nothing AndAlso Me.ValueMember.Length > 0 AndAlso Me.ComboType = comboInitType.ComboSelect AndAlso Me.DBConnection IsNot Nothing AndAlso Me.DBConnection.State = ConnectionState.Open AndAlso value IsNot Nothing Then
                Dim strCmd As String = ""
                Dim strResult As String = ""
                Dim objDR As DbDataReader = Nothing
                Dim strError As String = String.Empty

                ' ComboSql wins. Otherwise the command is SELECT * FROM and Tabella, plus a space
                ' and WhereComboInit if that is set: for Items and WHERE Active = 1 it is SELECT *
                ' FROM Items WHERE Active = 1. With neither set, no command runs and the result is
                ' empty.
                If Me.ComboSql IsNot Nothing AndAlso Me.ComboSql.Length > 0 Then
                    strCmd = Me.ComboSql

                ElseIf Me.Tabella IsNot Nothing AndAlso Me.Tabella.Length > 0 Then
                    strCmd = "SELECT * FROM " & Me.Tabella
                    If Me.WhereComboInit IsNot Nothing AndAlso Me.WhereComboInit.Length > 0 Then
                        strCmd = strCmd & " " & Me.WhereComboInit
                    End If

                End If

                If strCmd.Length > 0 Then
                    ' The query runs every time the cell is formatted. Rows are read one by one
                    ' until the ValueMember column equals the key; the first combo column's Field
                    ' then gives the text.
                    If EcForwardOnly(objDR, strCmd, Me.DBConnection, strError) = eDataErr.daoNormal Then
                        Do While objDR.Read
                            If value = objDR.Item(Me.ValueMember) AndAlso mlstCols IsNot Nothing AndAlso mlstCols.Count > 0 Then
                                strResult = objDR.Item(CType(mlstCols(0), EcCtl.tCols).Field).ToString
                                Exit Do
                            End If
                        Loop
                    End If
                    ' The reader is closed on success and on failure alike.
                    EcObjClose(objDR)
                End If
                ' Empty when no query ran, the query failed or no row matched.
                Return strResult

            ElseIf Me.CommandType = uecText.eCmdType.ecCmdComboList AndAlso Me.ValueMember IsNot Nothing AndAlso Me.ValueMember.Length > 0 AndAlso Me.ComboType = comboInitType.ComboDBCFG AndAlso Me.DBConnection IsNot Nothing AndAlso Me.DBConnection.State = ConnectionState.Open AndAlso Me.CFGConnection IsNot Nothing AndAlso Me.CFGConnection.State = ConnectionState.Open AndAlso value IsNot Nothing Then
                Dim strCmd As String = ""
                Dim strResult As String = ""
                Dim objDR As DbDataReader = Nothing
                Dim strError As String = String.Empty

                ' The data query is chosen as in the SQL branch above.
                If Me.ComboSql IsNot Nothing AndAlso Me.ComboSql.Length > 0 Then
                    strCmd = Me.ComboSql

                ElseIf Me.Tabella IsNot Nothing AndAlso Me.Tabella.Length > 0 Then
                    strCmd = "SELECT * FROM " & Me.Tabella
                    If Me.WhereComboInit IsNot Nothing AndAlso Me.WhereComboInit.Length > 0 Then
                        strCmd = strCmd & " " & Me.WhereComboInit
                    End If

                End If

                If strCmd.Length > 0 Then
                    If EcForwardOnly(objDR, strCmd, Me.DBConnection, strError) = eDataErr.daoNormal Then
                        Dim objCFGDR As DbDataReader = Nothing
                        Dim strCFGError As String = String.Empty
                        Dim strDBDicField As String = String.Empty
                        ' The grid name is quoted with its single quotes doubled, so a name A'B
                        ' becomes 'A''B'. Only the first GridCols row in Order sequence is read.
                        If EcForwardOnly(objCFGDR, "SELECT * FROM GridCols WHERE Grid='" & Replace(Me.ComboCFGGrid, "'", "''") & "' ORDER BY [Order]", Me.CFGConnection, strCFGError) = eDataErr.daoNormal AndAlso objCFGDR.Read() Then
                            strDBDicField = objCFGDR("Field")
                            ' Field is taken first. A non-empty Alias takes its place as the
                            ' column read from the data rows.
                            If objCFGDR("Alias") & "" <> "" Then
                                strDBDicField = objCFGDR("Alias")
                            End If
                        End If
                        ' Closed whether or not a row was read, before the data rows are scanned.
                        EcObjClose(objCFGDR)

                        ' Without a GridCols row for the grid there is no column to show, and the
                        ' result stays empty.
                        Do While strDBDicField.Length > 0 AndAlso objDR.Read
                            ' The first row whose ValueMember equals the key gives the text of the
                            ' configured column.
                            If value = objDR.Item(Me.ValueMember) Then
                                strResult = objDR.Item(strDBDicField).ToString
                                Exit Do
                            End If
                        Loop
                    End If
                    EcObjClose(objDR)
                End If
                Return strResult
            Else
                ' Plain formatting. Nothing and DBNull show as empty text; other values are shaped
                ' by TextType and TextFormat.
                Dim strTxtValue As String = ""
                If value IsNot Nothing AndAlso Not DBNull.Value.Equals(value) Then
                    Select Case mintTextType
                        Case uecText.eTxtType.ecTxtDecimal
                            If IsNumeric(value) Then
                                ' IsNumeric and CDbl follow the current culture. With format 0.00
                                ' the value 12.5 shows as 12.50, and a Nothing format gives the
                                ' general numeric format.
                                strTxtValue = CDbl(value).ToString(mstrTextFormat)
                            Else
                                ' Text that is not numeric shows as zero in the cell's format, for
                                ' example 0.00.
                                strTxtValue = 0.0.ToString(mstrTextFormat)
                            End If
                        Case uecText.eTxtType.ecTxtLong
                            If IsNumeric(value) Then
                                ' CLng rounds halves to the nearest even integer, so with format 0
                                ' the value 2.5 shows as 2 and 3.5 shows as 4.
                                strTxtValue = CLng(value).ToString(mstrTextFormat)
                            Else
                                strTxtValue = 0L.ToString(mstrTextFormat)
                            End If
                        Case uecText.eTxtType.ecTxtText
                            ' Text cells show the value's ToString unchanged.
                            strTxtValue = value.ToString()
                        Case Else
                            strTxtValue = value.ToString()
                    End Select
                End If
                Return strTxtValue
            End If
        End Function
        ''' <summary>
        ''' Ritorna il valore della cella
        ''' </summary>
        ''' <param name="rowIndex"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function GetValue(ByVal rowIndex As Integer) As Object
            ' Starts from the stored value.
            Dim objTempValue As Object = MyBase.GetValue(rowIndex)
            ' While a combo-list edit is open, the grid reads the editor's selected key instead of
            ' the stored one, so it sees a pick before it is committed. A Nothing selection keeps
            ' the stored value.
            If Me.CommandType = uecText.eCmdType.ecCmdComboList AndAlso Me.ValueMember IsNot Nothing AndAlso Me.ValueMember.Length > 0 Then
                If mblnEditing AndAlso mobjUecTextControl IsNot Nothing AndAlso mobjUecTextControl.SelectedValue IsNot Nothing Then
                    objTempValue = mobjUecTextControl.SelectedValue
                End If
            End If
            Return objTempValue
        End Function
        ''' <summary>
        ''' Setta il valore della cella
        ''' </summary>
        ''' <param name="rowIndex"></param>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function SetValue(ByVal rowIndex As Integer, ByVal value As Object) As Boolean
            ' In a combo list, a write from outside is routed through SelectedValue. That records
            ' the key and writes Value again with the guard on, and the inner write reaches only
            ' the base store. The base then stores the same value once more below.
            If Me.CommandType = uecText.eCmdType.ecCmdComboList AndAlso Me.ValueMember IsNot Nothing AndAlso Me.ValueMember.Length > 0 Then
                If Not mblnSettingSelectedValue Then
                    Me.SelectedValue = value
                End If
            Else
                ' For other cells in edit mode, the raw value goes into the editor's text
                ' unformatted.
                If mblnEditing AndAlso mobjUecTextControl IsNot Nothing Then
                    mobjUecTextControl.Text = value
                End If
            End If
            ' The base class always stores the value, and its result is returned.
            Return MyBase.SetValue(rowIndex, value)
        End Function
        ''' <summary>
        ''' Restituisce il valore non formattato partendo da quello formattato
        ''' </summary>
        ''' <param name="formattedValue"></param>
        ''' <param name="cellStyle"></param>
        ''' <param name="formattedValueTypeConverter"></param>
        ''' <param name="valueTypeConverter"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function ParseFormattedValue(ByVal formattedValue As Object, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal formattedValueTypeConverter As System.ComponentModel.TypeConverter, ByVal valueTypeConverter As System.ComponentModel.TypeConverter) As Object
            Dim objResult As Object = Nothing
            ' The branch follows TextType.
            Select Case mintTextType
                Case uecText.eTxtType.ecTxtDecimal
                    ' The decimal case returns text, not a Double. The input is converted with
                    ' CDbl and reformatted, so 3.456 with format 0.00 becomes the string 3.46.
                    ' Text that CDbl cannot read, such as an empty string, raises an exception.
                    objResult = CDbl(formattedValue).ToString(mstrTextFormat)
                Case uecText.eTxtType.ecTxtLong
                    ' Long.Parse with default styles accepts only an optional sign and digits. An
                    ' input such as 12.5, or one with a thousands separator, raises a
                    ' FormatException.
                    objResult = Long.Parse(formattedValue.ToString)
                Case Else '.ecTxtText
                    ' Nothing becomes an empty string; anything else becomes its ToString.
                    If formattedValue IsNot Nothing Then
                        objResult = formattedValue.ToString
                    Else
                        objResult = "".ToString
                    End If
            End Select

            Return objResult
        End Function
        ''' <summary>
        ''' Clone della cella
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function Clone() As Object
            ' The base clone makes a new cell of this type, and then the setting fields are
            ' copied. Reference-typed settings, such as the column list, DataTable, object list,
            ' connections, image and custom combo control, are shared with the clone, not
            ' duplicated. The editor, the editing flag and the guard flags are not copied, so the
            ' clone starts outside edit mode.
            Dim objCell As UecTextDataGridViewCell = DirectCast(MyBase.Clone, UecTextDataGridViewCell)
            objCell.mblnReadOnly = Me.mblnReadOnly
            objCell.mintCommandType = Me.mintCommandType
            objCell.mobjConnection = Me.mobjConnection
            objCell.mlstCols = Me.mlstCols
            objCell.mintTextType = Me.mintTextType
            objCell.mstrTabella = Me.mstrTabella
            objCell.mintDropDownItems = Me.mintDropDownItems
            ' Copied through the auto-implemented property, whose backing field is not named in
            ' this class.
            objCell.DropDownWidthAsControlWidth = Me.DropDownWidthAsControlWidth
            objCell.mintComboInitType = Me.mintComboInitType
            objCell.mobjDataTable = Me.mobjDataTable
            objCell.mobjObjectList = Me.mobjObjectList
            objCell.mstrValueMember = Me.mstrValueMember
            objCell.mobjImage = Me.mobjImage
            objCell.msngMinimumValue = Me.msngMinimumValue
            objCell.mblnMinSet = Me.mblnMinSet
            objCell.msngMaximumValue = Me.msngMaximumValue
            objCell.mblnMaxSet = Me.mblnMaxSet
            objCell.mobjHorizontalAlignment = Me.mobjHorizontalAlignment
            objCell.mstrTextFormat = Me.mstrTextFormat
            objCell.mobjSelectedValue = Me.mobjSelectedValue
            objCell.mblnEditable = Me.mblnEditable
            objCell.mstrDisplayMember = Me.mstrDisplayMember
            objCell.mstrDisplayValue = Me.mstrDisplayValue
            objCell.mobjCFGConnection = Me.mobjCFGConnection
            objCell.mstrGrid = Me.mstrGrid
            objCell.mstrWhereComboInit = Me.mstrWhereComboInit
            objCell.mobjReadOnlyBackColor = Me.mobjReadOnlyBackColor
            objCell.mobjReadOnlyForeColor = Me.mobjReadOnlyForeColor
            objCell.mstrComboSQL = Me.mstrComboSQL
            objCell.mctlCustomComboCtrl = Me.mctlCustomComboCtrl
            objCell.mblnRaiseValueChangedOnTextChanged = Me.mblnRaiseValueChangedOnTextChanged
            Return objCell
        End Function

        ''' <summary>
        ''' Paints the base text box cell with an empty formatted value, so only background, border
        ''' and selection are drawn.
        ''' </summary>
        Protected Sub PaintDataGridViewTextBoxCell(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle, ByVal cellBounds As System.Drawing.Rectangle, ByVal rowIndex As Integer, ByVal cellState As System.Windows.Forms.DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)
            MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, String.Empty, errorText, cellStyle, advancedBorderStyle, paintParts)
        End Sub
        Protected Overrides Sub Paint(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle, ByVal cellBounds As System.Drawing.Rectangle, ByVal rowIndex As Integer, ByVal cellState As System.Windows.Forms.DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)
            Dim objBMP As Bitmap
            Dim cellCurrBounds As Rectangle = cellBounds
            ' Border widths for the current border style. They are used below to move the drawn
            ' area inside the borders.
            Dim border As System.Drawing.Rectangle = Me.BorderWidths(advancedBorderStyle)
            Dim tcolCmb(mlstCols.Count - 1) As EcCtl.tCols
            Dim nFormatCellBorderStyle As New DataGridViewAdvancedBorderStyle
            Dim objValueToShow As Object = Nothing
            Dim blmGrayOnDisable As Boolean = False

            ' Gray-on-disable applies only to a UecDataGridView that is disabled and has
            ' GrayOnDisable turned on.
            If Me.DataGridView IsNot Nothing AndAlso TypeOf (Me.DataGridView) Is UecDataGridView Then
                blmGrayOnDisable = Not Me.DataGridView.Enabled And DirectCast(Me.DataGridView, UecDataGridView).GrayOnDisable
            End If

            Try
                nFormatCellBorderStyle.All = DataGridViewAdvancedCellBorderStyle.None

                ' These colours are written into the cellStyle passed for this paint, so both
                ' drawing paths below use them.
                If mblnReadOnly Or mintCommandType = uecText.eCmdType.ecCmdCommandReadOnly Then
                    cellStyle.BackColor = mobjReadOnlyBackColor
                    cellStyle.ForeColor = mobjReadOnlyForeColor
                End If

                ' The cell is drawn as an image of its editing control only when three things
                ' hold. The grid paints every cell (a grid of another type always does), or this
                ' cell is selected. The cell is not read-only, or its command type is ReadOnly or
                ' PadLock. Gray-on-disable is off. Otherwise the cell is drawn as plain grid text.
                If (TypeOf Me.DataGridView IsNot UecDataGridView OrElse Not DirectCast(Me.DataGridView, UecDataGridView).PaintOnlySelected OrElse Me.Selected) And (Not mblnReadOnly Or mintCommandType = uecText.eCmdType.ecCmdCommandReadOnly Or mintCommandType = uecText.eCmdType.ecCmdPadLock) And Not blmGrayOnDisable Then
                    ' The base draws background, borders and selection with empty text, so the
                    ' text comes only from the bitmap drawn on top.
                    MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, String.Empty, errorText, cellStyle, advancedBorderStyle, paintParts)

                    ' Moves inside the left and top borders and trims by the right and bottom
                    ' widths.
                    cellCurrBounds.Offset(border.X, border.Y)
                    cellCurrBounds.Width -= border.Right
                    cellCurrBounds.Height -= border.Bottom

                    ' Cells without a command are inset further, and cells with a command grow
                    ' slightly. Take a 100 by 22 cell at 0,0 with right and bottom borders of 1:
                    ' the area after borders is 0,0,99,21. ecCmdNone makes it 2,4,94,14, and any
                    ' other command type makes it -1,-2,100,20.
                    Select Case mintCommandType
                        Case uecText.eCmdType.ecCmdNone
                            cellCurrBounds.Y += 4
                            cellCurrBounds.X += 2
                            cellCurrBounds.Width -= 5
                            cellCurrBounds.Height -= 7
                        Case Else
                            cellCurrBounds.Y -= 2
                            cellCurrBounds.X -= 1
                            cellCurrBounds.Width += 1
                            cellCurrBounds.Height -= 1
                    End Select

                    ' Padding moves the area right by the left padding, or by the right padding in
                    ' a right-to-left grid, and down by the top padding. It shrinks the area by
                    ' the totals, so Padding 3,1,3,1 removes 6 in width and 2 in height.
                    If Not cellStyle.Padding = Padding.Empty Then
                        If Me.DataGridView.RightToLeft = RightToLeft.Yes Then
                            cellCurrBounds.Offset(cellStyle.Padding.Right, cellStyle.Padding.Top)
                        Else
                            cellCurrBounds.Offset(cellStyle.Padding.Left, cellStyle.Padding.Top)
                        End If

                        cellCurrBounds.Width -= cellStyle.Padding.Horizontal
                        cellCurrBounds.Height -= cellStyle.Padding.Vertical
                    End If
                    cellCurrBounds = GetAdjustedEditingControlBounds(cellCurrBounds, cellStyle)

                    ' The shared control is replaced if it has been disposed; its settings are
                    ' rewritten below on each paint.
                    If mobjPaintingCell.IsDisposed Then mobjPaintingCell = New uecText
                    With mobjPaintingCell
                        ' Placed above the top edge by its own height plus 100 pixels, out of
                        ' sight.
                        .Location = New Point(0, -mobjPaintingCell.Height - 100)
                        .Font = cellStyle.Font
                        .Width = cellCurrBounds.Width
                        .Height = cellCurrBounds.Height
                        ' Right-to-left follows the grid.
                        .RightToLeft = Me.DataGridView.RightToLeft
                        .ControlType = Me.mintTextType
                        .TextFormat = Me.mstrTextFormat
                        .CommandType = Me.mintCommandType
                        .Image = Me.mobjImage
                        .TextAlign = Me.mobjHorizontalAlignment
                        ' Size overrides the Height set just above, making the control one pixel
                        ' taller than the area copied to the cell.
                        .Size = New Size(.Width, .Height + 1)
                        .BorderStyle = BorderStyle.None
                        .ReadOnly = Me.mblnReadOnly
                        .DisplayValue = Me.DisplayValue

                        ' Combo-list keys are resolved as in GetFormattedValue, but the raw object
                        ' is kept rather than its text, because the typed setters below need
                        ' numbers for numeric cells. A key with no match leaves objValueToShow as
                        ' Nothing.
                        If Me.CommandType = uecText.eCmdType.ecCmdComboList AndAlso Me.ValueMember IsNot Nothing AndAlso Me.ValueMember.Length > 0 AndAlso value IsNot Nothing Then
                            If Me.ComboType = comboInitType.ComboObjList Then
                                Dim objUserObject1(0) As Object
                                Dim intI As Integer
                                Dim objResult As Object

                                ' The first item whose ValueMember equals the key gives the value
                                ' of the first combo column's member.
                                For intI = 0 To GetObjValue(mobjObjectList, "Count", Nothing) - 1
                                    objUserObject1(0) = intI
                                    objResult = GetObjValue(mobjObjectList, "Item", objUserObject1)

                                    If value = GetObjValue(objResult, Me.ValueMember, Nothing) Then
                                        objValueToShow = GetObjValue(objResult, Me.ColonneCombo(0).Field, Nothing)
                                        Exit For
                                    End If
                                Next
                            ElseIf Me.ComboType = comboInitType.ComboSelect Then
                                Dim strCmd As String = ""
                                Dim objDR As DbDataReader = Nothing
                                Dim strError As String = String.Empty

                                ' With a closed or missing connection nothing is looked up, so the
                                ' cell paints as empty or zero.
                                If Me.DBConnection IsNot Nothing AndAlso Me.DBConnection.State = ConnectionState.Open Then

                                    ' Same query rule as in GetFormattedValue: ComboSql first,
                                    ' otherwise the table with its clause. The first matching row
                                    ' gives the first combo column.
                                    If Me.ComboSql IsNot Nothing AndAlso Me.ComboSql.Length > 0 Then
                                        strCmd = Me.ComboSql

                                    ElseIf Me.Tabella IsNot Nothing AndAlso Me.Tabella.Length > 0 Then
                                        strCmd = "SELECT * FROM " & Me.Tabella
                                        If Me.WhereComboInit IsNot Nothing AndAlso Me.WhereComboInit.Length > 0 Then
                                            strCmd = strCmd & " " & Me.WhereComboInit
                                        End If

                                    End If

                                    If strCmd.Length > 0 Then
                                        If EcForwardOnly(objDR, strCmd, Me.DBConnection, strError) = eDataErr.daoNormal Then
                                            Do While objDR.Read
                                                If value = objDR.Item(Me.ValueMember) AndAlso mlstCols IsNot Nothing AndAlso mlstCols.Count > 0 Then
                                                    objValueToShow = objDR.Item(CType(mlstCols(0), EcCtl.tCols).Field)
                                                    Exit Do
                                                End If
                                            Loop
                                        End If
                                        EcObjClose(objDR)
                                    End If
                                End If
                            ElseIf Me.ComboType = comboInitType.ComboDBCFG Then
                                Dim strCmd As String = ""
                                Dim objDR As DbDataReader = Nothing
                                Dim strError As String = String.Empty


                                If Me.DBConnection IsNot Nothing AndAlso Me.DBConnection.State = ConnectionState.Open Then

                                    If Me.ComboSql IsNot Nothing AndAlso Me.ComboSql.Length > 0 Then
                                        strCmd = Me.ComboSql

                                    ElseIf Me.Tabella IsNot Nothing AndAlso Me.Tabella.Length > 0 Then
                                        strCmd = "SELECT * FROM " & Me.Tabella
                                        If Me.WhereComboInit IsNot Nothing AndAlso Me.WhereComboInit.Length > 0 Then
                                            strCmd = strCmd & " " & Me.WhereComboInit
                                        End If

                                    End If

                                    If strCmd.Length > 0 Then
                                        If EcForwardOnly(objDR, strCmd, Me.DBConnection, strError) = eDataErr.daoNormal Then
                                            Dim objCFGDR As DbDataReader = Nothing
                                            Dim strCFGError As String = String.Empty
                                            Dim strDBDicField As String = String.Empty
                                            ' The display column is the Field of the first
                                            ' GridCols row for this grid, in Order sequence. A
                                            ' non-empty Alias replaces it. Without such a row
                                            ' nothing is looked up.
                                            If EcForwardOnly(objCFGDR, "SELECT * FROM GridCols WHERE Grid='" & Replace(Me.ComboCFGGrid, "'", "''") & "' ORDER BY [Order]", Me.CFGConnection, strCFGError) = eDataErr.daoNormal AndAlso objCFGDR.Read() Then
                                                strDBDicField = objCFGDR("Field")
                                                If objCFGDR("Alias") & "" <> "" Then
                                                    strDBDicField = objCFGDR("Alias")
                                                End If
                                            End If
                                            EcObjClose(objCFGDR)

                                            Do While strDBDicField.Length > 0 AndAlso objDR.Read
                                                If value = objDR.Item(Me.ValueMember) Then
                                                    objValueToShow = objDR.Item(strDBDicField)
                                                    Exit Do
                                                End If
                                            Loop
                                        End If
                                        EcObjClose(objDR)
                                    End If
                                End If
                            ElseIf Me.ComboType = comboInitType.ComboDataTable AndAlso mobjDataTable IsNot Nothing Then
                                ' The first matching row wins, and the first combo column gives
                                ' the value.
                                For Each objRow As DataRow In mobjDataTable.Rows
                                    If value = objRow(Me.ValueMember) Then objValueToShow = objRow(Me.ColonneCombo(0).Field) : Exit For
                                Next
                            End If
                        Else
                            ' Other cells show the value itself.
                            objValueToShow = value
                        End If


                        ' Nothing and DBNull become 0, 0 or empty text, depending on TextType. A
                        ' value that CDbl or CLng cannot convert raises an exception; the Catch at
                        ' the end absorbs it, leaving what the base paint drew.
                        If mintTextType = uecText.eTxtType.ecTxtDecimal Then
                            If objValueToShow Is Nothing OrElse IsDBNull(objValueToShow) Then
                                .TextD = 0.0
                            Else
                                .TextD = CDbl(objValueToShow)
                            End If
                        ElseIf mintTextType = uecText.eTxtType.ecTxtLong Then
                            If objValueToShow Is Nothing OrElse IsDBNull(objValueToShow) Then
                                .TextL = 0
                            Else
                                .TextL = CLng(objValueToShow)
                            End If
                        ElseIf mintTextType = uecText.eTxtType.ecTxtText Then
                            If objValueToShow Is Nothing OrElse IsDBNull(objValueToShow) Then
                                .TextS = ""
                            Else
                                .TextS = CStr(objValueToShow)
                            End If
                        End If
                        .Image = Me.mobjImage
                        ' Selected cells use the selection colours for both the normal and the
                        ' read-only pair, so a read-only cell still looks selected. Other cells
                        ' use the cell colours and this cell's read-only pair.
                        If Me.Selected Then
                            .ForeColor = cellStyle.SelectionForeColor
                            .BackColor = cellStyle.SelectionBackColor

                            .ReadOnlyBackColor = cellStyle.SelectionBackColor
                            .ReadOnlyForeColor = cellStyle.SelectionForeColor
                        Else
                            .ForeColor = cellStyle.ForeColor
                            .BackColor = cellStyle.BackColor

                            .ReadOnlyBackColor = mobjReadOnlyBackColor
                            .ReadOnlyForeColor = mobjReadOnlyForeColor
                        End If
                    End With

                    ' A new bitmap the size of the drawn area is created, filled from the
                    ' offscreen control and disposed on every paint.
                    objBMP = New Bitmap(cellCurrBounds.Width, cellCurrBounds.Height)
                    Dim objCellImageRect As New Rectangle(0, 0, cellCurrBounds.Width, cellCurrBounds.Height)
                    Dim rectDestination As Rectangle

                    If objCellImageRect.Width > 0 AndAlso objCellImageRect.Height > 0 Then
                        ' DrawToBitmap renders the offscreen control into the bitmap, which is
                        ' then copied pixel for pixel to the cell area worked out above.
                        mobjPaintingCell.DrawToBitmap(objBMP, objCellImageRect)
                        ' On Unix the children are drawn again by DrawChildrenToBitmap.
                        If EcBase.InstalledOS() = EcBase.eInstalledOS.Unix Then DrawChildrenToBitmap(mobjPaintingCell, objBMP)
                        rectDestination = New Rectangle(cellCurrBounds.Location, cellCurrBounds.Size)
                        graphics.DrawImage(objBMP, rectDestination, objCellImageRect, GraphicsUnit.Pixel)
                    End If
                    objBMP.Dispose()
                Else
                    ' Plain-text path. With gray-on-disable, both the normal and the selection
                    ' colours become the system control and gray text colours.
                    If blmGrayOnDisable Then
                        cellStyle.SelectionBackColor = SystemColors.Control
                        cellStyle.BackColor = SystemColors.Control
                        cellStyle.SelectionForeColor = SystemColors.GrayText
                        cellStyle.ForeColor = SystemColors.GrayText
                    End If
                    ' Here the base draws the text itself, from the formatted value given by
                    ' GetFormattedValue.
                    MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
                End If

                ' After either path, the grid's InvokeCellFormatting receives this cell's column,
                ' row, raw value, ValueType and style. The guard keeps a paint started from that
                ' call from invoking it again. Reading ValueType here can run a query for SQL
                ' combos.
                If Not mblmInvokingCellFormatting Then
                    Me.mblmInvokingCellFormatting = True
                    DirectCast(Me.DataGridView, UecDataGridView).InvokeCellFormatting(New DataGridViewCellFormattingEventArgs(Me.ColumnIndex, Me.RowIndex, value, Me.ValueType, cellStyle))
                    Me.mblmInvokingCellFormatting = False
                End If

            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Mono's DrawToBitmap paints a control without its children, and a text box with no window
        ''' draws neither its alignment nor its colour: the children are drawn here, a text box's
        ''' text with TextRenderer.
        ''' </summary>
        Friend Shared Sub DrawChildrenToBitmap(ByVal ctl As Control, ByVal bmp As Bitmap)
            ' Only direct children of the control are visited, and each visible one is drawn at
            ' its own Bounds within the bitmap.
            For Each objChild As Control In ctl.Controls
                If objChild.Visible AndAlso TypeOf objChild Is TextBox Then
                    Using objG As Graphics = Graphics.FromImage(bmp)
                        ' TextAlign indexes the array: the Left, Right and Center values of
                        ' HorizontalAlignment map to the flags Left, Right and HorizontalCenter,
                        ' in that order.
                        TextRenderer.DrawText(objG, objChild.Text, objChild.Font, objChild.Bounds, objChild.ForeColor, (New TextFormatFlags() {TextFormatFlags.Left, TextFormatFlags.Right, TextFormatFlags.HorizontalCenter})(CType(objChild, TextBox).TextAlign))
                    End Using
                ElseIf objChild.Visible Then
                    ' Other visible children draw themselves into their bounds.
                    objChild.DrawToBitmap(bmp, objChild.Bounds)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Accetta il valore del controllo di editing e chiude il controllo
        ''' </summary>
        ''' <remarks></remarks>
        Friend Sub CheckBeginEditActions()
            ' Does nothing when no editor is attached.
            If mobjUecTextControl IsNot Nothing Then
                mobjUecTextControl.CheckBeginEditActions()
            End If
        End Sub
#Region "Non Saranno più usati alla cancellazione di .Tipo"
        ''' <summary>
        ''' Sets up a decimal cell in one call: right-aligned, with two decimals by default, so
        ''' 1234.5 shows as 1234.50. Read-only goes through UecReadOnly, which repaints the cell.
        ''' </summary>
        Public Sub SetDecimal(Optional ByVal vstrTextFormat As String = "0.00", Optional ByVal vintCmdType As uecText.eCmdType = uecText.eCmdType.ecCmdNone, Optional ByVal vblnReadOnly As Boolean = False, Optional ByVal vstrDisplayValue As String = Nothing)
            TextType = uecText.eTxtType.ecTxtDecimal
            TextAlign = HorizontalAlignment.Right
            TextFormat = vstrTextFormat
            CommandType = vintCmdType
            UecReadOnly = vblnReadOnly
            DisplayValue = vstrDisplayValue
        End Sub
        ''' <summary>
        ''' Whole-number variant: right-aligned with format 0 by default, so the value is rounded as
        ''' CLng does.
        ''' </summary>
        Public Sub SetInteger(Optional ByVal vstrTextFormat As String = "0", Optional ByVal vintCmdType As uecText.eCmdType = uecText.eCmdType.ecCmdNone, Optional ByVal vblnReadOnly As Boolean = False, Optional ByVal vstrDisplayValue As String = Nothing)
            TextType = uecText.eTxtType.ecTxtLong
            TextAlign = HorizontalAlignment.Right
            TextFormat = vstrTextFormat
            CommandType = vintCmdType
            UecReadOnly = vblnReadOnly
            DisplayValue = vstrDisplayValue
        End Sub
        ''' <summary>
        ''' Text variant: left-aligned, with an empty format.
        ''' </summary>
        Public Sub SetText(Optional ByVal vstrTextFormat As String = "", Optional ByVal vintCmdType As uecText.eCmdType = uecText.eCmdType.ecCmdNone, Optional ByVal vblnReadOnly As Boolean = False, Optional ByVal vstrDisplayValue As String = Nothing)
            TextType = uecText.eTxtType.ecTxtText
            TextAlign = HorizontalAlignment.Left
            TextFormat = vstrTextFormat
            CommandType = vintCmdType
            UecReadOnly = vblnReadOnly
            DisplayValue = vstrDisplayValue
        End Sub
#End Region
#End Region
#Region "Proprietà"
        ''' <summary>
        ''' Restituisce il tipo del controllo di editing
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property EditType() As System.Type
            Get
                ' The grid creates an editor of this type for each edit, and
                ' InitializeEditingControl casts to it.
                Return GetType(UecTextControl)
            End Get
        End Property

        Public Overrides ReadOnly Property FormattedValueType() As System.Type
            Get
                ' Every return path of GetFormattedValue gives a String, which matches this type.
                Return GetType(String)
            End Get
        End Property

        Public Overrides ReadOnly Property ValueType() As System.Type
            Get
                ' blnFound starts True, so outside the combo branches the type stays String
                ' whatever TextType is. The TextType fallback applies only when a query branch has
                ' no command, fails or returns no row.
                Dim blnFound As Boolean = True
                Dim objValueType As Type = GetType(String)
                If Me.CommandType = uecText.eCmdType.ecCmdComboList AndAlso Me.ValueMember IsNot Nothing AndAlso Me.ValueMember.Length > 0 AndAlso Me.ComboType = comboInitType.ComboObjList AndAlso mobjObjectList IsNot Nothing AndAlso GetObjValue(mobjObjectList, "Count", Nothing) > 0 Then
                    Dim objUserObject(0) As Object
                    objUserObject(0) = 0
                    ' Object list: the type of the first item's ValueMember member.
                    Return GetObjValue(GetObjValue(mobjObjectList, "Item", objUserObject), Me.ValueMember, Nothing).GetType()

                ElseIf Me.CommandType = uecText.eCmdType.ecCmdComboList AndAlso Me.ValueMember IsNot Nothing AndAlso Me.ValueMember.Length > 0 AndAlso Me.ComboType = comboInitType.ComboSelect AndAlso Me.DBConnection IsNot Nothing AndAlso Me.DBConnection.State = ConnectionState.Open Then
                    Dim strCmd As String = ""
                    Dim objDR As DbDataReader = Nothing
                    Dim strError As String = String.Empty

                    If Me.ComboSql IsNot Nothing AndAlso Me.ComboSql.Length > 0 Then
                        strCmd = Me.ComboSql

                    ElseIf Me.Tabella IsNot Nothing AndAlso Me.Tabella.Length > 0 Then
                        strCmd = "SELECT * FROM " & Me.Tabella
                        If Me.WhereComboInit IsNot Nothing AndAlso Me.WhereComboInit.Length > 0 Then
                            strCmd = strCmd & " " & Me.WhereComboInit
                        End If

                    End If

                    If strCmd.Length > 0 Then
                        ' SQL: the type of the ValueMember column in the first row of the query.
                        ' The query runs again every time this property is read.
                        If EcForwardOnly(objDR, strCmd, Me.DBConnection, strError) = eDataErr.daoNormal AndAlso objDR.Read() Then
                            objValueType = objDR.Item(Me.ValueMember).GetType()
                        Else
                            blnFound = False
                        End If
                        EcObjClose(objDR)
                    Else
                        blnFound = False
                    End If

                ElseIf Me.CommandType = uecText.eCmdType.ecCmdComboList AndAlso Me.ValueMember IsNot Nothing AndAlso Me.ValueMember.Length > 0 AndAlso Me.ComboType = comboInitType.ComboDBCFG AndAlso Me.DBConnection IsNot Nothing AndAlso Me.DBConnection.State = ConnectionState.Open AndAlso Me.CFGConnection IsNot Nothing AndAlso Me.CFGConnection.State = ConnectionState.Open Then
                    Dim strCmd As String = ""
                    Dim objDR As DbDataReader = Nothing
                    Dim strError As String = String.Empty

                    If Me.ComboSql IsNot Nothing AndAlso Me.ComboSql.Length > 0 Then
                        strCmd = Me.ComboSql

                    ElseIf Me.Tabella IsNot Nothing AndAlso Me.Tabella.Length > 0 Then
                        strCmd = "SELECT * FROM " & Me.Tabella
                        If Me.WhereComboInit IsNot Nothing AndAlso Me.WhereComboInit.Length > 0 Then
                            strCmd = strCmd & " " & Me.WhereComboInit
                        End If

                    End If

                    If strCmd.Length > 0 Then
                        ' Same as the SQL branch, except that CFGConnection also has to be open.
                        If EcForwardOnly(objDR, strCmd, Me.DBConnection, strError) = eDataErr.daoNormal AndAlso objDR.Read() Then
                            objValueType = objDR.Item(Me.ValueMember).GetType()
                        Else
                            blnFound = False
                        End If
                        EcObjClose(objDR)
                    Else
                        blnFound = False
                    End If
                End If

                ' Fallback: Double for decimal cells, Long for long cells, String otherwise.
                If Not blnFound Then
                    Select Case mintTextType
                        Case uecText.eTxtType.ecTxtDecimal
                            objValueType = GetType(Double)
                        Case uecText.eTxtType.ecTxtLong
                            objValueType = GetType(Long)
                        Case Else
                            objValueType = GetType(String)
                    End Select
                End If
                Return objValueType
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultNewRowValue() As Object
            Get
                Select Case mintTextType
                    Case uecText.eTxtType.ecTxtDecimal
                        ' New rows start with zero in the cell's format, for example 0.00 with
                        ' format 0.00, or with empty text for text cells. The value is a string in
                        ' every case.
                        Return 0.0.ToString(mstrTextFormat)
                    Case uecText.eTxtType.ecTxtLong
                        Return 0L.ToString(mstrTextFormat)
                    Case uecText.eTxtType.ecTxtText
                        Return String.Empty
                    Case Else
                        Return String.Empty
                End Select
            End Get
        End Property

        Public Overrides Property MaxInputLength() As Integer
            Get
                Return MyBase.MaxInputLength
            End Get
            Set(ByVal value As Integer)
                ' While editing, the new limit reaches the open editor at once.
                If mblnEditing AndAlso mobjUecTextControl IsNot Nothing Then
                    mobjUecTextControl.MaxLength = value
                End If
                MyBase.MaxInputLength = value
            End Set
        End Property
        ''' <summary>
        ''' Ritorna il controllo interno
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property InternalControl() As UecTextControl
            Get
                ' Nothing outside edit mode.
                Return mobjUecTextControl
            End Get
        End Property
        ''' <summary>
        ''' Tipo di controllo
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property TextType() As uecText.eTxtType
            Get
                Return mintTextType
            End Get
            Set(ByVal value As uecText.eTxtType)
                mintTextType = value
            End Set
        End Property
        ''' <summary>
        ''' Comando associato
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property CommandType() As uecText.eCmdType
            Get
                Return mintCommandType
            End Get
            Set(ByVal value As uecText.eCmdType)
                mintCommandType = value
            End Set
        End Property
        ''' <summary>
        ''' importa la modalità sola lettura
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property UecReadOnly() As Boolean
            Get
                Return mblnReadOnly
            End Get
            Set(ByVal value As Boolean)
                ' Separate from the base ReadOnly. The cell is repainted so that Paint applies or
                ' drops the read-only colours.
                mblnReadOnly = value
                If Me.DataGridView IsNot Nothing Then
                    Me.DataGridView.InvalidateCell(Me)
                End If
            End Set
        End Property
        Public Property ReadOnlyBackColor() As Color
            Get
                Return mobjReadOnlyBackColor
            End Get
            Set(ByVal value As Color)
                ' Forwarded to an open editor, and then the cell is repainted.
                If mblnEditing AndAlso mobjUecTextControl IsNot Nothing Then
                    mobjUecTextControl.ReadOnlyBackColor = value
                End If
                mobjReadOnlyBackColor = value
                If Me.DataGridView IsNot Nothing Then
                    Me.DataGridView.InvalidateCell(Me)
                End If
            End Set
        End Property
        Public Property ReadOnlyForeColor() As Color
            Get
                Return mobjReadOnlyForeColor
            End Get
            Set(ByVal value As Color)
                ' Not forwarded and not repainted, so it takes effect at the next paint or edit.
                mobjReadOnlyForeColor = value
            End Set
        End Property
        ''' <summary>
        ''' Proprietà per la connessione
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property DBConnection() As DbConnection
            Get
                Return mobjConnection
            End Get
            Set(ByVal value As DbConnection)
                ' Must be open for the SQL and configuration lookups in formatting, painting and
                ' ValueType; its state is checked on every use.
                mobjConnection = value
            End Set
        End Property
        ''' <summary>
        ''' Proprietà Colonne Combo
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ColonneCombo() As ArrayList
            Get
                Return mlstCols
            End Get
            Set(ByVal value As ArrayList)
                ' The first entry's Field names the shown column in lookups. The object-list and
                ' DataTable lookups need at least one entry to find a column.
                mlstCols = value
            End Set
        End Property
        ''' <summary>
        ''' Tabella per il caricamento della combo
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Tabella() As String
            Get
                Return mstrTabella
            End Get
            Set(ByVal value As String)
                mstrTabella = value
            End Set
        End Property
        ''' <summary>
        ''' Numero di items visibili se si tratta di combo
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property MaxDropDownItems() As Integer
            Get
                Return mintDropDownItems
            End Get
            Set(ByVal value As Integer)
                ' Copied to the editor when editing starts.
                mintDropDownItems = value
            End Set
        End Property
        ''' <summary>
        ''' Proprietà che indica se il DropDownWith é uguale alla larghezza del controllo
        ''' </summary>
        ''' <remarks></remarks>
        Public Property DropDownWidthAsControlWidth As Boolean

        ''' <summary>
        ''' DataTable per il caricamento della combo
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property DataTable() As DataTable
            Get
                Return mobjDataTable
            End Get
            Set(ByVal value As DataTable)
                mobjDataTable = value
            End Set
        End Property
        ''' <summary>
        ''' Lista object
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ObjList() As Object
            Get
                Return mobjObjectList
            End Get
            Set(ByVal value As Object)
                mobjObjectList = value
            End Set
        End Property
        ''' <summary>
        ''' campo valore (nelle combo)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ValueMember() As String
            Get
                Return mstrValueMember
            End Get
            Set(ByVal value As String)
                mstrValueMember = value
            End Set
        End Property
        ''' <summary>
        ''' Proprietà per l'init delle combo
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ComboType() As comboInitType
            Get
                Return mintComboInitType
            End Get
            Set(ByVal value As comboInitType)
                mintComboInitType = value
            End Set
        End Property
        ''' <summary>
        ''' Immagine del pulsante
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ButtonImage() As Image
            Get
                Return mobjImage
            End Get
            Set(ByVal value As Image)
                mobjImage = value
            End Set
        End Property
        ''' <summary>
        ''' Valore minimo
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property MinValue() As Single
            Get
                Return msngMinimumValue
            End Get
            Set(ByVal value As Single)
                ' Setting a limit marks it as given, and it cannot be unset afterwards. Reading a
                ' limit that was never set gives 0.
                msngMinimumValue = value
                mblnMinSet = True
            End Set
        End Property
        ''' <summary>
        ''' Valore massimo
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property MaxValue() As Single
            Get
                Return msngMaximumValue
            End Get
            Set(ByVal value As Single)
                msngMaximumValue = value
                mblnMaxSet = True
            End Set
        End Property
        ''' <summary>
        ''' Proprietà che indica l'allineamento del testo
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property TextAlign() As HorizontalAlignment
            Get
                Return mobjHorizontalAlignment
            End Get
            Set(ByVal value As HorizontalAlignment)
                ' Also sets the cell style's alignment to the matching middle alignment, so the
                ' plain-text paint path aligns the same way as the editor.
                mobjHorizontalAlignment = value
                Select Case value
                    Case HorizontalAlignment.Left
                        Me.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                    Case HorizontalAlignment.Right
                        Me.Style.Alignment = DataGridViewContentAlignment.MiddleRight
                    Case HorizontalAlignment.Center
                        Me.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                End Select
            End Set
        End Property
        ''' <summary>
        ''' Formato del testo
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property TextFormat() As String
            Get
                Return mstrTextFormat
            End Get
            Set(ByVal value As String)
                ' Read by GetFormattedValue, ParseFormattedValue, DefaultNewRowValue, Paint and
                ' the editor. A Nothing format gives the general numeric format.
                mstrTextFormat = value
            End Set
        End Property
        Public Property SelectedValue() As Object
            Get
                Return mobjSelectedValue
            End Get
            Set(ByVal value As Object)
                ' The key is kept even outside combo-list mode.
                mobjSelectedValue = value
                ' In combo-list mode Value follows the key. Setting 7 stores 7, raises the guard,
                ' and writes Value, which SetValue passes straight to the base store; then the
                ' guard is lowered.
                If Me.CommandType = uecText.eCmdType.ecCmdComboList AndAlso Me.ValueMember IsNot Nothing AndAlso Me.ValueMember.Length > 0 Then
                    mblnSettingSelectedValue = True
                    Me.Value = value
                    mblnSettingSelectedValue = False
                End If
            End Set
        End Property
        ''' <summary>
        ''' Query del combo
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ComboSql() As String
            Get
                Return mstrComboSQL
            End Get
            Set(ByVal value As String)
                ' Forwarded to an open editor at once, even when empty.
                If mobjUecTextControl IsNot Nothing Then
                    mobjUecTextControl.ComboSql = value
                End If
                mstrComboSQL = value
            End Set
        End Property
        ''' <summary>
        ''' Campo visibile se si tratta di combo
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property DisplayMember() As String
            Get
                Return mstrDisplayMember
            End Get
            Set(ByVal value As String)
                mstrDisplayMember = value
            End Set
        End Property
        Public Property DisplayValue() As String
            Get
                Return mstrDisplayValue
            End Get
            Set(ByVal value As String)
                ' Forwarded to an open editor, and the cell is repainted because read-only cells
                ' show this text.
                If mobjUecTextControl IsNot Nothing Then
                    mobjUecTextControl.DisplayValue = value
                End If
                mstrDisplayValue = value
                If Me.DataGridView IsNot Nothing Then
                    Me.DataGridView.InvalidateCell(Me)
                End If
            End Set
        End Property
        ''' <summary>
        ''' Where clause costante per il caricamento della combo
        ''' sarà aggiunta alla query "select * from TABLE"
        ''' poi alla query usa der la proprietà combo query
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property WhereComboInit() As String
            Get
                Return mstrWhereComboInit
            End Get
            Set(ByVal value As String)
                ' Used only when ComboSql is empty and Tabella is set.
                mstrWhereComboInit = value
            End Set
        End Property
        ''' <summary>
        ''' Connessione alle informazioni del DB
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property CFGConnection() As DbConnection
            Get
                ' Must be open for ComboDBCFG lookups, where it serves only the GridCols query.
                Return mobjCFGConnection
            End Get
            Set(ByVal value As DbConnection)
                mobjCFGConnection = value
            End Set
        End Property
        ''' <summary>
        ''' Identifica il gruppo definito per l'applicazione corrente e per l'autorizzazione associata al logon
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ComboCFGGrid() As String
            Get
                Return mstrGrid
            End Get
            Set(ByVal value As String)
                ' Its single quotes are doubled before it goes into the GridCols query.
                mstrGrid = value
            End Set
        End Property
        ''' <summary>
        ''' Imposta il controllo custom per le combo
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property CustomComboCtrl() As ICustomComboCtrl
            Get
                Return mctlCustomComboCtrl
            End Get
            Set(ByVal value As ICustomComboCtrl)
                ' Handed to the editor each time editing starts.
                mctlCustomComboCtrl = value
            End Set
        End Property
        ''' <summary>
        ''' Imposta/legge lo stato del combo
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property DroppedDown() As Boolean
            Get
                ' False outside edit mode, and setting it then has no effect.
                If mobjUecTextControl IsNot Nothing Then
                    Return mobjUecTextControl.DroppedDown
                Else
                    Return False
                End If
            End Get
            Set(ByVal value As Boolean)
                If mobjUecTextControl IsNot Nothing Then
                    mobjUecTextControl.DroppedDown = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' Imposta/Legge se quando il valore cambia deve essere sollevato l'evento CellValueChanged
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property RaiseValueChangedOnTextChanged() As Boolean
            Get
                Return mblnRaiseValueChangedOnTextChanged
            End Get
            Set(ByVal value As Boolean)
                ' Read by the editor's TextChanged handler on each change.
                mblnRaiseValueChangedOnTextChanged = value
            End Set
        End Property

#End Region
#Region "Eventi"
        Private Sub mobjUecTextControl_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mobjUecTextControl.TextChanged
            ' When the property is on, every text change of the editor raises CellValueChanged,
            ' keystroke by keystroke.
            If mblnRaiseValueChangedOnTextChanged Then
                Me.RaiseCellValueChanged(New DataGridViewCellEventArgs(Me.ColumnIndex, Me.RowIndex))
            End If
        End Sub

        Private Sub mobjUecTextControl_CommandClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mobjUecTextControl.CommandClick
            ' The editor's read-only state is copied back first, so a command that changes it
            ' shows in the cell's later paints and edits.
            Me.mblnReadOnly = mobjUecTextControl.ReadOnly
            ' The grid must be a UecDataGridView, and it receives the click with this cell's
            ' coordinates.
            Dim objParent As UecDataGridView = CType(Me.DataGridView, UecDataGridView)
            objParent.OnCommandClick(Me, New DataGridViewCellEventArgs(Me.ColumnIndex, Me.RowIndex))
        End Sub
#End Region

        ''' <summary>
        ''' Where combo rows come from: an in-memory DataTable, an object list, a table query on
        ''' DBConnection, or a query whose display column is read from GridCols through
        ''' CFGConnection.
        ''' </summary>
        Public Enum comboInitType
            ComboDataTable
            ComboObjList
            ComboSelect
            ComboDBCFG
        End Enum

    End Class
End Namespace
