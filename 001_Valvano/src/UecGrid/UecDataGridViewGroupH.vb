' Extends the grid with a band of group captions drawn across the top of the column header row,
' each caption spanning a run of consecutive columns, and carries that band into copied HTML, CSV
' and text. Groups sit in CellGroups, keyed by the Name of their first column; the add, remove and
' clear methods edit it and repaint. The Paint handler draws the band, hgroupHeight pixels high,
' and the CellPainting handler redraws each column header below it. The Invalidated handler first
' picks visual-style or flat drawing by setting vsRender. The constructor and the overrides keep
' header height fixed, header text bottom-aligned and user reordering off while groups are
' enabled.
Imports System.ComponentModel
Imports Valvano.UecGrid
Imports System.IO
Imports System.Text
Imports System.Windows.Forms.VisualStyles

Namespace UecGrid
  Public Class UecDataGridViewGroupH
    Inherits UecDataGridView
    ''' <summary>
    ''' One group: its caption and how many columns it covers, counted by index from its first
    ''' column with hidden ones included.
    ''' </summary>
    Private Class clsIntString
      Private _Text As String
      Private _Num As Integer
      Public Property Text As String
        Get
          Return _Text
        End Get
        Set(value As String)
          _Text = value
        End Set
      End Property
      Public Property Num As Integer
        Get
          Return _Num
        End Get
        Set(value As Integer)
          _Num = value
        End Set
      End Property

      Public Sub New(vstrText As String, vintNum As Integer)
        Text = vstrText
        Num = vintNum
      End Sub
    End Class
    ''' <summary>
    ''' Each column Name can start at most one group; a key that matches no column draws nothing and
    ''' adds nothing to copies.
    ''' </summary>
    Private CellGroups As New Dictionary(Of String, clsIntString)
    Private hgroupHeight As Integer
    ''' <summary>
    ''' Nothing selects flat drawing with the header cell style colours; otherwise themed header
    ''' drawing is used.
    ''' </summary>
    Private vsRender As VisualStyleRenderer = Nothing
    Private mGroupHeaderHeightFactor As Double = 1.5
    Private mEnableGroupHeader As Boolean = True
    Private mEnableHeadersVisualStylesEdges As Boolean = False
    Public Sub New()
      UpdateGroupHeight()
      ' Without DisableResizing the grid could resize the header row to fit its text and change
      ' the height that the band and the header text share.
      ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
      ' Bottom alignment keeps header text in the part of the cell below the band.
      ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter
      AddHandler CellPainting, AddressOf dataGridView_CellPainting
      AddHandler Paint, AddressOf dataGridView_Paint
      AddHandler Scroll, AddressOf dataGridView_Scroll
      AddHandler ColumnWidthChanged, AddressOf dataGridView_ColumnWidthChanged
    End Sub
    <Description("Altezza header di gruppo, in proporzione al font della griglia"), _
    Category("EcAspetto")> _
    Public Property [GroupHeaderHeightFactor]() As Double
      Get
        Return mGroupHeaderHeightFactor
      End Get
      Set(value As Double)
        ' Values outside 1 to 100 are ignored without error.
        If value >= 1 AndAlso value <= 100 Then
          mGroupHeaderHeightFactor = value
          UpdateGroupHeight()
          Invalidate()
        End If
      End Set
    End Property
    <Description("Se true attiva la visualizzazione del doppio header per le colonne"), _
    Category("EcAspetto")> _
    Public Property EnableGroupHeader() As Boolean
      Get
        Return mEnableGroupHeader
      End Get
      Set(value As Boolean)
        If value <> mEnableGroupHeader Then
          mEnableGroupHeader = value
          Invalidate()
        End If
      End Set
    End Property
    <Description("Se EnableHeadersVisualStyles=true disegna i bordi in modalità VS in modo più marcato rispetto al default"), _
    Category("EcAspetto")> _
    Public Property EnableHeadersVisualStylesEdges() As Boolean
      Get
        Return mEnableHeadersVisualStylesEdges
      End Get
      Set(value As Boolean)
        If value <> mEnableHeadersVisualStylesEdges Then
          mEnableHeadersVisualStylesEdges = value
          Invalidate()
        End If
      End Set
    End Property
    ''' <summary>
    ''' Adding again for the same first column replaces the caption and span, so no duplicate forms;
    ''' neither the column name nor the span is checked, and the result is always True.
    ''' </summary>
    Public Function ColumnsHeaderGroupAdd(vstrFirstCol As String, vstrGroupName As String, vintGroupLenght As Integer) As Boolean
      If Not CellGroups.ContainsKey(vstrFirstCol) Then
        CellGroups.Add(vstrFirstCol, New clsIntString(vstrGroupName, vintGroupLenght))
      Else
        Dim oCellGroup As clsIntString = CellGroups(vstrFirstCol)
        oCellGroup.Text = vstrGroupName
        oCellGroup.Num = vintGroupLenght
      End If
      Invalidate()
      Return True
    End Function
    ''' <summary>
    ''' Returns False, with no repaint, when no group starts at that column.
    ''' </summary>
    Public Function ColumnsHeaderGroupRemove(vstrFirstCol As String) As Boolean
      If CellGroups.ContainsKey(vstrFirstCol) Then
        CellGroups.Remove(vstrFirstCol)
        Invalidate()
        Return True
      Else
        Return False
      End If
    End Function
    Public Sub ColumnsHeaderGroupClear()
      CellGroups.Clear()
      Invalidate()
    End Sub
    Private Sub UpdateGroupHeight()
      ' Setting FontHeight to -1 makes the control take it again from the current Font. Example: a
      ' font height of 13 and a factor of 1.5 give 19.5, stored as 20 by the Integer conversion.
      FontHeight = -1
      hgroupHeight = Me.FontHeight * GroupHeaderHeightFactor
    End Sub
    ''' <summary>
    ''' Builds one header line for copied CSV or text. Each copied column (visible, from vintFirst
    ''' to vintLast) adds exactly one separator. A group puts its caption after its first separator
    ''' and counts only its copied columns. The first separator stands for the row-header field and
    ''' goes when none was copied. With A visible, group "G" over B and C, D visible, a row-header
    ''' field and ",": ",,G,,". On any error it returns "", so no header line is added.
    ''' </summary>
    Private Function createTxtGroupHeader(vcSepChar As Char, vintFirst As Integer, vintLast As Integer, vblnRowHeader As Boolean) As String
      Try
        Dim strRet As String = ""
        Dim j As Integer = 0
        ' j advances by the span, so the columns inside a group are consumed by the group and
        ' never add a separator of their own.
        While j < Me.Columns.Count
          Dim iColspan As Integer = 1
          If CellGroups.ContainsKey(Me.Columns(j).Name) Then
            iColspan = CellGroups.Item(Me.Columns(j).Name).Num
            Dim vc As Integer = 0
            ' Members past the last column are skipped; only visible members between vintFirst and
            ' vintLast count.
            For i As Integer = 0 To iColspan - 1
              If j + i < Me.Columns.Count Then
                If j + i >= vintFirst AndAlso j + i <= vintLast AndAlso Me.Columns(j + i).Visible = True Then vc += 1
              End If
            Next
            ' Example: a span of 3 with two members copied gives separator, caption, separator, so
            ' the group fills two fields.
            If vc > 0 Then strRet &= vcSepChar & CellGroups.Item(Me.Columns(j).Name).Text & If(vc > 1, New String(vcSepChar, vc - 1), "")
          Else
            If j >= vintFirst AndAlso j <= vintLast AndAlso Me.Columns(j).Visible = True Then strRet &= vcSepChar
          End If
          j += iColspan
        End While
        If Not vblnRowHeader AndAlso strRet.Length > 0 Then strRet = strRet.Substring(1)
        Return strRet & Environment.NewLine
      Catch ex As Exception
        Return ""
      End Try
    End Function
    Private Sub InvalidateColHeadersRect()
      Try
        Dim r As Rectangle = Me.DisplayRectangle
        ' The height is capped at the header row so only the header strip is repainted; any error
        ' is swallowed.
        If r.Height > Me.ColumnHeadersHeight Then r.Height = Me.ColumnHeadersHeight
        Me.Invalidate(r)
      Catch ex As Exception
      End Try
    End Sub
    Private Sub dataGridView_ColumnWidthChanged(sender As Object, e As DataGridViewColumnEventArgs)
      If EnableGroupHeader Then
        Dim r As Rectangle = Me.DisplayRectangle
        ' A width change moves group boundaries, so the top band of the display area, one band
        ' high, is repainted.
        r.Height = hgroupHeight
        Me.Invalidate(r)
      End If
    End Sub
    Private Sub dataGridView_Scroll(sender As Object, e As ScrollEventArgs)
      If EnableGroupHeader Then
        Dim r As Rectangle = Me.DisplayRectangle
        ' Scrolling shifts columns under the band, which has to be redrawn at the new offsets.
        r.Height = hgroupHeight
        Me.Invalidate(r)
      End If
    End Sub
    Private Sub UecDatagridviewGroupH_Invalidated(sender As Object, e As InvalidateEventArgs) Handles Me.Invalidated
      ' Runs on every invalidation, ahead of the repaint it requests. The renderer is built once
      ' and reused, and it is dropped, falling back to flat drawing, when header visual styles are
      ' off, unsupported or fail. With groups disabled, vsRender is left as it is and is not used.
      If EnableGroupHeader Then
        Try
          If Me.EnableHeadersVisualStyles AndAlso VisualStyleRenderer.IsSupported AndAlso VisualStyleRenderer.IsElementDefined(VisualStyleElement.Header.Item.Normal) Then
            If vsRender Is Nothing Then vsRender = New VisualStyleRenderer(VisualStyleElement.Header.Item.Normal)
          Else
            vsRender = Nothing
          End If
        Catch ex As Exception
          vsRender = Nothing
        End Try
      End If

    End Sub
    Private Sub dataGridView_Paint(sender As Object, e As PaintEventArgs)
      If Not EnableGroupHeader Then Return
      Dim gridPen As New Pen(Me.GridColor)
      Dim bg As New SolidBrush(Me.ColumnHeadersDefaultCellStyle.BackColor)
      Dim brush As New SolidBrush(Me.ColumnHeadersDefaultCellStyle.ForeColor)
      Dim stringFormat As New StringFormat()
      stringFormat.Alignment = StringAlignment.Center
      stringFormat.LineAlignment = StringAlignment.Center
      stringFormat.Trimming = StringTrimming.Character
      ' Captions stay on one line and are cut at a character boundary when wider than their span.
      stringFormat.FormatFlags = StringFormatFlags.NoWrap
      Dim i As Integer = 0
      ' Each pass draws one cell of the band: a whole group, or a single ungrouped column with an
      ' empty caption so the band stays continuous.
      While i < Me.Columns.Count
        Dim sHeader As String = Me.Columns(i).Name
        Dim colOffset As Integer = 0
        Dim iColspan As Integer = 1
        Dim stxt As String = ""
        ' The visible part of column i's header cell; its width is 0 when the column is hidden or
        ' scrolled out of view.
        Dim rect As Rectangle = Me.GetCellDisplayRectangle(i, -1, True)
        If CellGroups.ContainsKey(sHeader) Then
          Dim vcell As clsIntString = CellGroups(sHeader)
          ' When the first member is hidden or off screen, the band starts at the first later
          ' member that shows; its width is still 0 here and comes only from colOffset.
          If Not Me.Columns(i).Visible OrElse rect.Width = 0 Then
            For j = 1 To vcell.Num - 1
              If i + j < Me.Columns.Count AndAlso Me.Columns(i + j).Visible Then
                Dim rect2 As Rectangle = Me.GetCellDisplayRectangle(i + j, -1, True)
                If rect2.Width > 0 Then
                  rect.X = rect2.X
                  rect.Y = rect2.Y
                  Exit For
                End If
              End If
            Next
          End If
          stxt = vcell.Text
          iColspan = vcell.Num
          ' Adds the shown widths of the other members; hidden or off-screen ones add 0. Example:
          ' a first member 80 pixels wide and others of 60 and 0 give a 140-pixel cell.
          For j = 1 To vcell.Num - 1
            If i + j < Me.Columns.Count Then
              colOffset += Me.GetCellDisplayRectangle(i + j, -1, True).Width
            End If
          Next
        End If
        rect.Width += colOffset
        ' One pixel higher than the band, matching the hgroupHeight + 1 offset that CellPainting
        ' uses below it.
        rect.Height = hgroupHeight + 1
        ' A group or column with nothing on screen draws nothing.
        If rect.Width > 0 Then
          Dim f As New Font(Me.ColumnHeadersDefaultCellStyle.Font, FontStyle.Bold)
          If vsRender Is Nothing Then
            ' Moved one pixel left so its left border falls on the right border line of the cell
            ' before it.
            rect.X -= 1
            e.Graphics.FillRectangle(bg, rect)
            e.Graphics.DrawRectangle(gridPen, rect)
            e.Graphics.DrawString(stxt, f, brush, rect, stringFormat)
          Else
            'disegno stile VS
            Dim r2 As Rectangle = rect
            vsRender.DrawBackground(e.Graphics, r2)
            If EnableHeadersVisualStylesEdges Then
              r2.Width += 1
              r2.Height += 1
              vsRender.DrawEdge(e.Graphics, r2, Edges.Right Or Edges.Bottom, EdgeStyle.Etched, EdgeEffects.Flat)
            End If
            rect.X -= 1
            e.Graphics.DrawLine(gridPen, rect.Left, rect.Top, rect.Right, rect.Top)
            ' The outer left line is drawn only over column index 0, and only when there are no
            ' row headers to border it.
            If i = 0 AndAlso Not Me.RowHeadersVisible Then e.Graphics.DrawLine(gridPen, rect.Left, rect.Top, rect.Left, rect.Bottom)
            ' The caption colour comes from the theme, not from the header cell style.
            Dim vbrush As New SolidBrush(vsRender.GetColor(ColorProperty.TextColor))
            e.Graphics.DrawString(stxt, f, vbrush, rect, stringFormat) : vbrush.Dispose()
          End If
          f.Dispose()
        End If
        ' Skips the other members of the group, which this pass already covered.
        i += iColspan
      End While

      stringFormat.Dispose()
      gridPen.Dispose()
      bg.Dispose()
      brush.Dispose()
    End Sub
    Private Sub dataGridView_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs)
      If Not EnableGroupHeader Then Return
      ' Only column header cells are handled; the top-left corner cell and data cells paint as
      ' usual.
      If e.RowIndex <> -1 OrElse e.ColumnIndex <= -1 Then Return
      Dim gridPen As New Pen(Me.GridColor)
      Dim rect As Rectangle = e.CellBounds
      ' Example: a 50-pixel header with a 20-pixel band gives a rect starting 21 pixels down and
      ' 29 high; the top part is left to the Paint handler.
      rect.Y += hgroupHeight + 1
      rect.Height = e.CellBounds.Height - hgroupHeight - 1
      ' The index of the first visible column, or -1 when there is none, so the outer left line
      ' goes on the leftmost shown header.
      Dim firstVisibleColumnIndex As Integer = If(Me.Columns.GetFirstColumn(DataGridViewElementStates.Visible) Is Nothing, -1, Me.Columns.GetFirstColumn(DataGridViewElementStates.Visible).Index)
      If vsRender Is Nothing Then
        'disegno default
        Dim bg As New SolidBrush(Me.ColumnHeadersDefaultCellStyle.BackColor)
        e.Graphics.FillRectangle(bg, rect)
        ' Shrunk by one so the right and bottom lines fall inside the cell bounds.
        rect.Width -= 1
        rect.Height -= 1
        e.Graphics.DrawLine(gridPen, rect.Left, rect.Bottom, rect.Right, rect.Bottom)
        e.Graphics.DrawLine(gridPen, rect.Right, rect.Top, rect.Right, rect.Bottom)
        If e.ColumnIndex = firstVisibleColumnIndex AndAlso Not Me.RowHeadersVisible Then e.Graphics.DrawLine(gridPen, rect.Left, rect.Top, rect.Left, rect.Bottom)
        bg.Dispose()
      Else
        'disegno stile VS
        Dim r As Rectangle = rect
        vsRender.DrawBackground(e.Graphics, r)
        If EnableHeadersVisualStylesEdges Then
          r.Height += 1 : r.Width += 1
          vsRender.DrawEdge(e.Graphics, r, Edges.Right Or Edges.Bottom, EdgeStyle.Etched, EdgeEffects.Flat)
        End If
        rect.Width -= 1
        rect.Height -= 1
        e.Graphics.DrawLine(gridPen, rect.Left, rect.Bottom, rect.Right, rect.Bottom)
        If e.ColumnIndex = firstVisibleColumnIndex AndAlso Not Me.RowHeadersVisible Then e.Graphics.DrawLine(gridPen, rect.Left, rect.Top, rect.Left, rect.Bottom)
      End If
      gridPen.Dispose()
      'ridisegno il testo dell'header per evitare disposizioni centraliz, vincolando alla parte inferiore come disegnato
      ' Mono centres the text in the whole cell whatever rect is: it is moved down to the centre of rect.
      If EcBase.InstalledOS() = EcBase.eInstalledOS.Unix Then e.Graphics.TranslateTransform(0, (hgroupHeight + 1) \ 2)
      ' PaintContent draws the header content inside rect only; Handled stops the grid's own
      ' header painting, which would fill the whole cell.
      e.PaintContent(rect) : e.Handled = True
      ' Undoes the shift so later drawing on the same Graphics is not offset.
      If EcBase.InstalledOS() = EcBase.eInstalledOS.Unix Then e.Graphics.TranslateTransform(0, -((hgroupHeight + 1) \ 2))
    End Sub
    Protected Overrides Sub OnColumnHeadersHeightSizeModeChanged(e As DataGridViewAutoSizeModeEventArgs)
      ' Any switch away from DisableResizing while groups are enabled is reverted; the
      ' reassignment runs this method again, which then passes it through.
      If EnableGroupHeader Then If ColumnHeadersHeightSizeMode <> DataGridViewColumnHeadersHeightSizeMode.DisableResizing Then ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
      MyBase.OnColumnHeadersHeightSizeModeChanged(e)
    End Sub
    Protected Overrides Sub OnColumnHeadersDefaultCellStyleChanged(e As EventArgs)
      If EnableGroupHeader Then
        ' Top and middle alignments move to the bottom on the same side, and NotSet moves to
        ' bottom centre, keeping header text under the band.
        Select Case ColumnHeadersDefaultCellStyle.Alignment
          Case DataGridViewContentAlignment.TopCenter, DataGridViewContentAlignment.MiddleCenter
            ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter
          Case DataGridViewContentAlignment.TopLeft, DataGridViewContentAlignment.MiddleLeft
            ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomLeft
          Case DataGridViewContentAlignment.TopRight, DataGridViewContentAlignment.MiddleRight
            ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomRight
          Case DataGridViewContentAlignment.NotSet
            ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter
        End Select
      End If
      MyBase.OnColumnHeadersDefaultCellStyleChanged(e)
    End Sub
    Protected Overrides Sub OnAllowUserToOrderColumnsChanged(e As EventArgs)
      ' The band is laid out by column index, which user reordering would stop matching the shown
      ' order, so reordering is switched back off while groups are enabled.
      If EnableGroupHeader AndAlso AllowUserToOrderColumns Then AllowUserToOrderColumns = False
      MyBase.OnAllowUserToOrderColumnsChanged(e)
    End Sub
    Protected Overrides Sub OnClientSizeChanged(e As EventArgs)
      MyBase.OnClientSizeChanged(e)
      ' A size change can bring more of the header into view, so the header strip is repainted.
      If EnableGroupHeader Then InvalidateColHeadersRect()
    End Sub
    ''' <summary>
    ''' Adds the group row to the copied HTML, CSV and text, over the copied header row and its
    ''' columns only. The base result is returned unchanged when nothing is copied, groups are off,
    ''' or no header row was copied.
    ''' </summary>
    Public Overrides Function GetClipboardContent() As DataObject
      Dim od As DataObject = MyBase.GetClipboardContent

      If od Is Nothing OrElse Not EnableGroupHeader OrElse ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText Then Return od

      ' The base copies the visible columns from the first to the last one holding a selected cell.
      Dim intFirst As Integer = Me.Columns.Count, intLast As Integer = -1
      For Each objCell As DataGridViewCell In Me.SelectedCells
        ' Hidden cells are ignored; with no visible selected cell, intFirst stays past the last
        ' column and intLast stays at -1, so no column counts as copied.
        If objCell.Visible Then intFirst = Math.Min(intFirst, objCell.ColumnIndex) : intLast = Math.Max(intLast, objCell.ColumnIndex)
      Next
      Dim blnHeader As Boolean = False
      Dim blnRowHeader As Boolean = False
      Try
        Dim objHtml As Object = od.GetData(DataFormats.Html)
        ' .NET gives the HTML as a UTF-8 byte stream, Mono as a string; it goes back the same way.
        If objHtml IsNot Nothing AndAlso (TypeOf objHtml Is MemoryStream OrElse TypeOf objHtml Is String) Then
          Dim strHtml As String = If(TypeOf objHtml Is String, objHtml, Encoding.UTF8.GetString(CType(objHtml, MemoryStream).GetBuffer))
          'recupero il CF_HTML
          Dim iStartHeader As Integer = strHtml.IndexOf("<!--StartFragment-->", StringComparison.InvariantCultureIgnoreCase)
          ' Without the fragment markers the HTML is left as copied. The catch below keeps the
          ' original HTML, and CSV and text get no group line, as no copied header row is seen.
          If iStartHeader < 0 Then Throw New System.IndexOutOfRangeException
          iStartHeader += "<!--StartFragment-->".Length
          Dim iEndHtml As Integer = strHtml.IndexOf("<!--EndFragment-->", StringComparison.InvariantCultureIgnoreCase) - 1
          If iEndHtml <= 0 Then Throw New System.IndexOutOfRangeException
          'estraggo
          Dim strFrag As String = strHtml.Substring(iStartHeader, (iEndHtml - iStartHeader - 1))
          Dim intTHEAD As Integer = strFrag.IndexOf("<THEAD>", StringComparison.InvariantCultureIgnoreCase)
          ' Only a fragment with a THEAD, the copied header row, is changed. Everything up to and
          ' including the original THEAD tag is replaced, and the group row becomes the first
          ' header row.
          If intTHEAD >= 0 Then
            intTHEAD += "<THEAD>".Length
            ' One header cell more than the copied columns is the row header's corner.
            Dim strTH As String = strFrag.Substring(intTHEAD, strFrag.IndexOf("</THEAD>", intTHEAD, StringComparison.InvariantCultureIgnoreCase) - intTHEAD)
            ' Splitting on </TH> gives one part more than there are header cells. Example: three
            ' copied columns and four header cells mean a row-header cell was copied.
            blnRowHeader = Split(strTH, "</TH>", , CompareMethod.Text).Length - 1 > Me.Columns.Cast(Of DataGridViewColumn).Count(Function(c) c.Visible AndAlso c.Index >= intFirst AndAlso c.Index <= intLast)
            blnHeader = True
            Dim strHead As String = "<TABLE><THEAD><TR>"
            ' The blank first cell sits over the row-header column.
            If blnRowHeader Then strHead &= "<TH>&nbsp;</TH>"
            Dim i As Integer = 0
            While i < Me.Columns.Count
              'aggiunge un group header
              Dim iColspan As Integer = 1
              If CellGroups.ContainsKey(Me.Columns(i).Name) Then
                iColspan = CellGroups.Item(Me.Columns(i).Name).Num
                Dim vc As Integer = 0
                For j = 0 To iColspan - 1
                  If i + j < Me.Columns.Count Then
                    If i + j >= intFirst AndAlso i + j <= intLast AndAlso Me.Columns(i + j).Visible = True Then vc += 1
                  End If
                Next
                ' colspan counts only the copied columns of the group.
                If vc > 0 Then strHead &= String.Format("<TH colspan=""{0}"">{1}</TH>", vc, CellGroups.Item(Me.Columns(i).Name).Text)
              Else
                ' An ungrouped copied column gets a blank cell so captions stay over their own
                ' columns.
                If i >= intFirst AndAlso i <= intLast AndAlso Me.Columns(i).Visible = True Then strHead &= "<TH>&nbsp;</TH>"
              End If
              i += iColspan
            End While
            strHead &= "</TR>" & strFrag.Substring(intTHEAD)

            'utilizzo il formatting del CF_HTML da Microsoft: http://msdn.microsoft.com/en-us/library/aa767917(VS.85).aspx
            Const HEADER As String = "Version:1.0{0}StartHTML:{{0:000000}}{0}EndHTML:{{1:000000}}{0}StartFragment:{{2:000000}}{0}EndFragment:{{3:000000}}{0}"
            Const HTML_START As String = "<HTML><HEAD>{0}<meta http-equiv=""Content-Type"" content=""text/html; charset={1}"">{0}</HEAD><BODY>{0}<!--StartFragment-->"
            Const HTML_END As String = "<!--EndFragment--></BODY></HTML>"
            Dim lineBreak As String = vbCrLf
            Dim format As String = String.Format(HEADER, lineBreak)
            ' The header is first formatted with zeros to measure its byte length; every offset is
            ' padded to six digits, so the length stays the same once the real values fill in.
            Dim dummyPrefix As String = String.Format(format, 0, 0, 0, 0)
            Dim encoding As Encoding = Encoding.UTF8
            Dim htmlStartString As String = String.Format(HTML_START, vbCrLf, encoding.WebName)
            Dim htmlEndString As String = HTML_END
            Dim prefixByteCount As Integer = encoding.GetByteCount(dummyPrefix)
            Dim htmlStartLength As Integer = encoding.GetByteCount(htmlStartString)
            Dim htmlFragmentLength As Integer = encoding.GetByteCount(strHead)
            Dim htmlEndLength As Integer = encoding.GetByteCount(htmlEndString)

            ' Offsets are UTF-8 byte counts: StartHTML comes right after the header, StartFragment
            ' after HTML_START, EndFragment before HTML_END, and EndHTML at the end.
            Dim clipPrefix As String = String.Format(format, prefixByteCount, (prefixByteCount + htmlStartLength + htmlFragmentLength + htmlEndLength), _
                (prefixByteCount + htmlStartLength), (prefixByteCount + htmlStartLength + htmlFragmentLength))

            Dim completeString As String = clipPrefix & htmlStartString & strHead & htmlEndString
            Dim utf8Bytes As Byte() = encoding.GetBytes(completeString)
            Dim stream As New MemoryStream(utf8Bytes)
            ' Written back as the type it was read in, a string if it came as a string and a UTF-8
            ' stream otherwise; True lets it be converted to other formats.
            od.SetData(DataFormats.Html, True, If(TypeOf objHtml Is String, CObj(completeString), stream))
          End If
        End If
      Catch ex As Exception
      End Try

      ' Text formats get a group line only when the HTML showed a copied header row; the line is
      ' prepended, comma-separated for CSV and tab-separated for plain text.
      If blnHeader AndAlso od.ContainsText(TextDataFormat.CommaSeparatedValue) Then
        Dim txtClip As String = od.GetText(TextDataFormat.CommaSeparatedValue)
        txtClip = createTxtGroupHeader(",", intFirst, intLast, blnRowHeader) & txtClip
        od.SetText(txtClip, TextDataFormat.CommaSeparatedValue)
      End If
      If blnHeader AndAlso od.ContainsText(TextDataFormat.Text) Then
        Dim txtClip As String = od.GetText(TextDataFormat.Text)
        txtClip = createTxtGroupHeader(vbTab, intFirst, intLast, blnRowHeader) & txtClip
        od.SetText(txtClip, TextDataFormat.Text)
      End If

      Return od

    End Function
  End Class
End Namespace
