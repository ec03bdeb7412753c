' Builds an RTF document as text from a layout table called Report, reached through mdbRpt, filled
' with values from OLE DB data readers. Callers join the output of Initialize, any number of
' Report or TableParag blocks, and Terminate's closing brace, in that order. Report renders page
' and report headers, then for each data row group headers 0 to 9, the body and group footers 0 to
' 9, each through Group. Group decides whether a section prints and hands its Label and Picture
' rows to TextParag, whose static state merges items into paragraphs across calls. mblnPageInit
' and mblnPageAfter carry pending page breaks between sections, and events let the caller supply
' text, translations, pictures, column values and error decisions.
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices

Public Class EcRTF
    '*** Eventi ***

    Public Event OnPicBox(ByRef recRpt As System.Data.OleDb.OleDbDataReader, ByRef recData As System.Data.OleDb.OleDbDataReader)
    ''' <summary>
    ''' Raised by TextParag for a Label without DataField when its caption is empty or its Link is
    ''' set, and for a Label with DataField only when the field value is not null and Link is set;
    ''' whatever the handler leaves in rvntCaption then goes through FormatStr.
    ''' </summary>
    Public Event OnText(ByRef recRpt As System.Data.OleDb.OleDbDataReader, ByRef recData As System.Data.OleDb.OleDbDataReader, ByRef rvntCaption As String)
    ''' <summary>
    ''' Raised by TableParag for each visible data cell whose Column row has an empty DataField;
    ''' rvntCaption starts as an empty string and the handler's value is formatted with the column's
    ''' Format.
    ''' </summary>
    Public Event OnColumn(ByVal vstrReport As String, ByVal vstrColumn As String, ByRef recData As System.Data.OleDb.OleDbDataReader, ByRef rvntCaption As Object)
    ''' <summary>
    ''' Raised when a Label or a grid Header row has Language greater than zero, with that number
    ''' and the caption, so the handler can replace the caption before it is formatted.
    ''' </summary>
    Public Event OnTrasl(ByVal vlngID As Integer, ByRef rvntCaption As String)
    ''' <summary>
    ''' Raised by Group with the section's OrderBy 0 row before the section prints; rblnPageBefore
    ''' set here decides whether a page break comes first, but only once something has already been
    ''' printed.
    ''' </summary>
    Public Event OnGroup(ByRef recRpt As System.Data.OleDb.OleDbDataReader, ByRef recData As System.Data.OleDb.OleDbDataReader, ByVal vstrSection As String, ByRef rblnPageBefore As Boolean)
    ''' <summary>
    ''' Raised by ErrorCls with the composed message: Retry in rintResult makes the failing routine
    ''' run the failing statement again, another non-zero value makes it go on with the next
    ''' statement, and zero leaves the choice to a message box.
    ''' </summary>
    Public Event OnError(ByVal vstrRoutine As String, ByVal vlngErrore As Integer, ByRef rintResult As MsgBoxResult)
    ''' <summary>
    ''' Added after the tables, the info group, the page setup and each cell definition to break the
    ''' output into lines; RTF readers skip bare CR and LF, so the rendered document does not
    ''' change.
    ''' </summary>
    Private Const RTF_DEBUG As String = vbCrLf
    ''' <summary>
    ''' Opens the document group that Terminate closes with its single brace; \deff0 makes font 0 of
    ''' FontTable the default font.
    ''' </summary>
    Private Const RTF_START As String = "{\rtf1\ansi\deff0\deflang1040"
    Private Const RTF_END As String = "}"
    Private Const PAPER_END As String = "}"
    ''' <summary>
    ''' Becomes True once a table or a non-page section has produced text; a section asking for a
    ''' break before it gets one only when this is already True, so a break-before on the first
    ''' printed section is ignored.
    ''' </summary>
    Private mblnPageInit As Boolean
    ''' <summary>
    ''' A page break still owed: set by PageAfter or by a section whose PageBeforeAfter has bit 2,
    ''' then written and cleared by the next table or non-page section that produces text.
    ''' </summary>
    Private mblnPageAfter As Boolean
    ''' <summary>
    ''' Maps the first five letters of a font name to its number in the font table; FontTable
    ''' refills it on each Initialize and Font reads it.
    ''' </summary>
    Private mcolFontTbl As New Collection
    ''' <summary>
    ''' Connection to the layout table used by every section query; Terminate may close it and
    ''' clears it in any case.
    ''' </summary>
    Private mdbRpt As System.Data.OleDb.OleDbConnection
    ''' <summary>
    ''' Last image received through Bitmap; it is not cleared, so it stays in use until the next
    ''' assignment.
    ''' </summary>
    Private mobjBitmap As Bitmap

    '---------------
    ' Creazione RTF
    '---------------
    Public Property Database() As System.Data.OleDb.OleDbConnection
        Get
            Database = mdbRpt
        End Get
        Set(value As System.Data.OleDb.OleDbConnection)
            mdbRpt = value
        End Set
    End Property

    ''' <summary>
    ''' Lets the OnPicBox handler hand the image for the current Picture row to PictureDraw.
    ''' </summary>
    Public WriteOnly Property Bitmap() As Bitmap
        Set(Value As Bitmap)
            mobjBitmap = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the document prolog, which must come first in the output; the default sizes are in
    ''' twips, so 720 is a half-inch margin at 1440 twips an inch.
    ''' </summary>
    Public Function Initialize(ByVal dbReport As System.Data.OleDb.OleDbConnection, Optional ByVal vstrSubject As String = "Print", Optional ByVal vblnPortrait As Boolean = True, Optional ByVal vlngWidth As Integer = 11906, Optional ByVal vlngHeight As Integer = 16838, Optional ByVal vlngLeft As Integer = 720, Optional ByVal vlngRight As Integer = 720, Optional ByVal vlngTop As Integer = 720, Optional ByVal vlngBottom As Integer = 720, Optional ByVal vblnPagHeadFoot As Boolean = True) As String
        '-----------------------------------------------
        '   Prepara il database e i descrittori RTF
        '-----------------------------------------------
        'dbReport: database report
        Dim vstrRtn As String

        On Error GoTo L0
        ' Both page-break flags are reset so a new document does not open with a break left over
        ' from an earlier one.
        mblnPageAfter = False
        mblnPageInit = False
        ' A Nothing connection keeps the one set earlier through Database or a previous
        ' Initialize.
        If Not dbReport Is Nothing Then mdbRpt = dbReport
        ' FontTable rebuilds mcolFontTbl with its own six entries, so a collection given to
        ' FontTblSet before this call is replaced; fonts and colors are later referred to by
        ' index, so their tables must precede any content.
        vstrRtn = RTF_START & FontTable() & ColorTable() & InfoProp(vstrSubject) & PaperProp(vblnPortrait, vlngWidth, vlngHeight, vlngLeft, vlngRight, vlngTop, vlngBottom, vblnPagHeadFoot)
        Initialize = vstrRtn
        Exit Function

' ErrorCls returns True only for Retry, which repeats the failing statement; otherwise Resume Next
' goes on, and the returned prolog may lack the failed part.
L0:     If ErrorCls("Initialize", Err) Then Resume
        Resume Next
    End Function

    ''' <summary>
    ''' Renders one report key as an RTF group; a positive vintForceItem adds that many blank passes
    ''' after the data, a negative one pads up to its absolute value, so -5 with 3 data rows gives 2
    ''' blank passes and with 7 rows none.
    ''' </summary>
    Public Function Report(ByVal vstrKeyRpt As String, ByRef dbDatiRpt As System.Data.OleDb.OleDbConnection, ByVal vstrSqlData As String, Optional ByVal vintForceItem As Integer = 0) As String
        On Error GoTo L0
        'vstrKeyRpt: chiave da leggere in Report
        'vstrSqlData: stringa SQL per leggere i dati delle stampe dalla tabella Caption
        'vintForceItem: numero di righe da stampare. Se < 0 la sua valore assoluto e' il numero minimo di righe da stampare
        Dim vintIndex As Byte, vstrRtn As String, vstrPag As String
        ' Last value seen by each of the ten group levels, kept apart for headers and footers so
        ' each level detects its own change between rows; Group updates them by reference.
        Dim vvntHndGrp(0 To 9) As Object, vvntFtrGrp(0 To 9) As Object
        Dim i As Integer, vintNumRecData As Integer
        Dim vstrErr As String = ""

        Dim vrsData As System.Data.OleDb.OleDbDataReader = Nothing

        vstrRtn = ""
        ' Without an explicit query the SQL comes from the Caption of the key's Data section row,
        ' with quotes in the key doubled for the SQL literal.
        If vstrSqlData = "" Then
            vstrSqlData = DaoObj.SqlField(mdbRpt, "SELECT Caption FROM Report WHERE Report='" & Replace(vstrKeyRpt, "'", "''") & "' AND Section='Data'", 0, VariantType.String)
        End If
        If vstrSqlData <> "" Then
            ' A failed open only shows the message; the report is still rendered, without data
            ' rows.
            Call DaoObj.EcForwardOnly(vrsData, vstrSqlData, dbDatiRpt, vstrErr)
            If vstrErr <> "" Then
                Dim msgs As New EcMsg
                msgs.Message(vstrErr, "x", "Valvano - Report")
                msgs = Nothing
            End If
        End If
        ' An empty vstrSqlData selects the no-data path below, where vintForceItem becomes -1.
        If vrsData Is Nothing Then vstrSqlData = ""
        ' Page header, page footer and report header are built once, before the first Read, and
        ' sit ahead of the rows in the output.
        vstrPag = PageHeader(vstrKeyRpt, vrsData)
        vstrPag = vstrPag & PageFooter(vstrKeyRpt, vrsData)
        vstrPag = vstrPag & ReportHeader(vstrKeyRpt, vrsData)
        vintNumRecData = 0
        If vstrSqlData <> "" Then
            ' For each data row the ten group headers come in level order, then the body, then the
            ' ten footers; a footer level prints after the body of the row whose value differs
            ' from the one that level saw last, so it follows the first row of each group.
            While vrsData.Read
                For vintIndex = 0 To 9
                    vstrRtn = vstrRtn & GroupHeader(vintIndex, vstrKeyRpt, vrsData, vvntHndGrp(vintIndex))
                Next
                vstrRtn = vstrRtn & Body(vstrKeyRpt, vrsData)
                For vintIndex = 0 To 9
                    vstrRtn = vstrRtn & GroupFooter(vintIndex, vstrKeyRpt, vrsData, vvntFtrGrp(vintIndex))
                Next
                vintNumRecData = vintNumRecData + 1
            End While
        Else
            ' With no reader, -1 becomes 1 - 0 = 1 below, so exactly one blank pass is printed.
            vintForceItem = -1
        End If
        If vintForceItem < 0 Then vintForceItem = Math.Abs(vintForceItem) - vintNumRecData
        ' Blank passes send Nothing as data: a group level with a DataField prints only while its
        ' stored value is still empty and then stores "", so it prints once across all blank
        ' passes.
        For i = 1 To vintForceItem
            For vintIndex = 0 To 9
                vstrRtn = vstrRtn & GroupHeader(vintIndex, vstrKeyRpt, Nothing, vvntHndGrp(vintIndex))
            Next
            vstrRtn = vstrRtn & Body(vstrKeyRpt, Nothing)
            For vintIndex = 0 To 9
                vstrRtn = vstrRtn & GroupFooter(vintIndex, vstrKeyRpt, Nothing, vvntFtrGrp(vintIndex))
            Next
        Next
        ' The report footer is built after the loop has used up the reader; the outer braces keep
        ' the report's formatting from reaching whatever the caller appends next.
        vstrRtn = "{" & vstrPag & vstrRtn & ReportFooter(vstrKeyRpt, vrsData) & "}"
        Call DaoObj.EcObjClose(vrsData)
        Report = vstrRtn
        Exit Function

L0:     If ErrorCls("Report", Err) Then Resume
        Resume Next
    End Function

    ''' <summary>
    ''' Returns the brace closing the group opened by RTF_START and ends the use of the layout
    ''' connection.
    ''' </summary>
    Public Function Terminate(Optional ByVal vblnCloseDb As Boolean = True) As String
        Dim vstrRtn As String

        'closeDatabase: chiude il database del report
        '--------------------------------------------
        vstrRtn = "}"
        ' The reference is dropped even when the connection stays open, so a later Report needs
        ' Database or Initialize first.
        If vblnCloseDb Then Call DaoObj.EcObjClose(mdbRpt)
        mdbRpt = Nothing
        Terminate = vstrRtn
    End Function

    ''' <summary>
    ''' Renders a data grid as an RTF table from layout rows in OrderBy order: a Data row whose
    ''' Caption is the default query, an optional Label title, one Grid row with the table settings,
    ''' then Header and Column rows addressed by Index. Any other sequence jumps to L0 and returns
    ''' what was built so far. vintForceItem pads with empty rows as in Report; vblnPageHeader
    ''' repeats the header row on each page.
    ''' </summary>
    Public Function TableParag(ByVal vstrKeyRpt As String, ByRef dbDatiRpt As System.Data.OleDb.OleDbConnection, ByVal vstrSqlData As String, Optional ByVal vintForceItem As Integer = 0, Optional vblnPageHeader As Boolean = False) As String
        Dim vstrRtn As String, vstrErr As String = "", vintLangID As Integer, vstrCaption As String, vvntVal As Object, vsngCol As Single, vintIndex As Integer
        Dim vrsTable As System.Data.OleDb.OleDbDataReader = Nothing

        Dim vrsData As System.Data.OleDb.OleDbDataReader = Nothing

        Dim vcolDataRow As New Collection
        Dim vintNumRec As Integer

        Dim vintHeight As Short, vintAlign As Short, vintSuper As Short, vintLeftX As Short
        Dim vstrHead As String, vstrLine As String, vstrParHead As String
        Dim vvntGridHead() As tGridColumn
        Dim vvntGridData() As tGridColumn
        On Error GoTo L1
        vstrRtn = ""
        ' A failed open of the layout rows returns an empty string and leaves the page-break flags
        ' untouched.
        If DaoObj.EcForwardOnly(vrsTable, "SELECT * FROM Report WHERE Report='" & Replace(vstrKeyRpt, "'", "''") & "' ORDER BY OrderBy", mdbRpt, vstrErr) <> eDataErr.daoNormal Then GoTo L0
        vrsTable.Read()
        If vrsTable("Type") <> "Data" Then GoTo L0
        If vstrSqlData = "" Then vstrSqlData = vrsTable("Caption")
        DaoObj.EcForwardOnly(vrsData, vstrSqlData, dbDatiRpt, vstrErr)
        ' Without data rows and without forced rows the table is left out, and a pending page
        ' break stays pending.
        If Not (vrsData.HasRows Or vintForceItem <> 0) Then GoTo L0
        vrsTable.Read()
        ' An optional Label row starts the pending paragraph in TextParag; the next call writes it
        ' out.
        If vrsTable("Type") = "Label" Then
            vstrRtn = TextParag(vrsTable, vrsData, 0)
            If Not vrsTable.Read Then GoTo L0
        End If
        If vrsTable("Type") <> "Grid" Then GoTo L0
        ' Flushes the pending paragraph with the grid's TopY as section height, so space after
        ' reaches the grid: a title at TopY 100 with Height 200 ends at 300, and a grid TopY of
        ' 500 gives \sa200.
        vstrRtn = vstrRtn & TextParag(Nothing, vrsData, vrsTable("TopY"))
        ' The Grid row's Width is the column count; each Header and Column Index must fall in 0 to
        ' Width - 1 or the assignment fails into the error handler.
        ReDim vvntGridHead(vrsTable("Width") - 1)
        ReDim vvntGridData(vrsTable("Width") - 1)
        ' Grid settings: Height is the data row height, Alignment the header row height as a
        ' multiple of it (0 for no header row), SuperSub 1 draws cell borders and LeftX is the
        ' table's left offset.
        vintHeight = vrsTable("Height")
        vintAlign = vrsTable("Alignment")
        vintSuper = vrsTable("SuperSub")
        vintLeftX = vrsTable("LeftX")
        If Not vrsTable.Read Then GoTo L0
        ' At least one Header or Column row must follow the Grid row directly.
        If vrsTable("Type") <> "Header" And vrsTable("Type") <> "Column" Then GoTo L0
        ' Header and Column rows fill separate arrays, so a column without a Header row keeps
        ' structure defaults in the header array.
        Do
            vintIndex = vrsTable("Index")
            If vrsTable("Type") = "Header" Then
                vvntGridHead(vintIndex).Name = vrsTable("Name")
                vvntGridHead(vintIndex).Width = vrsTable("Width")
                vstrCaption = vrsTable("Caption")
                vintLangID = vrsTable("Language")
                If vintLangID > 0 Then RaiseEvent OnTrasl(vintLangID, vstrCaption)
                vvntGridHead(vintIndex).Field = vstrCaption
                vvntGridHead(vintIndex).Alignment = vrsTable("Alignment")
                ' The font string is built once per column and reused in each of its cells.
                vvntGridHead(vintIndex).Font = Font(vrsTable)
                vvntGridHead(vintIndex).BackColor = vrsTable("BackColor")
            Else
                vvntGridData(vintIndex).Name = vrsTable("Name")
                vvntGridData(vintIndex).Width = vrsTable("Width")
                vvntGridData(vintIndex).Field = vrsTable("DataField")
                vvntGridData(vintIndex).Format = vrsTable("Format")
                vvntGridData(vintIndex).Alignment = vrsTable("Alignment")
                vvntGridData(vintIndex).Font = Font(vrsTable)
                vvntGridData(vintIndex).BackColor = vrsTable("BackColor")
            End If
        Loop While vrsTable.Read()
        vstrHead = ""
        vstrLine = ""
        vstrParHead = ""
        ' vsngCol is the running right edge, since \cellx takes the absolute right border: LeftX
        ' 100 and widths 1000, 5 and 2000 give \cellx1100 and \cellx3100, the 5-twip column being
        ' skipped.
        vsngCol = vintLeftX
        For vintIndex = 0 To UBound(vvntGridData)
            ' Columns 10 twips wide or less are left out of both the definitions and the cells,
            ' which hides them.
            If vvntGridData(vintIndex).Width > 10 Then
                vsngCol = vsngCol + vvntGridData(vintIndex).Width
                If vintAlign > 0 Then
                    ' A header cell's vertical alignment comes from the tens digit of its
                    ' Alignment: 0 and 2 center, 1 top, 3 bottom; 32 gives 3 and \clvertalb.
                    Select Case vvntGridHead(vintIndex).Alignment \ 10
                        Case 0
                            vstrHead = vstrHead & "\clvertalc"
                        Case 1
                            vstrHead = vstrHead & "\clvertalt"
                        Case 2
                            vstrHead = vstrHead & "\clvertalc"
                        Case 3
                            vstrHead = vstrHead & "\clvertalb"
                    End Select
                    ' SuperSub 1 on the Grid row puts a single line on all four borders of each
                    ' cell.
                    If vintSuper = 1 Then
                        vstrHead = vstrHead & "\clbrdrt\brdrs"
                        vstrHead = vstrHead & "\clbrdrb\brdrs"
                        vstrHead = vstrHead & "\clbrdrl\brdrs"
                        vstrHead = vstrHead & "\clbrdrr\brdrs"
                    End If
                    ' Color returns 0, the table's automatic entry, for any back color not in the
                    ' color table.
                    vstrHead = vstrHead & "\clcbpat" & Color(vvntGridHead(vintIndex).BackColor)
                    vstrHead = vstrHead & "\cellx" & Format(Int(vsngCol), "")
                    vstrHead = vstrHead & RTF_DEBUG
                    vstrParHead = vstrParHead & "\pard\intbl"
                    ' Alignment is a horizontal value 1, 2 or 4 (left, center, right) times a band
                    ' of 1, 16 or 256; values outside these nine add no alignment keyword.
                    Select Case vvntGridHead(vintIndex).Alignment
                        Case 1, 16, 256
                            vstrParHead = vstrParHead & "\ql"
                        Case 2, 32, 512
                            vstrParHead = vstrParHead & "\qc"
                        Case 4, 64, 1024
                            vstrParHead = vstrParHead & "\qr"
                    End Select
                    vstrParHead = vstrParHead & vvntGridHead(vintIndex).Font
                    vstrParHead = vstrParHead & vvntGridHead(vintIndex).Field
                    vstrParHead = vstrParHead & "\cell" & vbCrLf
                End If 'vintAlign > 0
                ' For data cells band 16 centers vertically, band 256 puts the text at the bottom,
                ' and anything else, including 1, 2 and 4, at the top.
                Select Case vvntGridData(vintIndex).Alignment
                    Case 16, 32, 64
                        vstrLine = vstrLine & "\clvertalc"
                    Case 256, 512, 1024
                        vstrLine = vstrLine & "\clvertalb"
                    Case Else
                        vstrLine = vstrLine & "\clvertalt"
                End Select
                If vintSuper = 1 Then
                    vstrLine = vstrLine & "\clbrdrt\brdrs"
                    vstrLine = vstrLine & "\clbrdrb\brdrs"
                    vstrLine = vstrLine & "\clbrdrl\brdrs"
                    vstrLine = vstrLine & "\clbrdrr\brdrs"
                End If
                vstrLine = vstrLine & "\clcbpat" & Color(vvntGridData(vintIndex).BackColor)
                vstrLine = vstrLine & "\cellx" & Format(Int(vsngCol), "")
                vstrLine = vstrLine & RTF_DEBUG
            End If
        Next 'Colonna
        ' The header row is written only for a positive Grid Alignment, with height Alignment
        ' times Height: 2 and 300 give \trrh600; \trgaph60 sets 60 twips as half the space between
        ' cells.
        If vintAlign > 0 Then
            vstrRtn = vstrRtn & "\trowd\trgaph60"
            If vintLeftX > 0 Then vstrRtn = vstrRtn & "\trleft" & Format(Int(vintLeftX), "")
            vstrRtn = vstrRtn & "\trrh" & Format(Int(vintAlign * vintHeight), "") & RTF_DEBUG
            ' \trhdr marks the row as a header repeated at the top of each page the table spans.
            If vblnPageHeader Then vstrRtn = vstrRtn & "\trhdr"
            vstrRtn = vstrRtn & vstrHead
            vstrRtn = vstrRtn & vstrParHead
            vstrRtn = vstrRtn & "\row" & vbCrLf
        End If 'vintAlign > 0
        ' The data row definition is written once, before the first data row; each row after it
        ' carries only its cells and \row.
        vstrRtn = vstrRtn & "\trowd\trgaph60"
        If vintLeftX > 0 Then vstrRtn = vstrRtn & "\trleft" & Format(Int(vintLeftX), "")
        vstrRtn = vstrRtn & "\trrh" & Format(Int(vintHeight), "") & RTF_DEBUG
        vstrRtn = vstrRtn & vstrLine
        vintNumRec = 0
        While vrsData.Read
            For vintIndex = 0 To UBound(vvntGridData)
                If vvntGridData(vintIndex).Width > 10 Then
                    vstrRtn = vstrRtn & "\pard\intbl"
                    Select Case vvntGridData(vintIndex).Alignment
                        Case 1, 16, 256
                            vstrRtn = vstrRtn & "\ql"
                        Case 2, 32, 512
                            vstrRtn = vstrRtn & "\qc"
                        Case 4, 64, 1024
                            vstrRtn = vstrRtn & "\qr"
                    End Select
                    vstrRtn = vstrRtn & vvntGridData(vintIndex).Font
                    ' A column without DataField gets its value from OnColumn; otherwise the field
                    ' is read by name from the current row.
                    If vvntGridData(vintIndex).Field = "" Then
                        vvntVal = ""
                        RaiseEvent OnColumn(vstrKeyRpt, vvntGridData(vintIndex).Name, vrsData, vvntVal)
                    Else
                        vvntVal = vrsData(vvntGridData(vintIndex).Field)
                    End If
                    ' FormatStr applies the column Format and turns braces, backslashes, line
                    ' breaks and characters above 127 into RTF escapes.
                    vstrRtn = vstrRtn & FormatStr(vvntVal, vvntGridData(vintIndex).Format)
                    vstrRtn = vstrRtn & "\cell" & vbCrLf
                End If
            Next 'Colonna
            vstrRtn = vstrRtn & "\row" & vbCrLf
            vintNumRec = vintNumRec + 1
        End While
        ' Same padding rule as Report: -4 after 1 data row adds 3 empty rows, and a positive value
        ' adds that many.
        If vintForceItem < 0 Then vintForceItem = Math.Abs(vintForceItem) - vintNumRec
        For vintNumRec = 1 To vintForceItem
            For vintIndex = 0 To UBound(vvntGridData)
                If vvntGridData(vintIndex).Width > 10 Then
                    vstrRtn = vstrRtn & "\pard\intbl"
                    Select Case vvntGridData(vintIndex).Alignment
                        Case 1, 16, 256
                            vstrRtn = vstrRtn & "\ql"
                        Case 2, 32, 512
                            vstrRtn = vstrRtn & "\qc"
                        Case 4, 64, 1024
                            vstrRtn = vstrRtn & "\qr"
                    End Select
                    vstrRtn = vstrRtn & vvntGridData(vintIndex).Font
                    ' Empty rows get one space per cell so each cell paragraph still has content
                    ' after its font.
                    vstrRtn = vstrRtn & " "
                    vstrRtn = vstrRtn & "\cell" & vbCrLf
                End If
            Next 'Colonna
            vstrRtn = vstrRtn & "\row" & vbCrLf
        Next 'no dati
        ' Braces keep the table's formatting local; a pending break goes in front, and the flags
        ' are then set as Group does for a printed section.
        vstrRtn = "{" & vstrRtn & "}" & vbCrLf
        If mblnPageAfter Then vstrRtn = PageBreak() & vstrRtn
        mblnPageAfter = False
        mblnPageInit = True
' Reached on success and on each early exit, so both readers get closed; early exits skip the
' braces and the page-break handling.
L0:     Call DaoObj.EcObjClose(vrsTable)
        Call DaoObj.EcObjClose(vrsData)
        TableParag = vstrRtn
        Exit Function

L1:     If ErrorCls("TableParag", Err) Then Resume
        Resume Next
    End Function

    Public Function PageBreak() As String
        ' The break sits in its own group with a 10-point size and no spacing, so these settings
        ' do not carry into the following text.
        PageBreak = "{\fs20\sb0\sa0\page}"
    End Function

    Public Sub PageAfter()
        ' Nothing is written here; the next table or non-page section that produces text starts
        ' with the break.
        mblnPageAfter = True
    End Sub

    ''' <summary>
    ''' Replaces the lookup used by Font; its values are written as \f numbers, so they should refer
    ''' to fonts 0 to 5 of the fixed table from FontTable, and the next Initialize replaces it
    ''' again.
    ''' </summary>
    Public Sub FontTblSet(ByRef colTable As Collection)
        mcolFontTbl = colTable
    End Sub

    ''' <summary>
    ''' The OnPicBox handler is expected to assign Bitmap; if it does not, the image from the
    ''' previous call is used again. Width and Height of the layout row, in twips, become the target
    ''' size for the scale factors, turned into pixels at the bitmap's resolution (1440 twips an inch).
    ''' </summary>
    Public Function PictureDraw(ByRef recRpt As System.Data.OleDb.OleDbDataReader, ByRef recData As System.Data.OleDb.OleDbDataReader) As String
        RaiseEvent OnPicBox(recRpt, recData)
        ' A bitmap made in memory under Mono has no resolution (0 dpi); it is taken at the screen's 96.
        Dim sngDpiX As Single = If(mobjBitmap.HorizontalResolution > 0, mobjBitmap.HorizontalResolution, 96)
        Dim sngDpiY As Single = If(mobjBitmap.VerticalResolution > 0, mobjBitmap.VerticalResolution, 96)
        ' Width and Height come in twips: a row 2880 twips wide at 96 dpi asks for 2880 * 96 /
        ' 1440 = 192 pixels.
        PictureDraw = RtfPicturePNG(mobjBitmap, CInt(recRpt("Width") * sngDpiX / 1440), CInt(recRpt("Height") * sngDpiY / 1440))
    End Function

    <Obsolete("Usare la RtfPicturePNG per migliorare la compatibilità con OpenOffice")>
    Public Function RtfPicture(ByVal vbmpImg As Bitmap, ByVal vintWidth As Integer, ByVal vintHeigth As Integer, Optional ByVal vlngOutLeftX As Integer = 0, Optional ByVal tipo As EcBase.EcPictureType = EcBase.EcPictureType.Bitmap) As String
        ' The Bitmap path takes the size as goal twips, the PNG path as target pixels; any type
        ' other than Bitmap is encoded as PNG.
        Dim strRif As String = String.Empty
        If vbmpImg Is Nothing Then Return String.Empty

        Select Case tipo
            Case EcBase.EcPictureType.PNG
                strRif = RtfPicturePNG(vbmpImg, vintWidth, vintHeigth)

            Case EcBase.EcPictureType.Bitmap
                strRif = RtfPictureBitmap(vbmpImg, vintWidth, vintHeigth, vlngOutLeftX)

            Case Else
                strRif = RtfPicturePNG(vbmpImg, vintWidth, vintHeigth)

        End Select

        Return strRif
    End Function

    ''' <summary>
    ''' Encodes the image as an RTF device-independent bitmap in hex: GDI copies the pixels out at
    ''' 32 bits, then each pixel is written as three bytes with each row padded to a multiple of
    ''' four bytes, after a 40-byte header written by hand.
    ''' </summary>
    Private Function RtfPictureBitmap(ByRef objBitMap As Bitmap, ByVal vlngOutWidth As Integer, ByVal vlngOutHeight As Integer, Optional ByVal vlngOutLeftX As Integer = 0) As String
        'objBitMap: Picture object
        'vlngOutHeight e vlngOutWidth: se uguali ad 0, non effettua il riscalamento
        'vlngOutLeftX: il margine di sinistra
        '*** Riferimenti RTF
        '1. Tipo di immagine                 DIB (explicit)      Specifica l'utilizzo dello stile di immagine RTF explicit DIB File. L'immagine è inclusa nel formato TAG RTF dati binari "bin".
        '2. Tipo mBitMap                     0                   Formato Windows
        '3. Bit per pixels                   32                  Red, Green, Blue, Alpha
        '4. Numero di colori della palette   0                   Nessuna palette dei colori
        '5. immagine larghezza               824                 Larghezza del disegno in pixel
        '6. immagine altezza                 52                  Altezza del disegno in pixel
        Dim strRtf1 As String
        Dim vlngW As Integer
        Dim vlngH As Integer
        Dim vlngY As Integer
        Dim vlngX As Integer
        Dim vlngScanLine As Integer
        Dim vbytPixel As Byte
        Dim mobjBMI As BITMAPINFO
        Dim mobjRGB(,,) As Byte
        Const colorTimes As Integer = 3 'RGB
        Dim i As Integer

        Dim mstrRtf As String
        Dim vintWidthBytes As Short
        Dim vintAlign As Short
        Dim vintPixBorder As Short
        Dim vintPadding As Short
        Dim vshtI As Integer

        Dim clngBitCount As Byte = 24
        Dim vintSize As Integer

        On Error GoTo L0
        If objBitMap Is Nothing Then
            RtfPictureBitmap = ""
            Exit Function
        End If

        vlngW = objBitMap.Width
        vlngH = objBitMap.Height

        With mobjBMI.bmiHeader
            .biSize = 40                            'The number of bytes required by the structure
            .biWidth = vlngW                        'The bitmap width, in pixels,
            ' Bytes of pixel data per row at 24 bits: 10 pixels need 30.
            vintWidthBytes = .biWidth * clngBitCount / 8
            .biHeight = vlngH                       'The bitmap height, in pixels,
            .biPlanes = 1                           'The number of planes for the target device.
            ' GDI is asked for 32 bits per pixel so each pixel fills the four-byte last dimension
            ' of mobjRGB and its rows need no padding; the header written into the RTF says 24
            ' instead.
            If clngBitCount = 24 Then .biBitCount = 32 Else .biBitCount = clngBitCount 'The number of bits-per-pixel.
            .biCompression = 0                      'The type of compression
            ' Output rows are rounded up to a multiple of four bytes: 30 becomes 32, leaving 2
            ' padding bytes.
            If vintWidthBytes Mod 4 = 0 Then
                vintPixBorder = vintWidthBytes
            Else
                vintPixBorder = 4 * (Int(vintWidthBytes / 4) + 1)
            End If
            vintPadding = vintPixBorder - vintWidthBytes
            ' The image size follows the padded 24-bit rows, matching the data written below.
            .biSizeImage = vintPixBorder * .biHeight   'The size, in bytes,
            ' A zero target size leaves the resolution field at zero; otherwise it scales with the
            ' ratio of source pixels to target size.
            If vlngOutWidth Then .biXPelsPerMeter = (56693 * vlngW) / vlngOutWidth
            If vlngOutHeight Then .biYPelsPerMeter = (56693 * vlngH) / vlngOutHeight
            .biClrUsed = 0
            .biClrImportant = 0
        End With
        ' Indexed by row, column and channel; GDI fills four bytes per pixel in blue, green, red,
        ' unused order, rows from the bottom up since biHeight is positive.
        ReDim mobjRGB(0 To vlngH - 1, 0 To vlngW - 1, 0 To 3)
        ' Pinned so the array keeps a fixed address while GetDIBits writes into it; the handle is
        ' freed right after.
        Dim handle As GCHandle = GCHandle.Alloc(mobjRGB, GCHandleType.Pinned)
        ' The picture box only supplies a Graphics whose device context GetDIBits needs.
        Dim myPictureBox As System.Windows.Forms.PictureBox = New System.Windows.Forms.PictureBox
        myPictureBox.Image = objBitMap
        Dim objGraph As Graphics = myPictureBox.CreateGraphics
        ' GetHbitmap makes a GDI bitmap that its caller must delete, which DeleteObject does
        ' below.
        Dim hBitmap As IntPtr = objBitMap.GetHbitmap
        GetDIBits(objGraph.GetHdc, hBitmap, 0, objBitMap.Height, handle.AddrOfPinnedObject, mobjBMI, 0)
        objGraph.ReleaseHdc()
        objGraph.Dispose()
        DeleteObject(hBitmap)
        handle.Free()
        myPictureBox.Dispose()
        ' \picw and \pich give the pixel size, \picwgoal and \pichgoal the wanted size in twips,
        ' with scaling left at 100 percent.
        strRtf1 = "{\pict\dibitmap0" & _
                  "\wbmbitspixel" & clngBitCount & _
                  "\wbmplanes1" & _
                  "\wbmwidthbytes" & vintPixBorder & vbCrLf & _
                  "\picw" & vlngW & "\pich" & vlngH & _
                  "\picwgoal" & vlngOutWidth & "\pichgoal" & vlngOutHeight & vbCrLf & _
                  "\picscalex100\picscaley100" & vbCrLf
        With mobjBMI.bmiHeader
            mstrRtf = ""
            ' Each header field becomes little-endian hex of its own width, eight digits for four
            ' bytes and four for two, so the 40 bytes give 80 digits in BITMAPINFOHEADER order.
            mstrRtf = mstrRtf & Long2Hex(.biSize, 8)                           'align #(8 byte) 40
            mstrRtf = mstrRtf & Long2Hex(.biWidth, 8)                           'align #(8 byte) 40
            mstrRtf = mstrRtf & Long2Hex(.biHeight, 8)                          'align #(8 byte) 40
            mstrRtf = mstrRtf & Long2Hex(.biPlanes, 4)      'align #          1
            ' The 24 written here, not the 32 used with GDI, tells the reader the pixel data has
            ' three bytes per pixel.
            mstrRtf = mstrRtf & Long2Hex(clngBitCount, 4)                       'bit per pixel
            mstrRtf = mstrRtf & Long2Hex(.biCompression, 8)                     'align #          0
            mstrRtf = mstrRtf & Long2Hex(.biSizeImage, 8)      'align #          0
            mstrRtf = mstrRtf & Long2Hex(.biXPelsPerMeter, 8)
            mstrRtf = mstrRtf & Long2Hex(.biYPelsPerMeter, 8)
            mstrRtf = mstrRtf & Long2Hex(.biClrUsed, 8)                        'align #          0
            ' The last field is split only to start a new text line; readers skip the line break
            ' inside hex data.
            mstrRtf = mstrRtf & Left(Long2Hex(.biClrImportant, 8), 6) & RTF_DEBUG
            mstrRtf = mstrRtf & Right(Long2Hex(.biClrImportant, 8), 2)
        End With

        Dim vintBytes As Integer
        Dim vintLenSrt As Integer
        ' One entry per output byte plus room for a CR and an LF about every 39 bytes, index 0
        ' left empty; rows of 32 bytes and 10 rows give 320 + 2 * 8 = 336.
        vintBytes = vintPixBorder * vlngH / 39
        vintLenSrt = vintPixBorder * vlngH + 2 * vintBytes
        Dim vstrs(vintLenSrt) As String

        ' The byte count starts at 40, the header size, so line breaks fall every 39 bytes counted
        ' from the start of the header.
        vintSize = 40
        vlngScanLine = 0
        vshtI = 0

        ' Rows are written in the order GDI delivered them, which is the bottom-up order a DIB
        ' expects, using only the first three channels of each pixel.
        For vlngY = 1 To vlngH Step 1
            For vlngX = 1 To vlngW Step 1
                For i = 1 To colorTimes Step 1
                    vbytPixel = mobjRGB(vlngY - 1, vlngX - 1, i - 1)
                    vshtI = vshtI + 1
                    ' Hex gives one digit below 16, so a zero is added to keep two digits per
                    ' byte.
                    If vbytPixel < 16 Then
                        vstrs(vshtI) = "0" & Hex(vbytPixel)
                    Else
                        vstrs(vshtI) = Hex(vbytPixel)
                    End If
                    vintSize = vintSize + 1
                    ' vlngScanLine counts padding bytes and vintSize header and pixel bytes, so
                    ' their sum is the position in the byte stream.
                    If (vlngScanLine + vintSize) Mod 39 = 0 Then
                        vshtI = vshtI + 1
                        vstrs(vshtI) = vbCr
                        vshtI = vshtI + 1
                        vstrs(vshtI) = vbLf
                    End If
                Next
                ' padding to multiple of 4
                If (vintSize - 40) Mod vintWidthBytes = 0 Then
                    ' (vintSize - 40) counts pixel bytes only, so it is a whole multiple of the
                    ' row width right after each row's last pixel; the padding goes there, 2 bytes
                    ' for 10-pixel rows.
                    For vintAlign = 1 To vintPadding
                        vshtI = vshtI + 1
                        vstrs(vshtI) = "00"
                        vlngScanLine = vlngScanLine + 1
                        If (vlngScanLine + vintSize) Mod 39 = 0 Then
                            vshtI = vshtI + 1
                            vstrs(vshtI) = vbCr
                            vshtI = vshtI + 1
                            vstrs(vshtI) = vbLf
                        End If
                    Next
                End If
            Next
        Next

        RtfPictureBitmap = String.Concat(strRtf1, mstrRtf, Join(vstrs, ""), "}")

        Exit Function

L0:     If ErrorCls("RtfPicture", Err) Then Resume
        Resume Next
    End Function

    ''' <summary>
    ''' Encodes the image as PNG inside \pngblip; vintWidth and vintHeigth are target pixels turned
    ''' into scale percentages, so a 200-pixel wide image with target 150 gets \picscalex75.
    ''' </summary>
    Public Function RtfPicturePNG(ByVal vbmpImg As Bitmap, ByVal vintWidth As Integer, ByVal vintHeigth As Integer) As String
        Dim vstr As String = String.Empty
        Dim myCount As Integer
        Dim myFile As New MemoryStream
        Dim vnumScalex As Integer
        Dim vnumScaley As Integer

        Dim listStr As New List(Of String)

        ' The copy is encoded and then disposed, leaving the caller's bitmap untouched; it takes
        ' the source resolution when the source has one.
        Dim myMap As Bitmap = New Bitmap(vbmpImg)
        If vbmpImg.HorizontalResolution > 0 Then myMap.SetResolution(vbmpImg.HorizontalResolution, vbmpImg.VerticalResolution)
        vnumScalex = Math.Round(100 * (vintWidth / myMap.Width), 0, MidpointRounding.AwayFromZero)
        vnumScaley = Math.Round(100 * (vintHeigth / myMap.Height), 0, MidpointRounding.AwayFromZero)

        ' Save leaves the stream at its end, so the position is reset to 0 before reading the
        ' bytes back.
        myMap.Save(myFile, ImageFormat.Png)
        Dim myFileBytes(myFile.Length - 1) As Byte
        myFile.Position = 0
        myFile.Read(myFileBytes, 0, myFile.Length)

        ' Each byte becomes two uppercase hex digits, lowered later by creaHexArray.
        For myCount = 0 To myFileBytes.Length - 1
            listStr.Add(myFileBytes(myCount).ToString("X2"))
        Next


        ' The upper bound (n - 1) * 2 + 1 gives exactly 2n characters for n bytes.
        Dim pngHex((listStr.Count - 1) * 2 + 1) As Char

        creaHexArray(listStr, pngHex)

        ' The hex text is cut into lines of 64 digits joined by CR LF, which the reader skips.
        Dim vchars As List(Of String) = creaTocchi(pngHex)
        vstr = String.Concat("{\pict\pngblip" & "\picw" & myMap.Width & "\pich" & myMap.Height & "\picscalex" & vnumScalex & "\picscaley" & vnumScaley & vbCr & vbLf, _
                        Join(vchars.ToArray(), vbCr & vbLf), _
                        "}")
        myMap.Dispose()
        myMap = Nothing

        Return vstr
    End Function

    ''' <summary>
    ''' Fits the image inside a box given in inches, keeping its aspect ratio, and passes the result
    ''' on as pixels; Integer arguments choose the other overload, so Double values are needed here.
    ''' A 1200 by 600 image at 100 dpi is 12 by 6 inches; in a 6 by 6 box only the width is over,
    ''' giving 600 by 300 pixels and \picscalex50.
    ''' </summary>
    Public Function RtfPicturePNG(ByVal vbmpImg As Bitmap, ByVal vdblMaxWidthInches As Double, ByVal vdblMaxHeightInches As Double) As String
        Dim imgWidthInches As Double = vbmpImg.Width / vbmpImg.HorizontalResolution
        Dim imgHeightInches As Double = vbmpImg.Height / vbmpImg.VerticalResolution

        Dim imgWidth As Integer
        Dim imgHeight As Integer
        ' An image already inside the box keeps its pixel size, giving scale 100.
        If (imgWidthInches <= vdblMaxWidthInches) And (imgHeightInches <= vdblMaxHeightInches) Then
            imgWidth = vbmpImg.Width
            imgHeight = vbmpImg.Height
        ElseIf (imgWidthInches > vdblMaxWidthInches) And (imgHeightInches <= vdblMaxHeightInches) Then
            ' Only the width is over, so both sides are scaled by the maximum width over the image
            ' width.
            imgWidth = Math.Round(vdblMaxWidthInches * vbmpImg.Width / imgWidthInches)
            imgHeight = Math.Round(vdblMaxWidthInches * vbmpImg.Height / imgWidthInches)
        ElseIf (imgWidthInches <= vdblMaxWidthInches) And (imgHeightInches > vdblMaxHeightInches) Then
            imgHeight = Math.Round(vdblMaxHeightInches * vbmpImg.Height / imgHeightInches)
            imgWidth = Math.Round(vdblMaxHeightInches * vbmpImg.Width / imgHeightInches)
        ElseIf (imgWidthInches / vdblMaxWidthInches > imgHeightInches / vdblMaxHeightInches) Then
            imgWidth = Math.Round(vdblMaxWidthInches * vbmpImg.Width / imgWidthInches)
            imgHeight = Math.Round(vdblMaxWidthInches * vbmpImg.Height / imgWidthInches)
        Else
            imgHeight = Math.Round(vdblMaxHeightInches * vbmpImg.Height / imgHeightInches)
            imgWidth = Math.Round(vdblMaxHeightInches * vbmpImg.Width / imgHeightInches)
        End If

        Return RtfPicturePNG(vbmpImg, imgWidth, imgHeight)
    End Function

    ''' <summary>
    ''' Writes the two characters of each lowercased hex string to positions 2i and 2i + 1, so
    ''' pngHex must hold twice as many characters as the list has entries.
    ''' </summary>
    Private Sub creaHexArray(ByRef listhex As List(Of String), ByRef pngHex() As Char)
        Dim myCount As Integer
        For myCount = 0 To listhex.Count - 1
            pngHex(myCount * 2) = listhex(myCount).ToLower.ToCharArray()(0)
            pngHex(myCount * 2 + 1) = listhex(myCount).ToLower.ToCharArray()(1)
        Next
    End Sub

    Private Function creaTocchi(ByRef pngHex() As Char) As List(Of String)
        ' Number of 64-character chunks, rounded up: 130 digits give chunks of 64, 64 and 2.
        Dim sublength As Integer = Math.Ceiling(pngHex.Length / 64)
        Dim vchars As New List(Of String)
        Dim strHex = New String(pngHex)
        Dim myCount As Integer
        Dim strChunk As String
        For myCount = 0 To sublength - 1
            Try
                ' The last chunk takes only what is left, so Substring stays inside the string.
                If myCount * 64 + 64 > strHex.Length Then
                    strChunk = strHex.Substring(myCount * 64, strHex.Length - myCount * 64)
                Else
                    strChunk = strHex.Substring(myCount * 64, 64)
                End If
            Catch oExc As ArgumentOutOfRangeException
                strChunk = strHex.Substring(myCount * 64, strHex.Length - myCount * 64)
            End Try
            strChunk = strChunk.Trim
            vchars.Add(strChunk)
        Next
        Return vchars
    End Function

    ''' <summary>
    ''' Writes a fixed table of six fonts, \f0 to \f5, and fills mcolFontTbl so Font can find each
    ''' by the first five letters of its name; a VB Collection compares string keys without regard
    ''' to case.
    ''' </summary>
    Private Function FontTable() As String
        'Font table: {\fonttbl{\font0 Arial;}{\font1 Symbol;}{\font2 Times New Roman;}{\font3 Wingdings;}{\font4 Courier New;}}
        '           {\fonttbl{\f0\fswiss\fcharset0 Arial;}{\f1\fswiss\fcharset2 Symbol;}{\f2\fswiss\fprq2\fcharset0 Times New Roman;}{\f3\fnil\fcharset2\fprq2 Wingdings;}{\f4\fmodern\fcharset0 Courier New;}}
        'f0=Arial           \fswiss\fcharset0
        'f1=Symbol          \froman\fcharset0
        'f2=Times New Roman \fswiss\fcharset0
        'f3=Wingdings       \fnil\fcharset2
        'f4=Courier New     \fmodern\fcharset0
        Dim vstrRtn As String, vstrTbl As String

        On Error GoTo L0
        vstrTbl = "{\fonttbl"
        vstrTbl = vstrTbl & "{\f0\fswiss\fcharset0\fprq2 Arial;}"
        vstrTbl = vstrTbl & "{\f1\froman\fcharset0\fprq2 Symbol;}"
        vstrTbl = vstrTbl & "{\f2\fswiss\fcharset0\fprq2 Times New Roman;}"
        vstrTbl = vstrTbl & "{\f3\fnil\fcharset2\fprq2 Wingdings;}"
        vstrTbl = vstrTbl & "{\f4\fmodern\fcharset0\fprq1 Courier New;}"
        vstrTbl = vstrTbl & "{\f5\fscript\fcharset0\fprq2 Comic Sans MS;}"
        vstrTbl = vstrTbl & "}"
        vstrRtn = vstrTbl & RTF_DEBUG
        ' Keys and numbers here must stay in step with the \f entries above, since Font writes the
        ' number it finds.
        EcBase.RemoveAll(mcolFontTbl)
        mcolFontTbl.Add(0, "Arial")
        mcolFontTbl.Add(1, "Symbo")
        mcolFontTbl.Add(2, "Times")
        mcolFontTbl.Add(3, "Wingd")
        mcolFontTbl.Add(4, "Couri")
        mcolFontTbl.Add(5, "Comic")
        FontTable = vstrRtn
        Exit Function

L0:     If ErrorCls("FontTable", Err) Then Resume
        Resume Next
    End Function

    Private Function ColorTable() As String
        Dim vstrRtn As String, vstrTbl As String

        On Error GoTo L0
        vstrTbl = "{\colortbl"
        ' The leading empty entry is index 0, the automatic color; the entries after it are
        ' numbered 1 to 17 in the order Color returns them.
        vstrTbl = vstrTbl & ";"
        vstrTbl = vstrTbl & "\red0\green0\blue0;"
        vstrTbl = vstrTbl & "\red0\green0\blue255;"
        vstrTbl = vstrTbl & "\red0\green255\blue255;"
        vstrTbl = vstrTbl & "\red0\green255\blue0;"
        vstrTbl = vstrTbl & "\red255\green0\blue255;"
        vstrTbl = vstrTbl & "\red255\green0\blue0;"
        vstrTbl = vstrTbl & "\red255\green255\blue0;"
        vstrTbl = vstrTbl & "\red255\green255\blue255;"
        vstrTbl = vstrTbl & "\red0\green0\blue128;"
        vstrTbl = vstrTbl & "\red0\green128\blue128;"
        vstrTbl = vstrTbl & "\red0\green128\blue0;"
        vstrTbl = vstrTbl & "\red128\green0\blue128;"
        vstrTbl = vstrTbl & "\red128\green0\blue0;"
        vstrTbl = vstrTbl & "\red128\green128\blue0;"
        vstrTbl = vstrTbl & "\red128\green128\blue128;"
        vstrTbl = vstrTbl & "\red192\green192\blue192;"
        vstrTbl = vstrTbl & "\red224\green224\blue224;"
        vstrTbl = vstrTbl & "}"
        vstrRtn = vstrTbl & RTF_DEBUG
        ColorTable = vstrRtn
        Exit Function

L0:     If ErrorCls("ColorTable", Err) Then Resume
        Resume Next
    End Function

    ' Info: descrittore delle proprieta del documento
    '------------------------------------------------
    Private Function InfoProp(Optional ByRef vstrSubject As String = "Print") As String
        ' Builds the \info group with a title, the subject passed to Initialize, an author and a
        ' version number.
        Dim vstrRtn As String, vstrPart As String

        On Error GoTo L0
        vstrPart = ""
        vstrPart = vstrPart & "{\info"
        vstrPart = vstrPart & "{\title RTF generator}"
        vstrPart = vstrPart & "{\subject " & vstrSubject & "}"
        vstrPart = vstrPart & "{\author Valvano srl - Sezione Software}"
        vstrPart = vstrPart & "{\vern100}"
        vstrPart = vstrPart & "}"
        vstrRtn = vstrPart & RTF_DEBUG
        InfoProp = vstrRtn
        Exit Function

L0:     If ErrorCls("InfoProp", Err) Then Resume
        Resume Next
    End Function

    ' PaperProp: descrittore per le dimensioni della carta
    '-----------------------------------------------------
    Private Function PaperProp(Optional ByVal vblnPortrait As Boolean = True, Optional ByVal vlngWidth As Integer = 11906, Optional ByVal vlngHeight As Integer = 16838, Optional ByVal vlngLeft As Integer = 720, Optional ByVal vlngRight As Integer = 720, Optional ByVal vlngTop As Integer = 720, Optional ByVal vlngBottom As Integer = 720, Optional ByVal vblnPagHeadFoot As Boolean = True) As String
        ' Sizes are in twips: portrait writes them as given, landscape swaps paper width and
        ' height and writes left, right, top and bottom margins as bottom, top, left and right;
        ' with defaults, landscape gives \paperw16838\paperh11906.
        Dim vstrRtn As String, vstrPage As String

        On Error GoTo L0
        vstrPage = ""
        If vblnPortrait Then
            vstrPage = vstrPage & "\paperw" & Format(vlngWidth, "")
            vstrPage = vstrPage & "\paperh" & Format(vlngHeight, "")
            vstrPage = vstrPage & "\margl" & Format(vlngLeft, "")
            vstrPage = vstrPage & "\margr" & Format(vlngRight, "")
            vstrPage = vstrPage & "\margt" & Format(vlngTop, "")
            vstrPage = vstrPage & "\margb" & Format(vlngBottom, "")
            ' Header and footer sit at the top and bottom margin distances from the paper edge.
            vstrPage = vstrPage & "\headery" & Format(vlngTop, "")
            vstrPage = vstrPage & "\footery" & Format(vlngBottom, "")
        Else
            vstrPage = vstrPage & "\paperh" & Format(vlngWidth, "")
            vstrPage = vstrPage & "\paperw" & Format(vlngHeight, "")
            vstrPage = vstrPage & "\margb" & Format(vlngLeft, "")
            vstrPage = vstrPage & "\margt" & Format(vlngRight, "")
            vstrPage = vstrPage & "\margl" & Format(vlngTop, "")
            vstrPage = vstrPage & "\margr" & Format(vlngBottom, "")
            vstrPage = vstrPage & "\headery" & Format(vlngLeft, "")
            vstrPage = vstrPage & "\footery" & Format(vlngRight, "")
            vstrPage = vstrPage & "\landscape"
        End If
        ' Document defaults follow: 720-twip tab stops, reset paragraph and character formatting,
        ' and a 10-point size since \fs counts half-points.
        vstrPage = vstrPage & "\deftab720"
        vstrPage = vstrPage & "\pard"
        vstrPage = vstrPage & "\plain"
        vstrPage = vstrPage & "\adjustright"
        vstrPage = vstrPage & "\cgrid "
        vstrPage = vstrPage & "\fs20"
        ' \titlepg gives the first page its own header and footer, the \headerf and \footerf
        ' groups that PageHeader and PageFooter write for a non-zero SuperSub.
        If vblnPagHeadFoot Then vstrPage = vstrPage & "\titlepg"
        vstrRtn = vstrPage & RTF_DEBUG
        PaperProp = vstrRtn
        Exit Function

L0:     If ErrorCls("PaperProp", Err) Then Resume
        Resume Next
    End Function

    Private Function PageHeader(ByVal vstrRpt As String, ByRef recData As System.Data.OleDb.OleDbDataReader) As String
        On Error GoTo L0
        Dim vstrRtn As String
        'Funzione: Gestisce la stampa della testatina della pagina
        'vstrRtn: rtf del header del page

        vstrRtn = Group(vstrRpt, "PagH-", recData)
        If vstrRtn <> "" Then
            ' The SuperSub of the section's OrderBy 0 row picks the group: zero gives the header
            ' of every page, any other value the first-page header, shown through \titlepg from
            ' PaperProp.
            If CInt(DaoObj.SqlField(mdbRpt, "SELECT SuperSub FROM Report WHERE Report='" & Replace(vstrRpt, "'", "''") & "' AND OrderBy=0 AND Section='PagH-'", 0, VariantType.Integer)) = 0 Then
                vstrRtn = "{\header " & vstrRtn & "}" & vbCrLf
            Else
                vstrRtn = "{\headerf " & vstrRtn & "}" & vbCrLf
            End If
        End If
        PageHeader = vstrRtn
        Exit Function

L0:     If ErrorCls("PageHeader", Err) Then Resume
        Resume Next
    End Function

    Private Function PageFooter(ByVal vstrRpt As String, ByRef recData As System.Data.OleDb.OleDbDataReader) As String
        On Error GoTo L0
        Dim vstrRtn As String
        'Funzione: Gestisce la stampa del piedino della pagina
        'vstrRtn: rtf del footer del page

        vstrRtn = Group(vstrRpt, "PagF-", recData)
        ' Same choice as in PageHeader between the footer of every page and the first-page footer.
        If vstrRtn <> "" Then
            If CInt(DaoObj.SqlField(mdbRpt, "SELECT SuperSub FROM Report WHERE Report='" & Replace(vstrRpt, "'", "''") & "' AND OrderBy=0 AND Section='PagF-'", 0, VariantType.String)) = 0 Then
                vstrRtn = "{\footer " & vstrRtn & "}" & vbCrLf
            Else
                vstrRtn = "{\footerf " & vstrRtn & "}" & vbCrLf
            End If
        End If
        PageFooter = vstrRtn
        Exit Function

L0:     If ErrorCls("PageFooter", Err) Then Resume
        Resume Next
    End Function

    Private Function ReportHeader(ByVal vstrRpt As String, ByRef recData As System.Data.OleDb.OleDbDataReader) As String
        Dim vstrRtn As String

        ' Report headers and footers print on every call, since Group applies its change test to
        ' group sections only.
        vstrRtn = Group(vstrRpt, "RptH-", recData)
        ReportHeader = vstrRtn
    End Function

    Private Function ReportFooter(ByVal vstrRpt As String, ByRef recData As System.Data.OleDb.OleDbDataReader) As String
        Dim vstrRtn As String

        vstrRtn = Group(vstrRpt, "RptF-", recData)
        ReportFooter = vstrRtn
    End Function

    Private Function GroupHeader(ByVal vintIndex As Byte, ByVal vstrRpt As String, ByRef recData As System.Data.OleDb.OleDbDataReader, ByRef rvntGroup As Object) As String
        ' Section names have five characters: GrpH0 to GrpH9 here, GrpF0 to GrpF9 for footers, and
        ' PagH-, PagF-, RptH-, RptF- and Body- elsewhere.
        GroupHeader = Group(vstrRpt, "GrpH" & Format(vintIndex, "0"), recData, rvntGroup)
    End Function

    Private Function GroupFooter(ByVal vintIndex As Byte, ByVal vstrRpt As String, ByRef recData As System.Data.OleDb.OleDbDataReader, ByRef rvntGroup As Object) As String
        GroupFooter = Group(vstrRpt, "GrpF" & Format(vintIndex, "0"), recData, rvntGroup)
    End Function

    Private Function Body(ByVal vstrRpt As String, ByRef recData As System.Data.OleDb.OleDbDataReader) As String
        Body = Group(vstrRpt, "Body-", recData)
    End Function

    ' Group: gestisce i oggetti presenti nel recordset Report
    '--------------------------------------------------------
    Private Function Group(ByVal vstrReport As String, ByVal vstrSection As String, ByRef recData As System.Data.OleDb.OleDbDataReader, Optional ByRef rvntGroup As Object = Nothing) As String
        ' Renders one section: its layout rows are read in OrderBy order, the first is taken as
        ' the section descriptor and the rest go to TextParag when the section prints. Group
        ' sections print only when their field value changes, tracked in rvntGroup; the others
        ' print on every call. A printed non-page section also applies and updates the page-break
        ' flags.
        On Error GoTo L1
        Dim vstrRtn As String, vstrPageBefore As String, vrsRpt As System.Data.OleDb.OleDbDataReader
        Dim vblnPageBefore As Boolean, vblnPageAfter As Boolean, vintHeigthGrp As Integer, vstrDataField As String, vblnGrpChange As Boolean
        Dim vstrErr As String = ""
        vstrRtn = ""
        vrsRpt = Nothing
        vstrPageBefore = ""
        Dim strQuery = "SELECT * FROM Report WHERE Report='" & Replace(vstrReport, "'", "''") & "' AND Section='" & vstrSection & "' ORDER BY OrderBy"
        If DaoObj.EcForwardOnly(vrsRpt, strQuery, mdbRpt, vstrErr) <> eDataErr.daoNormal Then GoTo L0

        ' The first row is read as the descriptor; when its OrderBy is not 0 the defaults below
        ' apply, and the loop further down starts from the row after it.
        vrsRpt.Read()
        If vrsRpt.Item("OrderBy") = 0 Then
            ' Alignment 1 on the descriptor turns the whole section off.
            If vrsRpt.Item("Alignment") = 1 Then GoTo L0
            ' PageBeforeAfter is a bit set: 1 asks for a break before the section, 2 after it, 3
            ' for both.
            vblnPageBefore = (vrsRpt("PageBeforeAfter") And &H1) <> 0
            vblnPageAfter = (vrsRpt("PageBeforeAfter") And &H2) <> 0
            ' Height is the section height, used as the bottom when the section's last paragraph
            ' is flushed; DataField is the field a group level follows.
            vintHeigthGrp = vrsRpt("Height")
            vstrDataField = vrsRpt("DataField")
            RaiseEvent OnGroup(vrsRpt, recData, vstrSection, vblnPageBefore)
        Else
            vblnPageBefore = False
            vblnPageAfter = False
            vintHeigthGrp = 0
            vstrDataField = ""
        End If

        vstrRtn = ""
        ' A group level without DataField never prints. When there is no data row, EcBase.IsKey is
        ' false for the field or its value is null, the level prints only while its stored value
        ' is empty and then stores "", so it prints once. Otherwise it prints when the value's
        ' text differs from the stored text and stores the new value: stored A and row B prints
        ' and keeps B, a following B does not.
        If Left(vstrSection, 3) = "Grp" Then
            If vstrDataField = "" Then
                vblnGrpChange = False
            ElseIf recData Is Nothing Then
                If IsNothing(rvntGroup) Or IsDBNull(rvntGroup) Then
                    vblnGrpChange = True
                    rvntGroup = ""
                Else
                    vblnGrpChange = False
                End If
            ElseIf Not EcBase.IsKey(recData, vstrDataField) Then
                If IsNothing(rvntGroup) Or IsDBNull(rvntGroup) Then
                    vblnGrpChange = True
                    rvntGroup = ""
                Else
                    vblnGrpChange = False
                End If
            ElseIf IsDBNull(recData(vstrDataField)) Then
                If IsNothing(rvntGroup) Or IsDBNull(rvntGroup) Then
                    vblnGrpChange = True
                    rvntGroup = ""
                Else
                    vblnGrpChange = False
                End If
            ElseIf IsNothing(rvntGroup) Or IsDBNull(rvntGroup) Then
                vblnGrpChange = True
                rvntGroup = recData(vstrDataField)
            ElseIf rvntGroup.ToString <> recData(vstrDataField).ToString Then
                vblnGrpChange = True
                rvntGroup = recData(vstrDataField)
            Else
                vblnGrpChange = False
            End If
        Else
            vblnGrpChange = True
        End If

        If vblnGrpChange Then
            ' Only Label and Picture rows produce output; other row types are passed over.
            While vrsRpt.Read()
                Select Case vrsRpt("Type")
                    Case "Label", "Picture" 'Se esiste stampo
                        vstrRtn = vstrRtn & TextParag(vrsRpt, recData, 0)
                End Select
            End While
            ' Flushes the last paragraph with the section height, which sets its space after.
            vstrRtn = vstrRtn & TextParag(Nothing, recData, vintHeigthGrp)
            If vstrPageBefore <> "" Then vstrRtn = Paragraph() & vstrPageBefore & vstrRtn
            ' Page sections stay out of the flags because they become header and footer groups,
            ' not page content. A pending break, or a break-before once something has printed,
            ' goes in front; a new break-after is then left pending.
            If vstrRtn <> "" And Left(vstrSection, 3) <> "Pag" Then
                If mblnPageAfter Or (vblnPageBefore And mblnPageInit) Then
                    vstrRtn = PageBreak() & vstrRtn
                End If
                mblnPageInit = True
                mblnPageAfter = False
                If vblnPageAfter Then mblnPageAfter = True
            End If
        End If
' Reached on every path, including a failed open and a turned-off section, so the layout reader
' gets closed.
L0:     Call DaoObj.EcObjClose(vrsRpt)
        Group = vstrRtn
        Exit Function

L1:     If ErrorCls("Group", Err) Then Resume
        Resume Next
    End Function

    ''' <summary>
    ''' Collects layout items into RTF paragraphs across calls: an item whose bottom is close to the
    ''' current line's bottom joins it through tab stops, any other item first writes out the
    ''' pending paragraph. A Nothing layout row only writes out what is pending, with vlngHeightGrp
    ''' as section bottom. Each call returns the paragraph it wrote out, if any, not the item it was
    ''' given.
    ''' </summary>
    Private Function TextParag(ByRef recRpt As System.Data.OleDb.OleDbDataReader, ByRef recData As System.Data.OleDb.OleDbDataReader, ByVal vlngHeightGrp As Integer) As String
        ' Static, so the pending paragraph survives from one section or table to the next: its
        ' format, its text, its bottom, the previous line's bottom and its tallest item.
        Static vstrParFmt As String, vstrParText As String
        Static vlngParBottom As Integer, vlngPrevBottom As Integer, vlngParHeight As Integer
        Dim vintLangID As Integer, vstrRtn As String
        Dim vblnSameLine As Boolean
        Dim vblnText As Boolean
        Dim vstrData As Object

        On Error GoTo L2
        'Funzione: Gestisce la stampa dei label, di text box e di picture contenuti nel report
        'recRpt: rs corrente del record set dei Report
        'recData:
        'vstrRtn: *.rtf del label, dell'oggetto e del groupHead del group corrente

        vstrRtn = ""
        '********************************************************
        'stampo il paragrafo corrente e preparo il nuovo
        '********************************************************
        If recRpt Is Nothing Then
            vblnSameLine = True
        Else
            ' True when the item's bottom lies more than half its height from the line's bottom,
            ' so the item starts a new line: with line bottom 500, an item at TopY 300 with Height
            ' 200 joins, while TopY 600 ends at 800, 300 away, and starts a new line.
            vblnSameLine = Math.Abs(vlngParBottom - (CInt(recRpt.Item("TopY")) + CInt(recRpt.Item("Height")))) > CInt(recRpt.Item("Height")) / 2
        End If
        If vblnSameLine And vstrParText <> "" Then
            vstrRtn = Paragraph()
            ' Space before is the gap from the previous line's bottom to this line's top,
            ' estimated from its tallest item: previous bottom 300, bottom 800 and height 230 give
            ' \sb270.
            If vlngParBottom - vlngPrevBottom - vlngParHeight > 0 Then vstrRtn = vstrRtn & "\sb" & Format(vlngParBottom - vlngPrevBottom - vlngParHeight, "")
            ' Space after applies only when a section height is given, to reach the section
            ' bottom.
            If vlngHeightGrp - vlngParBottom > 0 Then vstrRtn = vstrRtn & "\sa" & Format(vlngHeightGrp - vlngParBottom, "")
            ' After a section's final flush the bottom restarts at 0, so the next section measures
            ' its first line from its own top.
            If vlngHeightGrp > 0 Then
                vlngParBottom = 0
            End If
            ' The text goes in its own group so its character formatting stays inside the
            ' paragraph.
            vstrRtn = vstrRtn & vstrParFmt & vbCrLf & "{" & vstrParText & "\par}" & vbCrLf
            vstrParText = ""
            vlngParHeight = 0
        End If
        If Not recRpt Is Nothing Then
            vblnText = True
            '********************************************************
            'inizializzo un nuovo paragrafo corrente e archivio il precedente
            '********************************************************
            If vstrParText = "" Then
                ' A new paragraph starts here: a left-aligned Label or a Picture as first item is
                ' placed by a left indent at its LeftX and no tab, any other first item through a
                ' tab stop.
                vstrParFmt = ""
                If recRpt("Type") = "Label" And (recRpt("Alignment") = 1 Or recRpt("Alignment") = 256 Or recRpt("Alignment") = 16) Then
                    If recRpt("LeftX") > 0 Then vstrParFmt = "\li" & recRpt("LeftX")
                    vblnText = False
                End If
                If recRpt("Type") = "Picture" Then
                    If recRpt("LeftX") > 0 Then vstrParFmt = "\li" & recRpt("LeftX")
                    vblnText = False
                End If
                vlngPrevBottom = vlngParBottom
                vlngParBottom = CInt(recRpt.Item("TopY")) + CInt(recRpt.Item("Height"))
            End If
            'Add del testo
            Select Case recRpt("Type")
                Case "Label"
                    ' Line height is estimated as 11.5 twips per font size unit: size 20 gives
                    ' 230.
                    If vlngParHeight < CInt(recRpt("FontSize")) * 11.5 Then vlngParHeight = CInt(recRpt("FontSize")) * 11.5
                    ' Tab stops: left at LeftX, right at LeftX + Width, center at the middle;
                    ' LeftX 1000 and Width 2000 give \tqc\tx2000.
                    Select Case recRpt("Alignment")
                        Case 1, 16, 256
                            If vblnText Then vstrParFmt = vstrParFmt & "\tx" & Format(recRpt("LeftX"), "")
                        Case 4, 64, 1024
                            vstrParFmt = vstrParFmt & "\tqr\tx" & Format(recRpt("LeftX") + recRpt("Width"), "")
                        Case 2, 32, 512
                            vstrParFmt = vstrParFmt & "\tqc\tx" & Format(Int(recRpt("LeftX") + recRpt("Width") / 2), "")
                    End Select
                    vstrData = ""
                    ' A Label named lblPage prints the page number field instead of text.
                    If UCase(recRpt("Name")) = UCase("lblPage") Then
                        vstrData = PageNum()
                    Else
                        ' Caption labels are translated first and may then be filled by OnText;
                        ' data labels read their field only when EcBase.IsKey accepts it and the
                        ' value is not null, and otherwise print an empty string.
                        If recRpt("DataField") = "" Then
                            vstrData = recRpt("Caption")
                            vintLangID = recRpt("Language")
                            If vintLangID > 0 Then RaiseEvent OnTrasl(vintLangID, vstrData)
                            If vstrData = "" Or recRpt("Link") <> "" Then RaiseEvent OnText(recRpt, recData, vstrData)
                        ElseIf Not recData Is Nothing Then
                            If EcBase.IsKey(recData, recRpt("DataField")) Then
                                If Not IsDBNull(recData(recRpt("DataField"))) Then
                                    vstrData = recData(recRpt("DataField"))
                                    If recRpt("Link") <> "" Then RaiseEvent OnText(recRpt, recData, vstrData)
                                End If
                            End If
                        End If
                        ' Format and escaping apply to captions and data alike, but not to the
                        ' page field, which is already RTF.
                        vstrData = FormatStr(vstrData, recRpt("Format"))
                    End If
                    ' TextField resets character formatting and adds the tab when the item is not
                    ' placed by indent.
                    vstrParText = vstrParText & TextField(recRpt, vblnText) & vstrData
                Case "Picture"
                    vstrData = PictureDraw(recRpt, recData)
                    If vstrData <> "" Then
                        ' A picture's own Height counts as the line height.
                        If vlngParHeight < recRpt("Height") Then vlngParHeight = recRpt("Height")

                        If vblnText Then
                            vstrParFmt = vstrParFmt & "\tx" & Format(recRpt("LeftX"), "")
                            vstrParText = vstrParText & "\tab"
                        End If
                        vstrParText = vstrParText & vstrData
                    End If
            End Select
        End If
        TextParag = vstrRtn
        Exit Function

L2:     If ErrorCls("TextParag", Err) Then Resume
        Resume Next
    End Function

    Private Function TextField(ByRef recRpt As System.Data.OleDb.OleDbDataReader, ByVal vblnTab As Boolean) As String
        TextField = "\plain" & IIf(vblnTab, "\tab", "") & Font(recRpt)
    End Function

    ''' <summary>
    ''' Builds the character format of a layout row: font number, size, bold, italic, underline,
    ''' raised or lowered text and color, ending in a space that closes the last control word before
    ''' the text.
    ''' </summary>
    Private Function Font(ByRef recRpt As System.Data.OleDb.OleDbDataReader) As String
        Dim vstrRtn As String, vintF As Integer
        Dim vlngColor As Integer

        On Error GoTo L0
        vstrRtn = ""
        ' An unknown font name makes the Collection lookup fail; the error is ignored and font 0
        ' is used. On Error GoTo 0 then turns the handler off for the rest of the function, so
        ' later errors reach the caller.
        On Error Resume Next
        vintF = mcolFontTbl(Left(recRpt("FontName"), 5))
        If Err.Number Then vintF = 0
        On Error GoTo 0
        vstrRtn = vstrRtn & "\f" & vintF 'Select the font 0..?
        ' FontSize is written rounded as it is, and \fs counts half-points, so a stored 20 gives
        ' 10 points.
        vstrRtn = vstrRtn & "\fs" & Format(Math.Round(CDbl(recRpt("FontSize"))), "")    'Set the font body
        ' \b turns bold on and \b0 off; italic and underline follow the same pattern.
        vstrRtn = vstrRtn & "\b" & IIf(recRpt("FontBold"), "", "0")         'Set the Bold
        vstrRtn = vstrRtn & "\i" & IIf(recRpt("FontItalic"), "", "0")       'Set the Italic
        vstrRtn = vstrRtn & "\ul" & IIf(recRpt("FontUnderline"), "", "0")    'Set the Underline
        ' SuperSub bit 1 raises the text, bit 2 lowers it.
        If (recRpt("SuperSub") And 1) = 1 Then vstrRtn = vstrRtn & "\super"
        If (recRpt("SuperSub") And 2) = 2 Then vstrRtn = vstrRtn & "\sub"
        vlngColor = recRpt("ForeColor")
        vstrRtn = vstrRtn & "\cf" & Color(vlngColor)
        vstrRtn = vstrRtn & " "
        Font = vstrRtn
        Exit Function

L0:     If ErrorCls("Font", Err) Then Resume
        Resume Next
    End Function

    ''' <summary>
    ''' Turns an OLE color number, red + green * 256 + blue * 65536, into its index in the color
    ''' table; only exact matches count, so RGB(128, 128, 128), which is 8421504, gives 15 and any
    ''' other value gives 0, the automatic color.
    ''' </summary>
    Private Function Color(ByRef vlngColor As Integer) As String
        '1   BLACK
        '2   BLUE
        '3   CYAN
        '4   GREEN
        '5   MAGENTA
        '6   RED
        '7   YELLOW
        '8   WHITE
        Dim vstrRtn As String

        Select Case vlngColor
            Case System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black)
                vstrRtn = "1" 'RGB(0, 0, 0))
            Case System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue)
                vstrRtn = "2" 'RGB(0, 0, 255))
            Case System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Cyan)
                vstrRtn = "3" 'RGB(0, 255, 255))
            Case System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Lime)
                vstrRtn = "4" 'RGB(0, 255, 0))
            Case System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Magenta)
                vstrRtn = "5" 'RGB(255, 0, 255))
            Case System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red)
                vstrRtn = "6" 'RGB(255, 0, 0))
            Case System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Yellow)
                vstrRtn = "7" 'RGB(255, 255, 0))
            Case System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White)
                vstrRtn = "8" 'RGB(255, 255, 255))
            Case RGB(0, 0, 128)
                vstrRtn = "9"
            Case RGB(0, 128, 128)
                vstrRtn = "10"
            Case RGB(0, 128, 0)
                vstrRtn = "11"
            Case RGB(128, 0, 128)
                vstrRtn = "12"
            Case RGB(128, 0, 0)
                vstrRtn = "13"
            Case RGB(128, 128, 0)
                vstrRtn = "14"
            Case RGB(128, 128, 128)
                vstrRtn = "15"
            Case RGB(192, 192, 192)
                vstrRtn = "16"
            Case RGB(224, 224, 224)
                vstrRtn = "17"
            Case Else
                vstrRtn = "0"  ' BLACK
        End Select
        Color = vstrRtn
    End Function

    ''' <summary>
    ''' Builds a line shape between (LeftX, TopY) and (Width, Height), each axis ordered by Min and
    ''' Max, so Width and Height hold the second endpoint here rather than a size. Line width scales
    ''' with FontSize, 2 giving 19050, and the dash style comes from FontBold minus one.
    ''' </summary>
    Private Function ShapeLine(ByRef recRpt As System.Data.OleDb.OleDbDataReader) As String
        'Captions ad esempio {\shp{\shpinst\shpleft2330\shptop1434\shpright2930\shpbottom1521{\sp{\sn shapeType}{\sv 01}}{\sp{\sn lineColor}{\sv 0}}}}

        'shapeType:        20 (0x0014)   straight line
        'lineColor:       RGB Color.
        'lineWidth:       EMUs.  (9525 = 1 pt.)
        'lineDashing:     Line type, where:
        '                 0             solid single line
        '                 1           dot
        '                 2           dash
        '                 4           dash-dot-dot
        '                 6           long dash
        '                 7           long dash-dot
        '                 8           long dash-dot-dot
        Dim vstrRtn As String
        On Error GoTo L0
        vstrRtn = "{\shp"
        vstrRtn = vstrRtn & "{\*\shpinst"
        vstrRtn = vstrRtn & "\shpleft" & Format(EcBase.Min(recRpt("LeftX"), recRpt("Width")), "")
        vstrRtn = vstrRtn & "\shpright" & Format(EcBase.Max(recRpt("LeftX"), recRpt("Width")), "")
        vstrRtn = vstrRtn & "\shptop" & Format(EcBase.Min(recRpt("TopY"), recRpt("Height")), "")
        vstrRtn = vstrRtn & "\shpbottom" & Format(EcBase.Max(recRpt("TopY"), recRpt("Height")), "")
        vstrRtn = vstrRtn & "\shpbxmargin"
        vstrRtn = vstrRtn & "\shpbypara"
        vstrRtn = vstrRtn & "\shpwr3" & vbCrLf
        vstrRtn = vstrRtn & "{\sp{\sn shapeType}{\sv 20}}"
        vstrRtn = vstrRtn & "{\sp{\sn lineColor}{\sv " & Format(recRpt("ForeColor"), "") & "}}"
        vstrRtn = vstrRtn & "{\sp{\sn lineWidth}{\sv " & Format(CDbl(recRpt("FontSize")) * 9525, "") & "}}"
        vstrRtn = vstrRtn & "{\sp{\sn lineDashing}{\sv " & Format(CDbl(recRpt("FontBold")) - 1, "") & "}}"
        vstrRtn = vstrRtn & "}"
        vstrRtn = vstrRtn & "}" & vbCrLf
        ShapeLine = vstrRtn
        Exit Function

L0:     If ErrorCls("ShapeLine", Err) Then Resume
        Resume Next
    End Function

    Private Function PictureParag(ByVal vstrFileName As String) As String
        Dim vstrRtn As String
        vstrRtn = "{\field" & vbCrLf & "{\*\fldinst"
        ' The doubled backslashes reach the RTF as written and are read there as single ones,
        ' giving the field switches \* MERGEFORMAT and \d.
        vstrRtn = vstrRtn & "{ INCLUDEPICTURE """ & vstrFileName & """ \\* MERGEFORMAT \\d }"
        vstrRtn = vstrRtn & "}{\fldrslt }}"
        PictureParag = vstrRtn
    End Function

    Private Function PageNum() As String
        ' The result part is empty; the reading program fills in the page number.
        PageNum = "{\field{\*\fldinst PAGE}{\fldrslt }}"
    End Function

    'Conversione long <=> string
    Private Function Long2Hex(ByVal vlngVal As Integer, Optional ByVal vintLen As Short = 8) As String
        ' Turns a number into vintLen hex digits with the bytes reversed, the little-endian order
        ' a bitmap header needs: 40 with 8 digits becomes 00000028 and then 28000000.
        Dim vstrRtn As String, vstrHex As String, vintI As Integer
        vstrRtn = ""
        vstrHex = Right(StrDup(vintLen, "0") & Hex(vlngVal), vintLen)
        ' Walks the padded string in two-digit steps from its end: with 8 digits it takes
        ' positions 7, 5, 3 and 1.
        For vintI = Len(vstrHex) - 1 To 1 Step -2
            vstrRtn = vstrRtn & Mid(vstrHex, vintI, 2)
        Next
        Long2Hex = vstrRtn
    End Function

    Private Function Paragraph(Optional ByVal vstrAlign As String = "", Optional ByVal vlngLeftIndent As Integer = 0, Optional ByVal vlngRightIndent As Integer = 0) As String
        Dim vstrRtn As String

        On Error GoTo L0
        vstrRtn = ""
        If vlngLeftIndent < 0 Then vlngLeftIndent = 0
        ' Indent units are 180 twips, so 2 gives \li360.
        If vlngLeftIndent <> 0 Then vstrRtn = "\li" & (vlngLeftIndent * 180)
        If vlngRightIndent < 0 Then vlngRightIndent = 0
        If vlngRightIndent <> 0 Then vstrRtn = "\ri" & vstrRtn & (vlngRightIndent * 180)

        Paragraph = "\pard\plain" & vstrRtn & vstrAlign
        Exit Function

L0:     If ErrorCls("Paragraph", Err) Then Resume
        Resume Next
    End Function

    ' ConvertText: formatta un testo
    '-------------------------------
    Private Function FormatStr(ByVal vvntText As Object, Optional ByVal vstrFormat As String = "") As String
        ' Turns a value into RTF text: null becomes empty, Format applies when a format string is
        ' given, trailing blanks and control characters are cut, and special characters become RTF
        ' escapes.
        Dim vstrRtn As String, vintI As Integer
        Dim vstrAppFormat As String

        On Error GoTo L0
        If IsDBNull(vvntText) Then vvntText = ""
        If IsNothing(vstrFormat) Or vstrFormat = "" Then
            vstrAppFormat = vvntText
        Else
            vstrAppFormat = Format(vvntText, vstrFormat)
        End If
        vstrAppFormat = EcBase.NullTrim(vstrAppFormat)
        vstrAppFormat = RTrim(vstrAppFormat)
        ' Cuts each trailing character at or below a space, so a value ending in CR LF loses both.
        For vintI = Len(vstrAppFormat) To 1 Step -1
            If Mid(vstrAppFormat, vintI, 1) <= " " Then
                vstrAppFormat = Left(vstrAppFormat, vintI - 1)
            Else
                Exit For
            End If
        Next
        vstrRtn = vstrAppFormat
        ' Walks backwards so each replacement changes only the text after position vintI and the
        ' positions still to visit keep matching vstrAppFormat: "a" CR LF "b" becomes "a\line b",
        ' the LF being dropped by the last case.
        For vintI = Len(vstrAppFormat) To 1 Step -1
            Select Case Mid(vstrAppFormat, vintI, 1)
                Case vbCr
                    vstrRtn = Left(vstrRtn, vintI - 1) & "\line " & Mid(vstrRtn, vintI + 1)
                Case vbTab
                    vstrRtn = Left(vstrRtn, vintI - 1) & "\tab " & Mid(vstrRtn, vintI + 1)
                ' Braces and backslashes get a backslash in front so they print as text.
                Case "{", "}", "\"
                    vstrRtn = Left(vstrRtn, vintI - 1) & "\" & Mid(vstrRtn, vintI)
                Case Chr(254)
                    vstrRtn = Left(vstrRtn, vintI - 1) & "\bullet " & Mid(vstrRtn, vintI + 1)
                Case "'"
                    vstrRtn = Left(vstrRtn, vintI - 1) & "\rquote " & Mid(vstrRtn, vintI + 1)
                Case """"
                    vstrRtn = Left(vstrRtn, vintI - 1) & "\rdblquote " & Mid(vstrRtn, vintI + 1)
                ' Characters above 127 become \' plus the hex of their Asc code, so Asc 233 gives
                ' \'E9.
                Case Is > ChrW(127)
                    vstrRtn = Left(vstrRtn, vintI - 1) & "\'" & Hex(Asc(Mid(vstrAppFormat, vintI, 1))) & Mid(vstrRtn, vintI + 1)
                ' Any other control character is dropped.
                Case Is < " "
                    vstrRtn = Left(vstrRtn, vintI - 1) & Mid(vstrRtn, vintI + 1)
            End Select
        Next
        FormatStr = vstrRtn
        Exit Function

L0:     If ErrorCls("FormatStr", Err) Then Resume
        Resume Next
    End Function

    ''' <summary>
    ''' Maps vintAlignText to a two-digit code whose tens digit is 1 plus its remainder by 3 and
    ''' whose units digit is its integer division by 3, so 4 gives 21 and 0 gives 10.
    ''' </summary>
    Private Function CAlign(ByVal vintAlignText As Integer) As Integer
        CAlign = vintAlignText \ 3 + 10 * (1 + (vintAlignText Mod 3))
    End Function

    ''' <summary>
    ''' One grid column: Field is the header caption in the header array and the data field name in
    ''' the data array, Font the finished RTF font string, Width in twips.
    ''' </summary>
    Private Structure tGridColumn
        Dim Name As String
        Dim Width As Short
        Dim Field As String
        Dim Format As String
        Dim Alignment As Short
        Dim Font As String
        Dim BackColor As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Private Structure RGBQUAD
        Public rgbBlue As Byte ' BYTE rgbBlue; 
        Public rgbGreen As Byte ' BYTE rgbGreen; 
        Public rgbRed As Byte ' BYTE rgbRed; 
        Public rgbReserved As Byte ' BYTE rgbReserved; 
    End Structure

    ''' <summary>
    ''' The 40-byte bitmap header GDI reads; the same fields are written by hand into the RTF
    ''' picture.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Structure BITMAPINFOHEADER
        Public biSize As Integer
        Public biWidth As Integer
        Public biHeight As Integer
        Public biPlanes As Short
        Public biBitCount As Short
        Public biCompression As Integer
        Public biSizeImage As Integer
        Public biXPelsPerMeter As Integer
        Public biYPelsPerMeter As Integer
        Public biClrUsed As Integer
        Public biClrImportant As Integer
    End Structure

    ''' <summary>
    ''' Header plus a single color entry, enough for GetDIBits at 32 bits per pixel, where no
    ''' palette is used.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Structure BITMAPINFO
        Public bmiHeader As BITMAPINFOHEADER
        Public bmiColors As RGBQUAD
    End Structure

    ''' <summary>
    ''' Copies a GDI bitmap's pixels into a buffer in the format the BITMAPINFO asks for; wUsage 0
    ''' means the color table holds RGB values.
    ''' </summary>
    <System.Runtime.InteropServices.DllImportAttribute("gdi32", EntryPoint:="GetDIBits", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)>
    Private Shared Function GetDIBits(ByVal aHDC As IntPtr, ByVal hBitmap As IntPtr,
    ByVal nStartScan As Integer, ByVal nNumScans As Integer,
    ByVal lpBits As IntPtr, ByRef lpBI As BITMAPINFO, ByVal wUsage As Integer) As Integer
    End Function

    ''' <summary>
    ''' Frees the GDI bitmap made by GetHbitmap.
    ''' </summary>
    <System.Runtime.InteropServices.DllImportAttribute("gdi32", EntryPoint:="DeleteObject", SetLastError:=True, ExactSpelling:=True)>
    Private Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
    End Function

    '********************
    'Gestione degli errori
    '********************
    Private Function ErrorCls(ByVal vstrNomeRoutine As String, ByRef objErr As ErrObject) As Boolean
        ' Builds the error message, lets the OnError handler decide and otherwise asks the user;
        ' the result tells the caller's handler to repeat the failing statement (True) or go on
        ' with the next one (False). The message reads the global Err, not objErr.
        Dim vintRes As MsgBoxResult, vstrErr As String
        'Gestione degli errori (global sub rtn)
        ' Input:
        '   vstrNomeRoutine : nome della routine dove si e' verificato l'errore
        '   Err             : errore attivo o passato da una routine chiamata precedentemente
        ' Output:
        '   Nome routine, modulo, numero e descrizione errore
        '   Messaggio : Printing error nella routineX
        '               Errore n. 12334 Too meny files are open
        'Creato: 12/11/1998
        vstrErr = EcBase.ECStringFormat(My.Resources.strEcRtfErr01, UCase(vstrNomeRoutine), Err.Source, CStr(Err.Number), Err.Description)
        RaiseEvent OnError(vstrErr, Err.Number, vintRes)
        ' A handler that leaves the result at 0 hands the choice to this routine.
        If vintRes = 0 Then
            'The error raise continue an unload function
            If Err.Number = 18 Then
                ' Error 18 is raised again under this class's name; raised while the caller is in
                ' its error handler, it leaves the caller and goes to whoever called it.
                Err.Raise(18, "EcRTF", My.Resources.strEcRtfErr02)
            Else
                ' Retry repeats the statement, Ignore goes on, Abort raises error 18 as above.
                vintRes = MsgBox(vstrErr, MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Critical Or MsgBoxStyle.DefaultButton2, Nothing)
                If vintRes = MsgBoxResult.Abort Then
                    Err.Raise(18, "EcRTF", My.Resources.strEcRtfErr02)
                End If
            End If
        End If
        ' True only for Retry, whether it came from the handler or from the message box.
        ErrorCls = vintRes = MsgBoxResult.Retry
    End Function
End Class
