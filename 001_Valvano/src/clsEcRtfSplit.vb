' Builds an RTF report by appending template text to a temporary file, then copies that file to a
' chosen or derived .RTF path and can open it. Templates are read from ".rpt" files under the
' folder set by ReportPath. Each placeholder between the RTF escapes \'ab and \'bb is replaced
' with a formatted value taken from ClasseBase (an object walked by property path, or a DataRow),
' from this instance, or from the OnLink, OnCalc and OnFormat handlers. A typical sequence is
' ReportPath, a ReportNew variant, any number of ReportFile/ReportText/ReportAdd and page calls,
' then RtfSaveAndOpen, RtfSaveAndOpenAuto or ReportCloseAndGet. The open writer, the report path,
' the Format flag and ClasseBase are state shared and changed across these steps.
Option Explicit On

Imports System.Drawing.Imaging
Imports Microsoft.VisualBasic.Compatibility.VB6

Public Class clsEcRtfSplit
    ''' <summary>
    ''' Folder holding the ".rpt" templates. RtfGetRpt prefixes it to every report name, so
    ''' ReportPath must be called before ReportFile or the ReportAuto helpers.
    ''' </summary>
    Private mstrRtfPath As String
    ''' <summary>
    ''' Set only when text flagged as data is appended and is non-empty. ReportEmpty returns its
    ''' negation, and ReportNew clears it.
    ''' </summary>
    Private mblnData As Boolean
    ''' <summary>
    ''' Records that data-flagged text was written since the last page break, so PageBefore emits a
    ''' break only after a page that has content.
    ''' </summary>
    Private mblnPagBefore As Boolean = False
    ''' <summary>
    ''' Path of the report being built: the temporary name minus its last four characters.
    ''' ReportKill deletes both this path and the same path with ".tmp".
    ''' </summary>
    Protected mstrRpt As String
    ''' <summary>
    ''' Set only in the fast mode. While it is Nothing, ReportAdd reopens the file for each append.
    ''' Anything that reads, copies or deletes the file closes it first.
    ''' </summary>
    Protected mobjRptWr As System.IO.TextWriter = Nothing
    Protected mclsMsg As EcMsg
    ''' <summary>
    ''' Raised for a placeholder when ClasseBase is Nothing. The handler replaces the caption in
    ''' place with the text to insert.
    ''' </summary>
    Public Event OnLink(ByRef rstrCaption As String)
    ''' <summary>
    ''' Raised for the "us" format code. rstrFormatted arrives holding ToString of the value, and
    ''' whatever the handler leaves in it is inserted.
    ''' </summary>
    Public Event OnFormat(ByVal vstrPropertyName As String, ByRef robjItem As Object, ByRef rstrFormatted As String)
    ''' <summary>
    ''' Raised for "AD." placeholders in DataRow templates. The value the handler supplies is then
    ''' formatted like a column value.
    ''' </summary>
    Public Event OnCalc(ByVal vstrPropertyName As String, ByRef robjValue As Object)

    ''' <summary>
    ''' Source of placeholder values. The ReportAuto helpers overwrite it on every call, and
    ''' PageBeforeOrientation leaves it set to Me.
    ''' </summary>
    Public Property ClasseBase As Object = Nothing
    ''' <summary>
    ''' Substituted for "?" in an indexed path segment such as "Items(?)", so one template can serve
    ''' each element in turn.
    ''' </summary>
    Public Property Index As Integer
    ''' <summary>
    ''' Reset to True before each placeholder. FmtObj clears it for "IM" and "BM", and an OnLink
    ''' handler may clear it; the value is then inserted raw instead of being escaped by
    ''' RtfFormatStr.
    ''' </summary>
    Public Property Format As Boolean
    ''' <summary>
    ''' When non-empty, numeric values equal to ValueToReplace print as this text for the "f0"-"f9",
    ''' "n0" and fallback codes. For example, "-" with 0 turns 0 into "-".
    ''' </summary>
    Public Property ZeroReplace As String = ""
    Public Property ValueToReplace As Double = 0
    ''' <summary>
    ''' The EcPage* values can be read by placeholders in header and footer text, because
    ''' PageBeforeOrientation resolves that text against this instance.
    ''' </summary>
    Public Property EcPageUserName As String = ""
    Public Property EcPageUserAddr As String = ""
    Public Property EcPagePathFileName As String = ""
    ''' <summary>
    ''' Appended after the header and footer, on the first PageBeforeOrientation call only.
    ''' </summary>
    Public Property EcPageHeaderEnding As String = "\viewkind4\uc1"
    Public Property EcPageHeadFontNumber As String = "\f1"
    Public Property EcPageFootFontNumber As String = "\f1"

    Public ReadOnly Property EcPageOnlyFileName As String
        Get
            Return IO.Path.GetFileNameWithoutExtension(EcPagePathFileName)
        End Get
    End Property
    ''' <summary>
    ''' The date and time properties read the clock on each access.
    ''' </summary>
    Public ReadOnly Property EcPageDateLong As String
        Get
            Return Now.ToLongDateString
        End Get
    End Property
    Public ReadOnly Property EcPageDateShort As String
        Get
            Return Now.ToShortDateString
        End Get
    End Property
    Public ReadOnly Property EcPageTimeLong As String
        Get
            Return Now.ToLongTimeString
        End Get
    End Property
    Public ReadOnly Property EcPageTimeShort As String
        Get
            Return Now.ToShortTimeString
        End Get
    End Property


    Public Sub New()
        mclsMsg = New EcMsg()
    End Sub

    Public Sub New(vclsMsg As EcMsg)
        mclsMsg = vclsMsg
    End Sub

    ''' <summary>
    ''' Loads the named template and resolves its placeholders before appending. vblnData marks the
    ''' text as content for ReportEmpty and for page breaks.
    ''' </summary>
    Public Sub ReportFile(ByVal vstrRpt As String, Optional ByVal vblnData As Boolean = True)
        Me.ReportText(RtfGetRpt(vstrRpt), vblnData)
    End Sub
    Public Sub ReportText(ByVal vstrRptTxt As String, Optional ByVal vblnData As Boolean = True)
        ReportAdd(RtfCicloLink(vstrRptTxt), vblnData)
    End Sub

    Public Sub ReportPath(ByVal vstrRpt As String)
        mstrRtfPath = vstrRpt
    End Sub

    Public Function ReportEmpty() As Boolean
        Return Not mblnData
    End Function

    <Obsolete("RTF - Utilizzare invece ReportNewFast")>
    Public Function ReportNew() As Boolean
        Return ReportNew(True)
    End Function
    Public Function ReportNewFast() As Boolean
        Return ReportNew(False)
    End Function

    ''' <summary>
    ''' Stores the values that header and footer placeholders read, then starts a report in fast
    ''' mode.
    ''' </summary>
    Public Function ReportNewHeadFoot(ByVal vstrUserName As String, ByVal vstrUserAddress As String, ByVal vstrPathFileName As String) As Boolean
        EcPageUserName = vstrUserName
        EcPageUserAddr = vstrUserAddress
        EcPagePathFileName = vstrPathFileName

        Return ReportNew(False)
    End Function
    ''' <summary>
    ''' Clears both flags and gets a temporary name from EcSystem.OpenTemp. The report path is that
    ''' name minus four characters; a name of four characters or fewer is rejected and the method
    ''' returns False.
    ''' </summary>
    Private Function ReportNew(ByVal vblnAutoFlush As Boolean) As Boolean
        On Error GoTo L0
        Dim lintPos As Integer, lblnOk As Boolean
        mblnPagBefore = False : mblnData = False

        lblnOk = EcSystem.OpenTemp(mstrRpt, "RPT")

        If lblnOk Then
            lintPos = Len(mstrRpt) - Len(".tmp")
            If lintPos > 0 Then
                mstrRpt = Left(mstrRpt, lintPos)
                If Not vblnAutoFlush Then
                    ' Overwrites any file at the derived path. ASCII encoding turns characters
                    ' above 127 into '?', so values pass through RtfFormatStr's escapes first.
                    mobjRptWr = My.Computer.FileSystem.OpenTextFileWriter(mstrRpt, False, System.Text.Encoding.ASCII)
                    lblnOk = mobjRptWr IsNot Nothing
                End If
            Else
                mstrRpt = "" : lblnOk = False
            End If
        Else
            mstrRpt = "" : lblnOk = False
        End If
        Return lblnOk
' When ErrNext returns True, the failing statement is skipped; otherwise it is retried.
L0:
        If mclsMsg.ErrNext(Err, "ReportNew") Then Resume Next
        Resume
    End Function

    ''' <summary>
    ''' Appends text as given, with no placeholder processing, using the writer if one is open or
    ''' appending to the file otherwise.
    ''' </summary>
    Public Function ReportAdd(ByVal vstrReport As String, Optional ByVal vblnData As Boolean = True) As Integer
        On Error GoTo L2

        ' Set before the write, even for empty text.
        mblnPagBefore = mblnPagBefore Or vblnData

        On Error GoTo L1
        If mobjRptWr Is Nothing Then
            My.Computer.FileSystem.WriteAllText(mstrRpt, vstrReport, True, System.Text.Encoding.ASCII)
        Else
            mobjRptWr.Write(vstrReport)
        End If

        ' Empty strings never count as content, so ReportEmpty stays True if only empty data was
        ' added.
        If vblnData And Len(vstrReport) > 0 Then mblnData = True
L0:
        Return 0
L1:
        ' VB errors 70 (permission denied) and 75 (path/file access) let the user retry the write.
        ' Cancel returns 0 without writing, and any other error falls through to the general
        ' handler.
        If Err.Number = 70 Or Err.Number = 75 Then
            Select Case MsgBox(String.Format(My.Resources.Resources.strEcRtfErr03, CStr(Err.Number)), MsgBoxStyle.RetryCancel Or MsgBoxStyle.Critical, mclsMsg.MsgTitle)
                Case MsgBoxResult.Retry : Resume
                Case Else : GoTo L0
            End Select
        End If
L2:
        If mclsMsg.ErrNext(Err, "ReportAdd") Then Resume Next
        Resume
    End Function

    ''' <summary>
    ''' Closes the writer before deleting. Errors are ignored, so the method can be called when
    ''' neither file exists.
    ''' </summary>
    Public Function ReportKill() As Integer
        On Error Resume Next
        If mobjRptWr IsNot Nothing Then
            mobjRptWr.Close()
            mobjRptWr = Nothing
        End If

        Kill(mstrRpt)
        Kill(mstrRpt & ".tmp")

        Return 0
    End Function

    ''' <summary>
    ''' For data text, first writes an ignorable RTF destination ("\*") naming the template, then
    ''' appends the template resolved against vobjVal.
    ''' </summary>
    Protected Sub ReportAuto(ByVal vstrReport As String, ByVal vobjVal As Object, Optional ByVal vblnDati As Boolean = True)
        ClasseBase = vobjVal
        If vblnDati Then ReportAdd("{\*\EcRptName " + vstrReport + "}" + vbNewLine, False)
        ReportFile(vstrReport, vblnDati)
    End Sub
    ''' <summary>
    ''' DataRow counterpart: placeholders read columns through RtfCicloLinkTbl rather than property
    ''' paths.
    ''' </summary>
    Protected Sub ReportAutoDRow(ByVal vstrReport As String, ByVal vobjVal As DataRow, Optional ByVal vblnDati As Boolean = True)
        ClasseBase = vobjVal
        If vblnDati Then ReportAdd("{\*\EcRptName " + vstrReport + "}" + vbNewLine, False)
        ReportAdd(RtfCicloLinkTbl(RtfGetRpt(vstrReport)), vblnDati)
    End Sub
    ''' <summary>
    ''' Takes the template text directly instead of from a file. For data, a line break follows the
    ''' text.
    ''' </summary>
    Protected Sub ReportAutoRes(ByVal vstrReportStr As String, ByVal vobjVal As Object, Optional ByVal vblnDati As Boolean = True)
        ClasseBase = vobjVal
        ReportAdd(RtfCicloLink(vstrReportStr), vblnDati)
        If vblnDati Then ReportAdd(vbNewLine, False)
    End Sub
    ''' <summary>
    ''' Unlike ReportAutoRes, the line break comes before the text.
    ''' </summary>
    Protected Sub ReportAutoResDRow(ByVal vstrReportStr As String, ByVal vobjVal As DataRow, Optional ByVal vblnDati As Boolean = True)
        ClasseBase = vobjVal
        If vblnDati Then ReportAdd(vbNewLine, False)
        ReportAdd(RtfCicloLinkTbl(vstrReportStr), vblnDati)
    End Sub

    ''' <summary>
    ''' Emits a page break only when data was added since the previous break, then clears the flag.
    ''' Called before the first record, it writes nothing.
    ''' </summary>
    Protected Sub PageBefore()
        If mblnPagBefore Then ReportAdd("\pard\page\par", False)
        mblnPagBefore = False
    End Sub
    ''' <summary>
    ''' VB Static locals in an instance method keep their values per instance. The first call writes
    ''' margins, optional landscape orientation, header, footer and EcPageHeaderEnding, with no page
    ''' break. Later calls with the same orientation only call PageBefore, while a changed
    ''' orientation starts a new section with its own header and footer. Each piece goes through
    ''' ReportAutoRes with Me as non-data text.
    ''' </summary>
    Protected Sub PageBeforeOrientation(Optional ByVal vblnLandscape As Boolean = False)
        Static lblnLandscape As Boolean = False
        Static lblnInitialized As Boolean = False

        If Not lblnInitialized Then
            lblnInitialized = True

            Dim lobjPage As New EcRftPage

            lobjPage.LoadFromIni()
            ReportAutoRes(lobjPage.Margin(False) + vbNewLine, Me, False)
            If vblnLandscape Then ReportAutoRes(lobjPage.Orientation(True) + vbNewLine, Me, False)
            ReportAutoRes(lobjPage.Header(Me.EcPageHeadFontNumber) + vbNewLine + lobjPage.Footer(Me.EcPageFootFontNumber) + Me.EcPageHeaderEnding, Me, False)
        ElseIf lblnLandscape = vblnLandscape Then
            PageBefore()
        Else
            Dim lobjPage As New EcRftPage

            lobjPage.LoadFromIni()
            ' A section change is written instead of a page break, and mblnPagBefore is left as it
            ' was.
            ReportAutoRes(lobjPage.Section(vblnLandscape) + vbNewLine + lobjPage.Header(Me.EcPageHeadFontNumber) + vbNewLine + lobjPage.Footer(Me.EcPageFootFontNumber), Me, False)
        End If

        lblnLandscape = vblnLandscape
    End Sub

    ''' <summary>
    ''' Saves to the name derived from the job name without asking.
    ''' </summary>
    Public Function RtfSaveAndOpenAuto(ByVal vstrJobName As String, ByVal vstrExtension As String, ByVal vstrPostfix As String, ByVal vblnAutoOpen As Boolean, ByRef frmOwner As Form) As Integer
        Return RtfSaveOpen(vstrJobName, vstrExtension, vstrPostfix, vblnAutoOpen, False, frmOwner)
    End Function
    ''' <summary>
    ''' Same, but lets the user choose the target in a save dialog.
    ''' </summary>
    Public Function RtfSaveAndOpen(ByVal vstrJobName As String, ByVal vstrExtension As String, ByVal vstrPostfix As String, ByVal vblnAutoOpen As Boolean, ByRef frmOwner As Form) As Integer
        Return RtfSaveOpen(vstrJobName, vstrExtension, vstrPostfix, vblnAutoOpen, True, frmOwner)
    End Function
    ''' <summary>
    ''' Closes the writer and measures the report with FileOpen/LOF, copying only when it holds more
    ''' than one byte. Otherwise, or if it cannot be opened, it shows a notice in dialog mode and
    ''' returns 0. "C:\Out\Job.doc" with postfix "_A" becomes "C:\Out\Job_A.RTF". Returns the
    ''' OpenApps result when auto-opening, otherwise the byte length.
    ''' </summary>
    Private Function RtfSaveOpen(ByVal vstrJobName As String, ByVal vstrExtension As String, ByVal vstrPostfix As String, ByVal vblnAutoOpen As Boolean, ByVal vblnDialog As Boolean, ByRef frmOwner As Form) As Long
        Dim lintFree As Integer, lstrFileName As String, lstrName As String, lstrExtension As String
        Dim lstrDefaultPath As String, llngRet As Long, lbytType As Byte

        If mobjRptWr IsNot Nothing Then
            mobjRptWr.Close()
            mobjRptWr = Nothing
        End If

        lintFree = FreeFile()

        On Error GoTo L0
        FileOpen(lintFree, mstrRpt, OpenMode.Input)
        llngRet = LOF(lintFree)
        FileClose(lintFree)

        On Error GoTo L3
        If llngRet > 1 Then
            lstrName = vstrJobName
            lstrExtension = System.IO.Path.GetExtension(lstrName)
            lstrName = Left(lstrName, Len(lstrName) - CInt(IIf(lstrExtension.Length > 0, Len(lstrExtension), 0)))
            lstrName = lstrName + vstrPostfix + ".RTF"
            If vblnDialog Then
                ' Splits the proposed name at the last slash into the dialog's default folder and
                ' file name.
                lstrDefaultPath = Mid(lstrName, 1, EcSystem.LastSlash(lstrName))
                lstrName = Right(lstrName, Len(lstrName) - EcSystem.LastSlash(lstrName))

                lbytType = 1
                lstrFileName = EcSystem.SaveDlgFile(frmOwner, My.Resources.strEcRtfMsg01, "RTF", lstrDefaultPath,
                                                    My.Resources.strEcRtfMsg02 + " (*.rtf)|*.rtf|" + My.Resources.strEcRtfMsg03 + " (*.*)|*.*", lstrName, lbytType)
                ' An empty result means the dialog was cancelled, so the temporary files are
                ' removed.
                If lstrFileName = "" Then
                    ReportKill()
                    Return 0
                Else
                    ' Appends the extension when the chosen name lacks it, compared
                    ' case-insensitively.
                    If UCase(Right(lstrFileName, 4)) <> ".RTF" Then lstrFileName = lstrFileName + ".RTF"
                End If
            Else
                lstrFileName = lstrName
            End If
            On Error GoTo L2 'imposta subito lo stesso messaggio se non può scrivere
            ' A one-character write raises the same errors a copy would, so a locked or read-only
            ' target reaches the retry prompt first. FileCopy then overwrites it.
            My.Computer.FileSystem.WriteAllText(lstrFileName, "x", False, System.Text.Encoding.ASCII)
            FileCopy(mstrRpt, lstrFileName)
            ' The temporary files are deleted only after a successful copy.
            ReportKill()

            If vblnAutoOpen Then
                llngRet = EcSystem.OpenApps(lstrFileName)
            End If
            ' Skips the empty-report notice.
            GoTo L1
        End If
L0:
        If vblnDialog Then mclsMsg.Message(My.Resources.strEcRtfMsg04, "x", "")
        llngRet = 0
L1:
        Return llngRet
L2:
        ' Error 57 (device I/O) is also offered a retry. Cancel deletes the temporary files and
        ' returns 0.
        If Err.Number = 70 Or Err.Number = 75 Or Err.Number = 57 Then
            Select Case MsgBox(EcBase.ECStringFormat(My.Resources.strEcRtfErr04, CStr(Err.Number), lstrFileName), MsgBoxStyle.RetryCancel Or MsgBoxStyle.Critical, mclsMsg.MsgTitle)
                Case MsgBoxResult.Retry : Resume
                Case Else : ReportKill() : llngRet = 0 : GoTo L1
            End Select
        End If
L3:
        If mclsMsg.ErrNext(Err, "RtfSaveAndOpen") Then Resume Next
        Resume
    End Function
    ''' <summary>
    ''' Closes the writer so buffered text reaches disk, then returns the whole report. Errors are
    ''' ignored, so a failed read returns Nothing, and the files stay until ReportKill.
    ''' </summary>
    Public Function ReportCloseAndGet() As String
        Dim lstrRep As String

        On Error Resume Next
        If mobjRptWr IsNot Nothing Then
            mobjRptWr.Close()
            mobjRptWr = Nothing
        End If

        lstrRep = My.Computer.FileSystem.ReadAllText(mstrRpt, System.Text.Encoding.ASCII)
        Return lstrRep
    End Function
    ''' <summary>
    ''' A placeholder holds a two-character format code, one ignored character, then a property path
    ''' from position 4, e.g. "tx.Order.Date". Each is replaced by RtfOnLink's result, escaped
    ''' unless Format was cleared. The search resumes where the replacement begins.
    ''' </summary>
    Public Function RtfCicloLink(ByVal rstrRtf As String) As String
        On Error GoTo L0
        Dim lintIn1 As Integer, lintIn2 As Integer, lstrCaption As String

        lintIn1 = 1
        lintIn2 = 1
        lintIn1 = InStr(lintIn1, rstrRtf, "\'ab")
        While lintIn1 > 0
            lintIn2 = InStr(lintIn1, rstrRtf, "\'bb")
            lstrCaption = Mid(rstrRtf, lintIn1 + Len("\'ab"), lintIn2 - lintIn1 - Len("\'ab"))

            Format = True
            RtfOnLink(lstrCaption)
            If Format Then
                ' Keeps the text before the opening escape and after the closing one, dropping
                ' both markers.
                rstrRtf = Left(rstrRtf, lintIn1 - 1) + RtfFormatStr(lstrCaption) + Mid(rstrRtf, lintIn2 + Len("\'bb"))
            Else
                rstrRtf = Left(rstrRtf, lintIn1 - 1) + lstrCaption + Mid(rstrRtf, lintIn2 + Len("\'bb"))
            End If

            lintIn1 = InStr(lintIn1, rstrRtf, "\'ab")
        End While

        Return rstrRtf
L0:
        If mclsMsg.ErrNext(Err, "RtfCicloLink") Then Resume Next
        Resume
    End Function
    ''' <summary>
    ''' Same scan, but the path from position 4 is a column name, or "AD." plus a name passed to
    ''' OnCalc. Column values go through EcBase.NullDef with "" for String columns and 0 otherwise,
    ''' then FmtObj. Unlike RtfCicloLink, no \{ \} segments are processed.
    ''' </summary>
    Protected Function RtfCicloLinkTbl(ByVal rstrRtf As String) As String
        Dim lintIn1 As Integer, lintIn2 As Integer, lstrCaption As String, lstrProperty As String

        lintIn1 = InStr(1, rstrRtf, "\'ab")
        lintIn2 = 1

        On Error GoTo L0
        While lintIn1 > 0
            lintIn2 = InStr(lintIn1, rstrRtf, "\'bb")
            lstrCaption = Mid(rstrRtf, lintIn1 + Len("\'ab"), lintIn2 - lintIn1 - Len("\'ab"))

            Format = True

            lstrProperty = Mid(lstrCaption, 4)
            If ClasseBase Is Nothing Then
                RaiseEvent OnLink(lstrCaption)
            Else
                Dim lobjVal As Object = Nothing

                If Mid(lstrProperty, 1, 3) = "AD." Then
                    RaiseEvent OnCalc(Mid(lstrProperty, 4), lobjVal)
                Else
                    Dim lobjDefVal As Object = 0

                    If CType(ClasseBase, DataRow).Table.Columns(lstrProperty).DataType.Name = "String" Then
                        lobjDefVal = ""
                    End If

                    lobjVal = EcBase.NullDef(CType(ClasseBase, DataRow).Item(lstrProperty), lobjDefVal)
                End If

                lstrCaption = FmtObj(lobjVal, Left(lstrCaption, 2), lstrProperty)
            End If

            If Format Then
                rstrRtf = Left(rstrRtf, lintIn1 - 1) + RtfFormatStr(lstrCaption) + Mid(rstrRtf, lintIn2 + Len("\'bb"))
            Else
                rstrRtf = Left(rstrRtf, lintIn1 - 1) + lstrCaption + Mid(rstrRtf, lintIn2 + Len("\'bb"))
            End If

            lintIn1 = InStr(lintIn1, rstrRtf, "\'ab")
        End While

        Return rstrRtf
L0:
        If mclsMsg.ErrNext(Err, "RtfCicloLinkTbl") Then Resume Next
        Resume
    End Function

    ''' <summary>
    ''' Reads folder + name + ".rpt" as ASCII. A missing file shows a warning and returns "".
    ''' </summary>
    Public Function RtfGetRpt(ByVal vstrRpt As String) As String
        Dim lstrFile As String

        On Error GoTo L0
        lstrFile = EcSystem.AddSlash(mstrRtfPath) + vstrRpt + ".rpt"
        If EcSystem.ExistFile(lstrFile) Then
            Return My.Computer.FileSystem.ReadAllText(lstrFile, System.Text.Encoding.ASCII)
        Else
            mclsMsg.Message(EcBase.ECStringFormat("Attenzione! Report non trovato\n{0}", lstrFile), "x", "")
            Return ""
        End If
L0:
        If mclsMsg.ErrNext(Err, "RtfGetRpt") Then Resume Next
        Resume
    End Function
    ''' <summary>
    ''' Makes text RTF-safe: trims trailing blanks and control characters, escapes the rest and
    ''' ensures a leading space. For example, "a{b" becomes " a\{b", and "x", CR, LF, "y" becomes "
    ''' x \par y" because an LF after a CR is dropped.
    ''' </summary>
    Private Function RtfFormatStr(ByVal vstrText As Object, Optional ByVal vstrFormat As String = "") As String
        On Error GoTo L1
        Dim lstrT As String, lintL As Integer

        If vstrFormat = "" Then
            lstrT = vstrText
        Else
            lstrT = Strings.Format(vstrText, vstrFormat)
        End If
        lstrT = EcBase.NullTrim(lstrT)
        lstrT = RTrim(lstrT)

        ' Removes every trailing character up to and including space, control characters included.
        For lintL = Len(lstrT) To 1 Step -1
            If Mid(lstrT, lintL, 1) <= " " Then
                lstrT = Left$(lstrT, lintL - 1)
            Else
                Exit For
            End If
        Next lintL

        ' Walking from the end, each replacement changes lstrTT only at or right of lintL, so
        ' earlier positions still match lstrT. Reading from lstrT keeps inserted escapes from
        ' being reprocessed.
        Dim lstrTT As String = lstrT
        For lintL = Len(lstrT) To 1 Step -1
            Select Case AscW(Mid(lstrT, lintL, 1))
                Case 13 ' 0x0D Chr(13) \r
                    lstrTT = Left(lstrTT, lintL - 1) & " \par " & Mid(lstrTT, lintL + 1) ' \par =carattere a capo
                Case 10 ' 0x0A Chr(10) \n
                    If lintL > 1 Then
                        If AscW(Mid(lstrT, lintL - 1, 1)) = 13 Then
                            lstrTT = Left$(lstrTT, lintL - 1) & Mid(lstrTT, lintL + 1) ' \par
                        Else
                            lstrTT = Left(lstrTT, lintL - 1) + " \line  " + Mid(lstrTT, lintL + 1) ' \line =a capo senza spaziatura (riservato per le tabelle)
                        End If
                    Else
                        lstrTT = Left(lstrTT, lintL - 1) + " \line  " + Mid(lstrTT, lintL + 1) ' \line =a capo senza spaziatura (riservato per le tabelle)
                    End If
                Case 9 ' 0x09 Chr(9) \t
                    lstrTT = Left(lstrTT, lintL - 1) & "\tab " & Mid(lstrTT, lintL + 1) ' \tab=carattere Tab
                Case 123 ' 0x7B Chr(123) { raddopio
                    lstrTT = Left(lstrTT, lintL - 1) & "\" & Mid(lstrTT, lintL)
                Case 125 ' 0x7D Chr(125) } raddopio
                    lstrTT = Left(lstrTT, lintL - 1) & "\" & Mid(lstrTT, lintL)
                Case 92 ' 0x5C Chr(92) \ raddopio
                    lstrTT = Left(lstrTT, lintL - 1) & "\" & Mid(lstrTT, lintL)
                Case 254 ' 0xFE Chr(254)
                    lstrTT = Left(lstrTT, lintL - 1) & "\bullet " & Mid(lstrTT, lintL + 1)
                Case 39 ' 0x27 Chr(39) ' Apice (')
                    lstrTT = Left(lstrTT, lintL - 1) & "\rquote " & Mid(lstrTT, lintL + 1)
                Case 34 ' 0x22 Chr(34) ' Apici ("")
                    lstrTT = Left(lstrTT, lintL - 1) & "\rdblquote " & Mid(lstrTT, lintL + 1)
                Case Is > 255
                    lstrTT = Left(lstrTT, lintL - 1) + "\u" + CStr(AscW(Mid(lstrT, lintL, 1))) + "?" + Mid(lstrTT, lintL + 1)
                Case Is > 127
                    lstrTT = Left(lstrTT, lintL - 1) & "\'" & Hex(Asc(Mid(lstrT, lintL, 1))) & Mid(lstrTT, lintL + 1) ' \'=carattere ASCII su ANSI
                ' Any other control character is dropped.
                Case Is < 32
                    lstrTT = Left(lstrTT, lintL - 1) + Mid(lstrTT, lintL + 1)
            End Select
        Next lintL

        ' If a placeholder directly follows a control word, this space keeps the value's first
        ' character from being read as part of that word.
        If Left$(lstrTT, 1) <> " " Then lstrTT = " " + lstrTT

        Return lstrTT
L1:
        If mclsMsg.ErrNext(Err, "RtfFormatStr") Then Resume Next
        Resume
    End Function

    ''' <summary>
    ''' First, each \{...\} segment has every character shifted up by 848 code points and its
    ''' markers removed, repeating until none remain. Then the caption becomes OnLink's result when
    ''' ClasseBase is Nothing. Otherwise, "AD." at positions 4-6 reads the following path from this
    ''' instance, DBNull gives "", and any other path from position 4 is read on ClasseBase,
    ''' formatted by the first two characters.
    ''' </summary>
    Private Sub RtfOnLink(ByRef rstrCaption As String)
        On Error GoTo L0
        Dim lintIn1 As Integer, lintIn2 As Integer, lintI As Integer

        lintIn1 = InStr(rstrCaption, "\{", CompareMethod.Binary)
        lintIn2 = InStr(rstrCaption, "\}", CompareMethod.Binary)
        While lintIn1 > 0
            For lintI = lintIn1 + Len("\{") To lintIn2 - 1
                Mid(rstrCaption, lintI, 1) = ChrW(AscW(Mid(rstrCaption, lintI, 1)) + 848)
            Next
            rstrCaption = Left(rstrCaption, lintIn2 - 1) + Mid(rstrCaption, lintIn2 + Len("\}"))
            rstrCaption = Left(rstrCaption, lintIn1 - 1) + Mid(rstrCaption, lintIn1 + Len("\{"))

            lintIn1 = InStr(rstrCaption, "\{", CompareMethod.Binary)
            lintIn2 = InStr(rstrCaption, "\}", CompareMethod.Binary)
        End While

        If ClasseBase Is Nothing Then
            RaiseEvent OnLink(rstrCaption)
        Else
            If Mid(rstrCaption, 4, 3) = "AD." Then
                rstrCaption = FmtObj(GetPropVal(Me, Mid(rstrCaption, 7)), Left(rstrCaption, 2), Mid(rstrCaption, 7))
            Else
                If IsDBNull(ClasseBase) Then
                    rstrCaption = ""
                Else
                    rstrCaption = FmtObj(GetPropVal(ClasseBase, Mid(rstrCaption, 4)), Left(rstrCaption, 2), Mid(rstrCaption, 4))
                End If
            End If
        End If
        Exit Sub
L0:
        If mclsMsg.ErrNext(Err, "clsRtf_OnLink _" + rstrCaption) Then Resume Next
        Resume
    End Sub
    ''' <summary>
    ''' Walks a dotted path recursively: GetFirstProp reads the first segment and the remainder is
    ''' passed on. "Order.Lines(2).Qty" reads Order, then Lines(2), then Qty. An empty path gives
    ''' "", and a Nothing object at any depth gives Nothing.
    ''' </summary>
    Private Function GetPropVal(ByVal vobjVal As Object, ByVal vstrProp As String) As Object
        On Error GoTo L1

        If vstrProp = "" Then
            Return ""
        ElseIf vobjVal IsNot Nothing Then
            If InStr(vstrProp, ".") = 0 Then
                Return GetFirstProp(vobjVal, vstrProp)
            Else
                Return GetPropVal(GetFirstProp(vobjVal, vstrProp), Mid(vstrProp, InStr(vstrProp, ".") + 1))
            End If
        Else
            Return Nothing
        End If
L1:
        If mclsMsg.ErrNext(Err, "GetPropVal") Then Resume Next
        Resume
    End Function

    ''' <summary>
    ''' Reads the segment before the first dot through EcSystem.GetObjValue. An index in parentheses
    ''' goes as a one-element array, e.g. "Lines(2).Qty" reads Lines with index 2. The parenthesis
    ''' positions come from lstrProp but are applied to vstrProp; they match because lstrProp is its
    ''' prefix.
    ''' </summary>
    Private Function GetFirstProp(ByVal vobjVal As Object, ByVal vstrProp As String) As Object
        Dim lintIndex As Integer, lstrProp As String, lobjVal As Object
        Dim lobjIndex(0) As Object, lintInA As Integer, lintInC As Integer, lstrIndex As String

        lintIndex = InStr(vstrProp, ".")
        On Error GoTo L1

        If lintIndex = 0 Then
            lstrProp = vstrProp
        Else
            lstrProp = Left(vstrProp, lintIndex - 1)
        End If

        lintInA = InStr(lstrProp, "(")
        lintInC = InStr(lstrProp, ")")

        If lintInA = 0 Then
            lobjVal = EcSystem.GetObjValue(vobjVal, lstrProp, Nothing)
        Else
            lstrIndex = Mid(vstrProp, lintInA + 1, lintInC - lintInA - 1)
            ' "?" takes the Index property, and any other text is converted with CInt.
            lobjIndex(0) = CInt(IIf(lstrIndex = "?", Index, lstrIndex))
            lobjVal = EcSystem.GetObjValue(vobjVal, Left(lstrProp, lintInA - 1), lobjIndex)
        End If

        Return lobjVal
L1:
        If mclsMsg.ErrNext(Err, "GetFirstProp=" + vstrProp) Then Resume Next
        Resume
    End Function

    ''' <summary>
    ''' Maps the two-character code to a rendering, with no error handler of its own. "X3" gives "X"
    ''' for 3 and " " otherwise; "XT" and "XF" mark True and False. Codes matching no case fall to
    ''' Case Else, whose last character sets the decimal count.
    ''' </summary>
    Private Function FmtObj(ByVal vobjVal As Object, ByVal vstrFmt As String, ByVal vstrPropertyName As String) As String
        Select Case vstrFmt
            Case "tx" ' TESTO
                Return CStr(vobjVal)
            Case "dt" ' data
                Return CDate(vobjVal).ToShortDateString
            Case "DT" ' Data estesa
                Return CDate(vobjVal).ToLongDateString
            Case "d1" ' giorno e mese
                Return Strings.Format(vobjVal, "dd MMMM")
            Case "IM" ' DISEGNI E IMMAGINI
                Format = False
                Return CStr(vobjVal)
            Case "BM" ' Bit-Map
                Format = False
                Dim vobjBmp As Bitmap = DirectCast(vobjVal, Bitmap)

                ' The bitmap becomes an RTF PNG picture through EcRTF, so Format was cleared to
                ' keep it from being escaped.
                Return New EcRTF().RtfPicturePNG(vobjBmp, vobjBmp.Width, vobjBmp.Height)
            Case "X0", "X1", "X2", "X3", "X4", "X5", "X6", "X7", "X8", "X9"
                Return CStr(IIf(CInt(vobjVal) = CInt(Right(vstrFmt, 1)), "X", " "))
            Case "XT"
                Return CStr(IIf(CBool(vobjVal), "X", " "))
            Case "XF"
                Return CStr(IIf(CBool(vobjVal), " ", "X"))
            Case "CC" '  --$CC : Valuta
                Return Strings.Format(vobjVal, "C")
            Case "c0", "c1", "c2", "c3", "c4", "c5", "c6", "c7", "c8", "c9"
                Return Strings.Format(vobjVal, vstrFmt.ToUpper())
            Case "us"
                Dim sto As String = vobjVal.ToString()
                RaiseEvent OnFormat(vstrPropertyName, vobjVal, sto)
                Return sto
            Case "NN"
                Return Strings.Format(CDbl(vobjVal), "F")
            Case "FF"
                Return Strings.Format(CDbl(vobjVal), "N")
            Case "F0", "F1", "F2", "F3", "F4", "F5", "F6", "F7", "F8", "F9"
                ' The "N" format adds group separators: F2 with 1234.5 gives "1,234.50" where
                ' comma is the group separator. The N codes below have none.
                Return Strings.Format(CDbl(vobjVal), "N" + Right(vstrFmt, 1))
            Case "f0", "f1", "f2", "f3", "f4", "f5", "f6", "f7", "f8", "f9"
                If ZeroReplace.Length > 0 AndAlso IsNumeric(vobjVal) AndAlso CDbl(vobjVal) = ValueToReplace Then
                    Return ZeroReplace
                Else
                    Return Strings.Format(CDbl(vobjVal), "N" + Right(vstrFmt, 1))
                End If
            Case "n0"
                If ZeroReplace.Length > 0 AndAlso IsNumeric(vobjVal) AndAlso CDbl(vobjVal) = ValueToReplace Then
                    Return ZeroReplace
                Else
                    Return Strings.Format(CDbl(vobjVal), "0")
                End If
            Case "N0"
                Return Strings.Format(CDbl(vobjVal), "0")
            Case "N1", "N2", "N3", "N4", "N5", "N6", "N7", "N8", "N9"
                ' The digit picks how many zeros follow the point: N3 with 2.5 gives "2.500".
                Return Strings.Format(CDbl(vobjVal), "0." + Left("000000000", CInt(Right(vstrFmt, 1))))
            Case Else
                If ZeroReplace.Length > 0 AndAlso IsNumeric(vobjVal) AndAlso CDbl(vobjVal) = ValueToReplace Then
                    Return ZeroReplace
                Else
                    ' An unlisted code such as "q2" yields "0.00". A last character that isn't a
                    ' digit makes CInt fail.
                    Return Strings.Format(CDbl(vobjVal), "0." + Left("000000000", CInt(Right(vstrFmt, 1))))
                End If
        End Select
    End Function
    ''' <summary>
    ''' Draws the control into a bitmap of the requested size, defaulting to the control's own, and
    ''' returns it as an RTF PNG picture. Finally disposes the bitmap even when conversion throws.
    ''' </summary>
    Public Shared Function Pic2Rtf(ByVal vobjPic As Control, Optional ByVal vintWidth As Integer = 0, Optional ByVal vintHeight As Integer = 0,
                                   Optional ByVal vintFmt As PixelFormat = Drawing.Imaging.PixelFormat.Format24bppRgb) As String
        Dim lobjBmp As Bitmap

        If vintWidth = 0 Then vintWidth = vobjPic.Width
        If vintHeight = 0 Then vintHeight = vobjPic.Height

        lobjBmp = New Bitmap(vintWidth, vintHeight, vintFmt)
        Try
            vobjPic.DrawToBitmap(lobjBmp, New Rectangle(0, 0, lobjBmp.Width, lobjBmp.Height))

            Return New EcRTF().RtfPicturePNG(lobjBmp, lobjBmp.Width, lobjBmp.Height)
        Finally
            lobjBmp.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Captures at the control's own size but passes the requested width and height to
    ''' RtfPicturePNG, unlike Pic2Rtf, which captures at the requested size.
    ''' </summary>
    Public Shared Function Pic2RtfScale(ByVal vobjPic As Control, Optional ByVal vintWidth As Integer = 0, Optional ByVal vintHeight As Integer = 0,
                                        Optional ByVal vintFmt As PixelFormat = Drawing.Imaging.PixelFormat.Format24bppRgb) As String
        Dim lobjBmp As Bitmap

        If vintWidth = 0 Then vintWidth = vobjPic.Width
        If vintHeight = 0 Then vintHeight = vobjPic.Height

        lobjBmp = New Bitmap(vobjPic.Width, vobjPic.Height, vintFmt)
        Try
            vobjPic.DrawToBitmap(lobjBmp, New Rectangle(0, 0, lobjBmp.Width, lobjBmp.Height))

            Return New EcRTF().RtfPicturePNG(lobjBmp, vintWidth, vintHeight)
        Finally
            lobjBmp.Dispose()
        End Try
    End Function


End Class
