' Saves the layout of a report form into the Report table of an OLE DB database, one row per
' element, so the layout can be rebuilt from data later. Each routine first deletes the rows
' stored under the form's name and then inserts fresh ones through a DaoLoad builder:
' SqlLoadClear, a series of SqlLoad column/value pairs, then SqlFormatInsert, whose SQL goes to
' DaoObj.EcSqlExec. LoadReport handles forms laid out as GroupBox sections holding labels and
' pictures. LoadTable handles a form with an optional title label and a grid. Both close the form
' when they finish.
Imports System.Windows.Forms

Public Module EcRtfLoad

    ''' <summary>
    ''' Rebuilds the stored rows for frmRpt from its GroupBoxes and the Label and PictureBox
    ''' controls directly inside them; controls of other types, and controls outside any GroupBox,
    ''' are not saved. The frame and child keys are gathered first, then sorted, and their sorted
    ''' position becomes each row's OrderBy.
    ''' </summary>
    Public Sub LoadReport(ByRef frmRpt As Form, ByVal dbRpt As OleDb.OleDbConnection)
        ' Any error is shown through EcMsg and the code carries on at the next statement, so one
        ' bad control or failed insert does not stop the rest.
        On Error GoTo Err_
        Dim i As Integer
        Dim obj As Control
        Dim ob As Control
        Dim ctrl As String
        Dim cProg As String
        Dim SqlRes As String

        ' Keyed store of the collected controls; adding a key that is already present raises an
        ' error, which the handler reports.
        Dim objControls As New Collection
        Dim objLoad As New DaoLoad
        Dim Msg As New EcMsg
        ' The ListBox is never shown; it holds the keys so that setting Sorted can order them.
        Dim lstItem As New ListBox

        'elimino precedente report
        DaoObj.EcSqlExec(dbRpt, "DELETE * FROM Report WHERE Report='" & Replace(frmRpt.Name, "'", "''") & "'")
        'raccolta dati
        For Each obj In frmRpt.Controls
            Select Case TypeName(obj)
                Case "GroupBox"
                    ' The frame's key is its name from the fourth character on, e.g. "grpHead1"
                    ' gives "Head1".
                    cProg = Mid(obj.Name, 4)
                    objControls.Add(obj, cProg)
                    lstItem.Items.Add(cProg)
                    For Each ob In obj.Controls
                        Select Case TypeName(ob)
                            Case "Label"
                                ' Key is the bottom edge and left edge, each padded to six digits,
                                ' after the section name, then a running count that keeps keys
                                ' unique; e.g. Top 40, Height 15, Left 8 as the fourth item gives
                                ' "000055-000008-000003". Padding makes the text sort match the numeric
                                ' order, so controls come out bottom-to-top, then left-to-right
                                ' within a frame.
                                ctrl = Format(ob.Top + ob.Height, "000000") & "-" & Format(ob.Left, "000000") & "-" & Format(lstItem.Items.Count, "000000")
                                ' Each child key starts with its frame's key, so after sorting a
                                ' frame is followed by its own children.
                                cProg = Mid(obj.Name, 4)
                                objControls.Add(ob, cProg & ctrl)
                                lstItem.Items.Add(cProg & ctrl)
                            Case "PictureBox"
                                ctrl = Format(ob.Top + ob.Height, "000000") & "-" & Format(ob.Left, "000000") & "-" & Format(lstItem.Items.Count, "000000")
                                cProg = Mid(obj.Name, 4)
                                objControls.Add(ob, cProg & ctrl)
                                lstItem.Items.Add(cProg & ctrl)
                        End Select
                    Next
            End Select
        Next

        'fase caricamento
        With objLoad
            ' Turning Sorted on orders the keys already added as text; "Head1" sorts before
            ' "Head1000055-..." because it is a prefix of it.
            lstItem.Sorted = True
            For i = 0 To lstItem.Items.Count - 1
                ' The sorted key fetches its control back from the Collection.
                ob = objControls(lstItem.Items(i))
                .SqlLoadClear()
                .SqlLoad("Report", frmRpt.Name)
                ' Section is the first five characters of the key, so it equals the frame key when
                ' that key is five characters long, and a frame's children share it.
                .SqlLoad("Section", Microsoft.VisualBasic.Left(lstItem.Items(i), 5))
                .SqlLoad("Name", ob.Name)
                Select Case TypeName(ob)
                    Case "Label"
                        ' OrderBy is the sorted position, so stored rows follow the key order
                        ' built above.
                        .SqlLoad("OrderBy", i)
                        .SqlLoad("Type", "Label")
                        .SqlLoad("LeftX", ob.Left)
                        .SqlLoad("Width", ob.Width)
                        .SqlLoad("TopY", ob.Top)
                        .SqlLoad("Height", ob.Height)
                        .SqlLoad("FontName", ob.Font.Name)
                        ' Font size is stored doubled, e.g. 10 becomes 20.
                        .SqlLoad("FontSize", ob.Font.Size * 2)
                        ' Style flags are stored as 1 or 0.
                        .SqlLoad("FontBold", IIf(ob.Font.Bold, 1, 0))
                        .SqlLoad("FontItalic", IIf(ob.Font.Italic, 1, 0))
                        .SqlLoad("FontUnderline", IIf(ob.Font.Underline, 1, 0))
                        .SqlLoad("SuperSub", ob.Cursor, VariantType.Integer)
                        ' Colors are stored as OLE integers, with red in the low byte, e.g. pure
                        ' red becomes 255.
                        .SqlLoad("ForeColor", ColorTranslator.ToOle(ob.ForeColor))
                        .SqlLoad("BackColor", ColorTranslator.ToOle(ob.BackColor))
                        .SqlLoad("DataField", ob.AccessibleName, VariantType.String)
                        .SqlLoad("Caption", ob.Text)
                        .SqlLoad("Format", ob.Tag, VariantType.String)
                        .SqlLoad("Link", ob.AccessibleDescription, VariantType.String)
                        .SqlLoad("Language", 0)
                        Dim ctrllbl As Label = ob
                        ' TextAlign is stored as its enum number, e.g. TopLeft is 1 and
                        ' MiddleCenter is 32.
                        .SqlLoad("Alignment", ctrllbl.TextAlign)
                    Case "PictureBox"
                        .SqlLoad("OrderBy", i)
                        .SqlLoad("Type", "Picture")
                        .SqlLoad("LeftX", ob.Left)
                        .SqlLoad("Width", ob.Width)
                        .SqlLoad("TopY", ob.Top)
                        .SqlLoad("Height", ob.Height)
                        .SqlLoad("FontName", ob.Font.Name)
                        .SqlLoad("FontSize", ob.Font.Size * 2)
                        .SqlLoad("Link", ob.AccessibleDescription, VariantType.String)
                        .SqlLoad("Caption", ob.Tag, VariantType.String)
                    Case "GroupBox"
                        ' Frames all get OrderBy 0, so their place comes from the sorted keys
                        ' rather than this column.
                        .SqlLoad("OrderBy", 0)
                        .SqlLoad("Type", "Frame")
                        ' Frame rows reuse generic columns: Cursor goes to PageBeforeAfter (a Cursor
                        ' object has no number, so 0), Anchor to SuperSub, and Enabled to Alignment
                        ' (0 enabled, 1 disabled).
                        .SqlLoad("PageBeforeAfter", ob.Cursor, VariantType.Integer)
                        .SqlLoad("Height", ob.Height)
                        .SqlLoad("DataField", ob.Tag, VariantType.String)
                        .SqlLoad("Alignment", IIf(ob.Enabled, 0, 1))
                        .SqlLoad("SuperSub", ob.Anchor)
                End Select
                SqlRes = .SqlFormatInsert("Report")
                ' In this routine the result of every insert is passed to EcMsg.
                Msg.Message(DaoObj.EcSqlExec(dbRpt, SqlRes))
            Next
        End With
        ' The form is closed once its rows are written.
        frmRpt.Close()
        Exit Sub
Err_:
        Msg.Message(Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Stores a grid-style report for frmRpt as a fixed set of rows in section "Grid": a Data row,
    ''' an optional title label, one row for the grid itself, then a Header row and a Column row for
    ''' each grid column.
    ''' </summary>
    Public Sub LoadTable(ByRef frmRpt As Form, ByVal dbRpt As OleDb.OleDbConnection)
        On Error GoTo Err_
        Dim i As Integer
        Dim lbl As Label
        Dim grid As DataGridView
        Dim colimn As DataGridViewColumn
        Dim style As DataGridViewCellStyle

        Dim objLoad As New DaoLoad
        Dim Msg As New EcMsg

        'elimino precedente report
        DaoObj.EcSqlExec(dbRpt, "DELETE * FROM Report WHERE Report='" & Replace(frmRpt.Name, "'", "''") & "'")
        Dim SqlRes As String
        With objLoad
            .SqlLoadClear()
            .SqlLoad("Report", frmRpt.Name)
            .SqlLoad("Section", "Grid")
            ' Fixed OrderBy values place Data at 0, the title at 1 and the grid at 2, ahead of the
            ' column rows numbered from 100.
            .SqlLoad("OrderBy", 0)
            .SqlLoad("Type", "Data")
            .SqlLoad("Name", "Data")
            .SqlLoad("Caption", "")
            SqlRes = .SqlFormatInsert("Report")
            DaoObj.EcSqlExec(dbRpt, SqlRes)
            ' The title row is written only when IsKey reports a control named lblTitle on the
            ' form.
            If IsKey(frmRpt.Controls, "lblTitle") Then
                lbl = frmRpt.Controls("lblTitle")
                .SqlLoadClear()
                .SqlLoad("Report", frmRpt.Name)
                .SqlLoad("Section", "Grid")
                .SqlLoad("OrderBy", 1)
                .SqlLoad("Type", "Label")
                .SqlLoad("Name", lbl.Name)
                .SqlLoad("DataField", lbl.AccessibleName, VariantType.String)
                .SqlLoad("Caption", lbl.Text)
                .SqlLoad("Format", lbl.Tag, VariantType.String)
                .SqlLoad("Link", lbl.AccessibleDescription, VariantType.String)
                .SqlLoad("LeftX", lbl.Left)
                .SqlLoad("Width", lbl.Width)
                .SqlLoad("TopY", lbl.Top)
                .SqlLoad("Height", lbl.Height)
                .SqlLoad("FontName", lbl.Font.Name)
                .SqlLoad("FontSize", lbl.Font.Size * 2)
                .SqlLoad("FontBold", IIf(lbl.Font.Bold, 1, 0))
                .SqlLoad("FontItalic", IIf(lbl.Font.Italic, 1, 0))
                .SqlLoad("FontUnderline", IIf(lbl.Font.Underline, 1, 0))
                .SqlLoad("ForeColor", ColorTranslator.ToOle(lbl.ForeColor))
                .SqlLoad("BackColor", ColorTranslator.ToOle(lbl.BackColor))
                .SqlLoad("Alignment", lbl.TextAlign)
                .SqlLoad("SuperSub", lbl.Cursor, VariantType.Integer)
                .SqlLoad("Language", 0)
                SqlRes = .SqlFormatInsert("Report")
                DaoObj.EcSqlExec(dbRpt, SqlRes)
            End If
            ' The grid is looked up by the fixed name grdRpt.
            grid = frmRpt.Controls("grdRpt")
            .SqlLoadClear()
            .SqlLoad("Report", frmRpt.Name)
            .SqlLoad("Section", "Grid")
            .SqlLoad("OrderBy", 2)
            .SqlLoad("Type", "Grid")
            .SqlLoad("Name", grid.Name)
            .SqlLoad("Index", 0)
            .SqlLoad("LeftX", grid.Left)
            ' The grid row reuses generic columns: Width holds the column count rather than a
            ' pixel width.
            .SqlLoad("Width", grid.ColumnCount)
            .SqlLoad("TopY", grid.Top)
            ' Height takes the first row's height, so the grid needs at least one row; otherwise
            ' the error goes to the handler.
            .SqlLoad("Height", grid.Rows.Item(0).Height)
            If grid.ColumnHeadersVisible Then
                ' Alignment holds the header height when headers are shown and 0 when they are
                ' hidden.
                .SqlLoad("Alignment", grid.ColumnHeadersHeight)
            Else
                .SqlLoad("Alignment", 0)
            End If
            ' SuperSub holds the grid's border style as a number.
            .SqlLoad("SuperSub", grid.BorderStyle)
            SqlRes = .SqlFormatInsert("Report")
            DaoObj.EcSqlExec(dbRpt, SqlRes)
            For i = 0 To grid.ColumnCount - 1
                colimn = grid.Columns(i)
                ' Header rows take their font, colors and alignment from the header cell's
                ' inherited style.
                style = colimn.HeaderCell.InheritedStyle
                .SqlLoadClear()
                .SqlLoad("Report", frmRpt.Name)
                .SqlLoad("Section", "Grid")
                ' Headers and columns are interleaved, e.g. column 3 gets header 106 and column
                ' 107, so each header comes just before its column.
                .SqlLoad("OrderBy", i * 2 + 100)
                .SqlLoad("Type", "Header")
                .SqlLoad("Name", colimn.Name)
                .SqlLoad("Index", i)
                .SqlLoad("Width", colimn.Width)
                .SqlLoad("Caption", colimn.HeaderText)
                .SqlLoad("Language", 0)
                .SqlLoad("FontName", style.Font.Name)
                .SqlLoad("FontSize", style.Font.Size * 2)
                .SqlLoad("FontBold", IIf(style.Font.Bold, 1, 0))
                .SqlLoad("FontItalic", IIf(style.Font.Italic, 1, 0))
                .SqlLoad("FontUnderline", IIf(style.Font.Underline, 1, 0))
                .SqlLoad("ForeColor", ColorTranslator.ToOle(style.ForeColor))
                .SqlLoad("BackColor", ColorTranslator.ToOle(style.BackColor))
                ' Alignment is stored as the DataGridViewContentAlignment number, e.g. MiddleLeft
                ' is 16.
                .SqlLoad("Alignment", style.Alignment)
                SqlRes = .SqlFormatInsert("Report")
                DaoObj.EcSqlExec(dbRpt, SqlRes)
                ' Mono's column InheritedStyle is the column's own style alone: the grid's fills what it lacks.
                style = New DataGridViewCellStyle(grid.DefaultCellStyle) : style.ApplyStyle(colimn.InheritedStyle)
                .SqlLoadClear()
                .SqlLoad("Report", frmRpt.Name)
                .SqlLoad("Section", "Grid")
                .SqlLoad("OrderBy", i * 2 + 101)
                .SqlLoad("Type", "Column")
                .SqlLoad("Name", colimn.Name)
                .SqlLoad("Index", i)
                .SqlLoad("Width", colimn.Width)
                ' The column's field name is read from its ToolTipText.
                .SqlLoad("DataField", colimn.ToolTipText)
                .SqlLoad("Format", style.Format)
                .SqlLoad("FontName", style.Font.Name)
                .SqlLoad("FontSize", style.Font.Size * 2)
                .SqlLoad("FontBold", IIf(style.Font.Bold, 1, 0))
                .SqlLoad("FontItalic", IIf(style.Font.Italic, 1, 0))
                .SqlLoad("FontUnderline", IIf(style.Font.Underline, 1, 0))
                .SqlLoad("ForeColor", ColorTranslator.ToOle(style.ForeColor))
                .SqlLoad("BackColor", ColorTranslator.ToOle(style.BackColor))
                .SqlLoad("Alignment", style.Alignment)
                SqlRes = .SqlFormatInsert("Report")
                DaoObj.EcSqlExec(dbRpt, SqlRes)
            Next
        End With
        style = Nothing
        ' As in LoadReport, the form is closed after its rows are saved; errors above were
        ' reported and skipped, not raised.
        frmRpt.Close()
        Exit Sub
Err_:
        Msg.Message(Err.Description)
        Resume Next
    End Sub

End Module
