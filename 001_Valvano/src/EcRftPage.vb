' Builds the RTF pieces for document info, page size, margins, orientation, section breaks and a
' two-line header and footer, and keeps the header and footer settings in an ini section and in
' PNG files. Each of the eight header and footer slots holds a text whose tags, such as "&p" or
' "&N", DecodeTag turns into RTF fields or placeholders, and each slot has a matching bitmap that
' takes the place of the "&I" tag. LoadFromIni and SaveToIni move margins, slot texts and slot
' images between this object and storage, with IniGetV and IniSetV storing an empty text as a
' one-character marker. Margin, Orientation and Section record the orientation that the client
' width and height read, so a header or footer takes its tab stop from the last of those calls.
' Sample joins the pieces into a test report.
Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms


Public Class EcRftPage
    '---------------------------------------------------------------------
    Private Const INI_FILE As String = "Ec-Menu"
    Private Const INI_OPTS As String = "RtfPage"
    ''' <summary>
    ''' Multiplies a millimetre value into twips; margins are kept in millimetres and converted only
    ''' when RTF is written.
    ''' </summary>
    Private Const K_VENT2MM As Double = 56.7            ' 1440 Pt/pollice / 25,4 mm/pollice

    ' Dimensiuoni pagina (in millimetri)
    Public Property MarginTop As Integer = 15
    Public Property MarginBottom As Integer = 15
    Public Property MarginLeft As Integer = 15
    Public Property MarginRight As Integer = 15
    ''' <summary>
    ''' Only Margin and Orientation set this, and Section reaches it through Orientation;
    ''' ClientWidthPt and ClientHeightPt read it to swap the page width and height.
    ''' </summary>
    Private mblnOrientLandscape As Boolean = False
    Public ReadOnly Property OrientationLandscape() As Boolean
        Get
            Return mblnOrientLandscape
        End Get
    End Property
    ''' <summary>
    ''' Each margin accessor converts its millimetre property at call time, so a changed margin
    ''' shows up in the next fragment built.
    ''' </summary>
    Private Function MarginTopPt() As Integer
        Return CInt(MarginTop * K_VENT2MM)
    End Function
    Private Function MarginBottomPt() As Integer
        Return CInt(MarginBottom * K_VENT2MM)
    End Function
    Private Function MarginLeftPt() As Integer
        Return CInt(MarginLeft * K_VENT2MM)
    End Function
    Private Function MarginRightPt() As Integer
        Return CInt(MarginRight * K_VENT2MM)
    End Function
    ''' <summary>
    ''' Usable width between the margins in twips: portrait with defaults gives 11907 − 850 − 850 =
    ''' 10207, while landscape starts from the height, 16839 − 1700 = 15139. Header and Footer put
    ''' their right tab stop here, and Sample sizes its table cell by it.
    ''' </summary>
    Private Function ClientWidthPt() As Integer
        Return If(mblnOrientLandscape, PageHeight, PageWidth) - MarginLeftPt() - MarginRightPt()
    End Function
    ''' <summary>
    ''' Usable height, the mirror of ClientWidthPt: portrait defaults give 16839 − 1700 = 15139
    ''' twips, landscape 11907 − 1700 = 10207.
    ''' </summary>
    Private Function ClientHeightPt() As Integer
        Return If(mblnOrientLandscape, PageWidth, PageHeight) - MarginTopPt() - MarginBottomPt()
    End Function

    ' Dimensiuoni pagina (in twips)
    Public Property PageWidth As Integer = 11907
    Public Property PageHeight As Integer = 16839

    ' Testi in testata e piede in mode "&f"            ' Nome file
    ' !! In caso di 'ImageTag' il contenuto/img viene rimosso e sostituito con 'ImgHead1'
    Public Enum ePageTag
        ''' <summary>
        ''' Values None to Image, 0 to 12, follow the order of the items LoadComboItems adds, so a
        ''' combo index reads as an ePageTag; Custom has no combo item and stands for any free text.
        ''' </summary>
        None
        UserName
        UserAddres
        FileName
        FilePath
        Page
        PageTotal
        TotalPages
        DateShort
        DateLong
        TimeShort
        TimeLong
        Image
        Custom
    End Enum
    ''' <summary>
    ''' Eight text slots, two lines each with a left and right side, for header and footer; each may
    ''' mix tags with free text. By default the header shows user name and address on the left, and
    ''' the footer shows the page number on the right.
    ''' </summary>
    Public Property Head1Left As String = KTAG_UserName
    Public Property Head1Right As String = ""
    Public Property Head2Left As String = KTAG_UserAddress
    Public Property Head2Right As String = ""
    Public Property Foot1Left As String = ""
    Public Property Foot1Right As String = KTAG_Page
    Public Property Foot2Left As String = ""
    Public Property Foot2Right As String = ""

    'Immagini
    Public Property ImgHead1Left As Bitmap = Nothing
    Public Property ImgHead1Right As Bitmap = Nothing
    Public Property ImgHead2Left As Bitmap = Nothing
    Public Property ImgHead2Right As Bitmap = Nothing
    Public Property ImgFoot1Left As Bitmap = Nothing
    Public Property ImgFoot1Right As Bitmap = Nothing
    Public Property ImgFoot2Left As Bitmap = Nothing
    Public Property ImgFoot2Right As Bitmap = Nothing


    ''' <summary>
    ''' Sample hands these to the report object; DecodeTag never reads them and writes placeholders
    ''' for them instead.
    ''' </summary>
    Public Property UserName As String = ""
    Public Property UserAddress As String = ""

    ''' <summary>
    ''' Tags are compared case-sensitively, so "&amp;f" and "&amp;F", "&amp;p" and "&amp;P", and the
    ''' date and time pairs are distinct tags.
    ''' </summary>
    Private Const KTAG_UserName As String = "&N"
    Private Const KTAG_UserAddress As String = "&A"
    Private Const KTAG_FileName As String = "&f"        ' Nome file
    Private Const KTAG_FilePath As String = "&F"        ' Path file
    Private Const KTAG_Page As String = "&p"            ' Page
    Private Const KTAG_TotalPages As String = "&P"      ' Numero di pagine
    Private Const KTAG_DateShort As String = "&d"
    Private Const KTAG_DateLong As String = "&D"        ' Date long
    Private Const KTAG_TimeShort As String = "&t"
    Private Const KTAG_TimeLong As String = "&T"        ' Time long

    ' Simboli speciali
    Private Const KTAG_Image As String = "&I"            'Da concordare
    ' Valore numerico
    Private Const KTAG_INI_EMPTY As Byte = 255     ' Chr(255) - null character (stringa di 1 carattere!)

    ''' <summary>
    ''' Clears the combo and adds thirteen resource strings, one per ePageTag from None to Image in
    ''' enum order; inserting or reordering items would break that index-to-enum match.
    ''' </summary>
    Public Shared Sub LoadComboItems(rcboControl As ComboBox)
        ' Carica stringhe array in Combobox
        rcboControl.Items.Clear()
        rcboControl.Items.Add(My.Resources.strPagEmpty)
        rcboControl.Items.Add(My.Resources.strPagName) ' Nome utente
        rcboControl.Items.Add(My.Resources.strPagAddress)    ' Indirizzo utente
        rcboControl.Items.Add(My.Resources.strPagFileName)   ' Nome file
        rcboControl.Items.Add(My.Resources.strPagFilePath)    ' Path nome file
        rcboControl.Items.Add(My.Resources.strPagPage)                  ' Page
        rcboControl.Items.Add(My.Resources.strPagPageOfTot)
        rcboControl.Items.Add(My.Resources.strPagTotal)                 ' Total Pages
        rcboControl.Items.Add(My.Resources.strPagDateShort)                  ' Date
        rcboControl.Items.Add(My.Resources.strPagDateLong)                 ' Date long
        rcboControl.Items.Add(My.Resources.strPagTimeShort)                  ' Time
        rcboControl.Items.Add(My.Resources.strPagTimeLong)                 ' Time long
        rcboControl.Items.Add(My.Resources.strPagImage)                 ' Simboli speciali
    End Sub

    ' Restituisce 'ePageTag'
    Public Shared Function ConvTag2Enum(ByVal vstrTag As String) As ePageTag
        ' Matches the whole slot text, not a part of it: "" gives None, a single tag gives its
        ' value, and the page-of-total text gives PageTotal. That text is built at run time by
        ' formatting the strPagPageOf resource with "&p" and "&P". Any other text, including a tag
        ' with extra words, falls to Custom.
        Select Case vstrTag
            Case ""
                Return ePageTag.None
            Case KTAG_UserName
                Return ePageTag.UserName
            Case KTAG_UserAddress
                Return ePageTag.UserAddres
            Case KTAG_FileName
                Return ePageTag.FileName
            Case KTAG_FilePath
                Return ePageTag.FilePath
            Case KTAG_Page
                Return ePageTag.Page
            Case String.Format(My.Resources.strPagPageOf, KTAG_Page, KTAG_TotalPages)   '***
                Return ePageTag.PageTotal
            Case KTAG_TotalPages
                Return ePageTag.TotalPages
            Case KTAG_DateShort
                Return ePageTag.DateShort
            Case KTAG_DateLong
                Return ePageTag.DateLong
            Case KTAG_TimeShort
                Return ePageTag.TimeShort
            Case KTAG_TimeLong
                Return ePageTag.TimeLong
            Case KTAG_Image
                Return ePageTag.Image
            Case Else
                Return ePageTag.Custom  ' Testo personalizzato
        End Select
    End Function
    ''' <summary>
    ''' Inverse of ConvTag2Enum taking an Integer, so a combo index can be passed directly; Custom
    ''' and any value outside the enum return an empty string.
    ''' </summary>
    Public Shared Function ConvEnum2Tag(ByVal vintEnum As Integer) As String
        Select Case vintEnum
            Case ePageTag.None
                Return ""
            Case ePageTag.UserName
                Return KTAG_UserName
            Case ePageTag.UserAddres
                Return KTAG_UserAddress
            Case ePageTag.FileName
                Return KTAG_FileName
            Case ePageTag.FilePath
                Return KTAG_FilePath
            Case ePageTag.Page
                Return KTAG_Page
            Case ePageTag.PageTotal
                Return String.Format(My.Resources.strPagPageOf, KTAG_Page, KTAG_TotalPages)    '***
            Case ePageTag.TotalPages
                Return KTAG_TotalPages
            Case ePageTag.DateShort
                Return KTAG_DateShort
            Case ePageTag.DateLong
                Return KTAG_DateLong
            Case ePageTag.TimeShort
                Return KTAG_TimeShort
            Case ePageTag.TimeLong
                Return KTAG_TimeLong
            Case ePageTag.Image
                Return KTAG_Image
            Case Else
                Return ""                   ' Testo personalizzato
        End Select
    End Function
    ''' <summary>
    ''' Each key is read with the current property value as its default. Margins go through IniGet,
    ''' and slot texts through IniGetV so the empty marker is undone. The first exception skips the
    ''' remaining reads and returns False, and values already read are kept.
    ''' </summary>
    Public Function LoadFromIni() As Boolean
        Dim blnRet As Boolean = True
        Try
            MarginTop = IniGet(INI_FILE, INI_OPTS, "MarginTop", MarginTop.ToString)
            MarginBottom = IniGet(INI_FILE, INI_OPTS, "MarginBottom", MarginBottom.ToString)
            MarginLeft = IniGet(INI_FILE, INI_OPTS, "MarginLeft", MarginLeft.ToString)
            MarginRight = IniGet(INI_FILE, INI_OPTS, "MarginRight", MarginRight.ToString)
            Head1Left = IniGetV(INI_FILE, INI_OPTS, "Head1Left", Head1Left)
            Head1Right = IniGetV(INI_FILE, INI_OPTS, "Head1Right", Head1Right)
            Head2Left = IniGetV(INI_FILE, INI_OPTS, "Head2Left", Head2Left)
            Head2Right = IniGetV(INI_FILE, INI_OPTS, "Head2Right", Head2Right)
            Foot1Left = IniGetV(INI_FILE, INI_OPTS, "Foot1Left", Foot1Left)
            Foot1Right = IniGetV(INI_FILE, INI_OPTS, "Foot1Right", Foot1Right)
            Foot2Left = IniGetV(INI_FILE, INI_OPTS, "Foot2Left", Foot2Left)
            Foot2Right = IniGetV(INI_FILE, INI_OPTS, "Foot2Right", Foot2Right)
            ' Images come from fixed file names in the Valvano folder under the user's application
            ' data, the same names SaveToIni writes. A missing file makes LoadImage return
            ' Nothing, so that slot's image is cleared.
            Dim strPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Valvano\"

            ImgHead1Left = LoadImage(strPath & "ImgHead1L.png")
            ImgHead1Right = LoadImage(strPath & "ImgHead1R.png")
            ImgHead2Left = LoadImage(strPath & "ImgHead2L.png")
            ImgHead2Right = LoadImage(strPath & "ImgHead2R.png")
            ImgFoot1Left = LoadImage(strPath & "ImgFoot1L.png")
            ImgFoot1Right = LoadImage(strPath & "ImgFoot1R.png")
            ImgFoot2Left = LoadImage(strPath & "ImgFoot2L.png")
            ImgFoot2Right = LoadImage(strPath & "ImgFoot2R.png")
        Catch ex As Exception
            blnRet = False
        End Try
        Return blnRet
    End Function
    ' Legge/scrive IniFile convertendo da/a Chr(255)
    ' -----------------------------------------------------------------------------------------
    Public Function IniGetV(ByVal vstrFile As String, ByVal vstrSezione As String, ByVal vstrItem As String, Optional ByVal vstrDefault As String = "") As String
        ' Reads through IniGet and maps the marker back to empty, so a stored value of exactly
        ' that one character is never returned as itself.
        IniGetV = IniGet(vstrFile, vstrSezione, vstrItem, vstrDefault)
        If IniGetV = Chr(KTAG_INI_EMPTY) Then IniGetV = ""
    End Function
    Public Sub IniSetV(ByVal vstrFile As String, ByVal vstrSezione As String, ByVal vstrItem As String, ByVal vstrValue As String)
        ' Writes the marker in place of an empty string: Head1Right = "" is stored as the
        ' one-character marker and read back by IniGetV as "".
        IniSet(vstrFile, vstrSezione, vstrItem, IIf(vstrValue.Length = 0, Chr(KTAG_INI_EMPTY), vstrValue).ToString)
    End Sub

    ''' <summary>
    ''' Mirrors LoadFromIni key for key and file for file; the first exception skips the remaining
    ''' writes and returns False.
    ''' </summary>
    Public Function SaveToIni() As Boolean
        Dim blnRet As Boolean = True
        Try
            IniSet(INI_FILE, INI_OPTS, "MarginTop", MarginTop.ToString)
            IniSet(INI_FILE, INI_OPTS, "MarginBottom", MarginBottom.ToString)
            IniSet(INI_FILE, INI_OPTS, "MarginLeft", MarginLeft.ToString)
            IniSet(INI_FILE, INI_OPTS, "MarginRight", MarginRight.ToString)
            IniSetV(INI_FILE, INI_OPTS, "Head1Left", Head1Left)
            IniSetV(INI_FILE, INI_OPTS, "Head1Right", Head1Right)
            IniSetV(INI_FILE, INI_OPTS, "Head2Left", Head2Left)
            IniSetV(INI_FILE, INI_OPTS, "Head2Right", Head2Right)
            IniSetV(INI_FILE, INI_OPTS, "Foot1Left", Foot1Left)
            IniSetV(INI_FILE, INI_OPTS, "Foot1Right", Foot1Right)
            IniSetV(INI_FILE, INI_OPTS, "Foot2Left", Foot2Left)
            IniSetV(INI_FILE, INI_OPTS, "Foot2Right", Foot2Right)

            Dim strPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Valvano\"

            ' Each slot text decides whether its image file is written or deleted, so the texts
            ' must already be set for the files to match them.
            SaveImage(Head1Left, ImgHead1Left, strPath & "ImgHead1L.png")
            SaveImage(Head1Right, ImgHead1Right, strPath & "ImgHead1R.png")
            SaveImage(Head2Left, ImgHead2Left, strPath & "ImgHead2L.png")
            SaveImage(Head2Right, ImgHead2Right, strPath & "ImgHead2R.png")
            SaveImage(Foot1Left, ImgFoot1Left, strPath & "ImgFoot1L.png")
            SaveImage(Foot1Right, ImgFoot1Right, strPath & "ImgFoot1R.png")
            SaveImage(Foot2Left, ImgFoot2Left, strPath & "ImgFoot2L.png")
            SaveImage(Foot2Right, ImgFoot2Right, strPath & "ImgFoot2R.png")

        Catch ex As Exception
            blnRet = False
        End Try
        Return blnRet
    End Function

    '---------------------------------------------------------------------
    Private Shared Function LoadImage(ByVal vstrFile As String) As Drawing.Bitmap
        ' Legge immagine da file
        Dim objImg As Drawing.Bitmap = Nothing
        ' The stream closes on return, so the decoded image is copied into a new Bitmap first; the
        ' copy no longer depends on the stream or holds the file open. Errors from an unreadable
        ' file pass to the caller.
        If IO.File.Exists(vstrFile) Then
            Using FS As New FileStream(vstrFile, FileMode.Open, FileAccess.Read)
                Using objTmp As Image = Image.FromStream(FS)
                    objImg = New Bitmap(objTmp)
                End Using
            End Using
        End If
        Return objImg
    End Function
    Private Sub SaveImage(ByVal vstrTag As String, ByRef vobjImg As Drawing.Bitmap, ByVal vstrFile As String)
        ' Salva immagine su file
        If (vobjImg Is Nothing) OrElse vstrTag <> KTAG_Image Then
            Try
                IO.File.Delete(vstrFile)
            Catch ex As Exception
            End Try
        Else
            Try
                ' Copia dell'immagine in odo da non bloccare il file
                Dim objImg As Bitmap = ImgClone(vobjImg)
                ' The argument is a property passed ByRef, so on return the property is given the
                ' clone in place of the disposed image. A failure below is swallowed, and
                ' SaveToIni still returns True.
                vobjImg = objImg
                ' FileMode.Create replaces any earlier image for this slot, and the stream is
                ' flushed and closed here because no Using block owns it.
                Dim FS As New FileStream(vstrFile, FileMode.Create, FileAccess.ReadWrite)
                objImg.Save(FS, Imaging.ImageFormat.Png)
                FS.Flush()
                FS.Close()
                FS.Dispose()
            Catch ex As Exception

            End Try
        End If
    End Sub
    ''' <summary>
    ''' Redraws the image at its own size onto a new Bitmap and then disposes the input, so the
    ''' caller must drop its reference to the argument and use only the returned copy. DecodeTag and
    ''' SaveImage do this by assigning the result back through a ByRef parameter.
    ''' </summary>
    Public Shared Function ImgClone(ByVal vobjImg As Image) As Bitmap
        ' Dimensioni originali
        Dim objSize As New Size(vobjImg.Width, vobjImg.Height)
        ' Crea bitmap
        Dim objSmall As New Bitmap(objSize.Width, objSize.Height)
        Dim gr As Graphics = Graphics.FromImage(objSmall)
        gr.DrawImage(vobjImg, 0, 0, objSize.Width, objSize.Height)
        gr.Dispose()
        ' Svuota vecchia immagine
        vobjImg.Dispose()
        Return objSmall
    End Function
    ''' <summary>
    ''' Returns Nothing when the dialog is cancelled; otherwise the chosen file is loaded and shrunk
    ''' to fit 600 by 60 by CreaBitmapDaFile.
    ''' </summary>
    Public Shared Function SelectImage() As Bitmap
        ' Visualizza selettore e carica immagine selezionata
        Dim objFSet As New OpenFileDialog
        objFSet.Filter = "Image Files(*.BMP;*.JPG;*.GIF;*.PNG)|*.BMP;*.JPG;*.GIF;*.PNG"
        objFSet.Multiselect = False
        If objFSet.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Return CreaBitmapDaFile(objFSet.FileName)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' A load failure is swallowed and leaves Nothing, which skips the resize and is returned as it
    ''' is.
    ''' </summary>
    Private Shared Function CreaBitmapDaFile(ByVal vstrFilePath As String) As Bitmap
        ' Carica immagine
        Dim objImg As Bitmap = Nothing
        Try
            objImg = LoadImage(vstrFilePath)
        Catch ex As Exception
        End Try

        ' Ridimensione se eccede dalle specifiche: 600x60
        If objImg IsNot Nothing AndAlso (objImg.Width > 600 OrElse objImg.Height > 60) Then
            ' Width is capped first, then height, each step keeping the aspect ratio. A 1200×100
            ' image becomes 600×50 after the first step and stays there; a 300×120 image skips the
            ' first step and becomes 150×60. The height step can only shrink further, so both
            ' limits hold at the end.
            Dim intW As Integer = objImg.Width
            Dim intH As Integer = objImg.Height
            If intW > 600 Then
                intH = CInt((intH * 600) / intW)
                intW = 600
            End If
            If intH > 60 Then
                intW = CInt((intW * 60) / intH)
                intH = 60
            End If
            ' ScaleImage gets the target rectangle, and the image it returns replaces the loaded
            ' one.
            objImg = ScaleImage(objImg, New Rectangle(0, 0, intW, intH), True, True)
        End If

        ' Restituisce immagine
        Return objImg
    End Function
    '---------------------------------------------------------------------

    ' Definisce titolo, autore info
    Public Function Info(ByVal vstrTitle As String, ByVal vstrSubject As String, Optional ByVal vstrAuthor As String = "Valvano - Sezione Software") As String
        ' Builds the RTF \info group; title, subject and author are inserted as they are, without
        ' escaping, so any RTF braces or backslashes in them go straight into the output.
        Info = "{\info" &
               "{\title " & vstrTitle & "}" &
               "{\subject " & vstrSubject & "}" & "{\author " & vstrAuthor & "}" &
               "{\vern100}" &
               "}"
    End Function
    ' Definisce margini e orientamento
    Public Function Margin(Optional ByVal vblnLandscape As Boolean = False) As String
        ' Memorizza orientamneto corrente
        mblnOrientLandscape = vblnLandscape

        ' Storing the orientation first matters: InfoMarginHeadFoot calls Header and Footer after
        ' this, and their tab stops read it. Landscape swaps width and height to 16839 by 11907
        ' twips, while the landscape flag itself is written only by Orientation, as \lndscpsxn.
        Dim intW As Integer, intH As Integer
        If mblnOrientLandscape Then
            intW = PageHeight
            intH = PageWidth
        Else
            intH = PageHeight
            intW = PageWidth
        End If

        ' The trailing \pard\plain resets paragraph and character formatting, and \fs18 sets
        ' 9-point body text for what follows.
        Return "\paperw" & intW & "\paperh" & intH &
               "\margl" & MarginLeftPt() & "\margr" & MarginRightPt() & "\margt" & MarginTopPt() & "\margb" & MarginBottomPt() & vbCrLf &
               "\pard\plain\adjustright\cgrid \fs18"
    End Function


    ' Definisce l'intezazione
    Public Function Header(Optional ByVal vstrFontNumber As String = "") As String
        ' Each slot is decoded with its own image passed ByRef, so a slot that places an image
        ' leaves its property holding the fresh clone.
        Dim strL1 As String = DecodeTag(Head1Left, ImgHead1Left)
        Dim strR1 As String = DecodeTag(Head1Right, ImgHead1Right)
        Dim strL2 As String = DecodeTag(Head2Left, ImgHead2Left)
        Dim strR2 As String = DecodeTag(Head2Right, ImgHead2Right)

        ' A right-aligned tab stop at the client width: left text starts at the margin, and text
        ' after \tab ends flush with the right margin, at 10207 twips in portrait with default
        ' margins.
        Dim strHead As String = "\pard\tqr\tx" & ClientWidthPt().ToString
        Dim strRighe1 As String = strL1 & "\tab" & strR1 & "\i0\par"
        Dim strRighe2 As String = strL2 & "\tab" & strR2 & "\i0\par"
        ' A line whose two sides are both empty is dropped, though its paragraph prefix and \i are
        ' still written, so the header always keeps at least its rule paragraph.
        If strL1.Length = 0 AndAlso strR1.Length = 0 Then strRighe1 = ""
        If strL2.Length = 0 AndAlso strR2.Length = 0 Then strRighe2 = ""

        ' \fs16 and the font number are given only on the first line, and the font number is
        ' appended verbatim; as \pard resets only paragraph properties, both carry to the second
        ' line of the same group. The last paragraph underlines a single tab in a 3-point font,
        ' drawing a thin rule across the full width under the header.
        Return "{\header" & vbCrLf &
               strHead & "\i\fs16" & vstrFontNumber & strRighe1 & vbCrLf &
               strHead & "\i" & strRighe2 & vbCrLf &
               strHead & "\ul\fs6\tab\ulnone\par}"
    End Function
    ' Definisce il piede
    Public Function Footer(Optional ByVal vstrFontNumber As String = "") As String
        ' Same decoding and line dropping as Header, but the rule comes first so it sits above the
        ' footer lines, and the group closes after the second line without a final \par.
        Dim strL1 As String = DecodeTag(Foot1Left, ImgFoot1Left)
        Dim strR1 As String = DecodeTag(Foot1Right, ImgFoot1Right)
        Dim strL2 As String = DecodeTag(Foot2Left, ImgFoot2Left)
        Dim strR2 As String = DecodeTag(Foot2Right, ImgFoot2Right)

        Dim strHead As String = "\pard\tqr\tx" & ClientWidthPt().ToString
        Dim strRighe1 As String = strL1 & "\tab" & strR1 & "\i0\par"
        Dim strRighe2 As String = strL2 & "\tab" & strR2 & "\i0\par"
        If strL1.Length = 0 AndAlso strR1.Length = 0 Then strRighe1 = ""
        If strL2.Length = 0 AndAlso strR2.Length = 0 Then strRighe2 = ""

        Return "{\footer" & vbCrLf &
               strHead & "\ul\fs6\tab\ulnone\par" & vbCrLf &
               strHead & "\i\fs16" & vstrFontNumber & strRighe1 & vbCrLf &
               strHead & "\i" & strRighe2 & "}"
    End Function

    ' Aggiunge un sezione
    Public Function Section(Optional ByVal vblnLandscape As Boolean = False) As String
        ' Ends the current section with \sect and opens one with default settings plus the size,
        ' margins and orientation from Orientation. \fs4 keeps the break paragraph small and \fs18
        ' restores body size; it also changes the orientation later headers and footers use.
        Return "\pard\fs4\sect\sectd" & Orientation(vblnLandscape) & "\fs18\par"
    End Function
    Public Function Orientation(ByVal vblnLandscape As Boolean) As String
        ' Memorizza orientamneto corrente
        mblnOrientLandscape = vblnLandscape

        ' Same width and height swap as Margin, but with section-level keywords, so each section
        ' can carry its own size and orientation.
        Dim intW As Integer, intH As Integer
        If mblnOrientLandscape Then
            intW = PageHeight
            intH = PageWidth
        Else
            intH = PageHeight
            intW = PageWidth
        End If

        Return If(vblnLandscape, "\lndscpsxn", "") & "\pgwsxn" & intW & "\pghsxn" & intH &
               "\marglsxn" & MarginLeftPt() & "\margrsxn" & MarginRightPt() & "\margtsxn" & MarginTopPt() & "\margbsxn" & MarginBottomPt() & "\sectdefaultcl"
    End Function
    '---------------------------------------------------------------------
    ' Converte un tag in RTF
    Private Function DecodeTag(ByVal vstrTag As String, ByRef robjImg As System.Drawing.Bitmap) As String
        ' No replacement text contains "&", so a later pass cannot match inside text an earlier
        ' one inserted. Page and total pages become RTF PAGE and NUMPAGES fields with empty
        ' results for the reader to fill; the other tags become placeholder words wrapped in \'ab
        ' and \'bb escapes.
        Dim strMsg As String = vstrTag

        ' Sostituisce tags
        strMsg = ReplaceIf(strMsg, KTAG_UserName, "\'abtx.AD.EcPageUserName\'bb")
        strMsg = ReplaceIf(strMsg, KTAG_UserAddress, "\'abtx.AD.EcPageUserAddr\'bb")
        strMsg = ReplaceIf(strMsg, KTAG_FileName, "\'abtx.AD.EcPageOnlyFileName\'bb")
        strMsg = ReplaceIf(strMsg, KTAG_FilePath, "\'abtx.AD.EcPagePathFileName\'bb")
        strMsg = ReplaceIf(strMsg, KTAG_Page, "{\field{\*\fldinst PAGE}{\fldrslt }}")
        strMsg = ReplaceIf(strMsg, KTAG_TotalPages, "{\field{\*\fldinst NUMPAGES}{\fldrslt }}")
        strMsg = ReplaceIf(strMsg, KTAG_DateLong, "\'abtx.AD.EcPageDateLong\'bb")
        strMsg = ReplaceIf(strMsg, KTAG_DateShort, "\'abtx.AD.EcPageDateShort\'bb")
        strMsg = ReplaceIf(strMsg, KTAG_TimeLong, "\'abtx.AD.EcPageTimeLong\'bb")
        strMsg = ReplaceIf(strMsg, KTAG_TimeShort, "\'abtx.AD.EcPageTimeShort\'bb")


        ' Sostituizione immagine nel tag
        If Not (robjImg Is Nothing) AndAlso InStr(strMsg, KTAG_Image) > 0 Then
            ' Copia dell'immagine in modo da non bloccare il file
            Dim rtf As New EcRTF
            ' Runs only when the slot has a bitmap and its text contains the image tag. The clone
            ' replaces the original, which ImgClone disposes, and the ByRef assignment passes the
            ' clone back to the property. Every occurrence of the tag gets the same picture RTF.
            Dim objImg As Bitmap = ImgClone(robjImg)
            strMsg = Replace(strMsg, KTAG_Image, rtf.RtfPicturePNG(objImg, objImg.Width, objImg.Height))
            robjImg = objImg
        End If

        ' Inserisce spazio tra eventuale testo e tags
        If strMsg.Length AndAlso Not strMsg.StartsWith("\") AndAlso Not strMsg.StartsWith("{") Then strMsg = " " & strMsg

        ' By now, text that is not empty and does not open with a control word or group has a
        ' leading space, keeping it apart from the preceding \fs16 or \tab: "Page &p" becomes "
        ' Page {\field...}", while "&p" alone gets no space.
        Return strMsg
    End Function
    ''' <summary>
    ''' Returns the input unchanged when the search text is absent; otherwise it returns Replace's
    ''' result with every case-sensitive occurrence substituted.
    ''' </summary>
    Private Function ReplaceIf(ByVal vstrStringa As String, ByVal vstrCerca As String, ByVal vstrSost As String) As String
        ' Restituisce la stringa sostituita
        If InStr(vstrStringa, vstrCerca) > 0 Then
            Return Replace(vstrStringa, vstrCerca, vstrSost)
        Else
            Return vstrStringa
        End If
    End Function

    '---------------------------------------------------------------------
    ' Output    : Restituisce nomw/path/file report test per intestazione piede e orientamento
    '---------------------------------------------------------------------
    Public Function RptTestName() As String
        ' The test report sits in the same application-data folder as the slot images.
        Return System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Valvano\EcMenu.RTF"
    End Function

    ''' <summary>
    ''' Order matters: Margin runs before Header and Footer because it sets the orientation their
    ''' tab stop reads. Sample places this result after the font table and before the body.
    ''' </summary>
    Public Function InfoMarginHeadFoot(ByVal vstrTitle As String, ByVal vstrSubject As String, Optional ByVal vstrAuthor As String = "Valvano - Sezione Software",
                                       Optional ByVal vblnLandscape As Boolean = False,
                                       Optional ByVal vstrHeadFontNumber As String = "", Optional ByVal vstrFootFontNumber As String = "") As String
        Return vbCrLf &
               Info(vstrTitle, vstrSubject, vstrAuthor) & vbCrLf &
               Margin(vblnLandscape) & vbCrLf &
               Header(vstrHeadFontNumber) & vbCrLf &
               Footer(vstrFootFontNumber) & vbCrLf
    End Function
    ''' <summary>
    ''' Builds a complete test document: the opening group and font table, then the info, page and
    ''' header or footer fragments, then a body whose final brace closes the opening group.
    ''' </summary>
    Public Sub Sample(ByVal vfrmOwn As Form)
        ' Test intestazione/piede/orientamento
        Dim strRTF As String = "{\rtf1\ansi\ansicpg1252\deff0\deflang1040\deflangfe1040\deftab708" & vbCrLf & _
                               "{\fonttbl{\f0\froman\fprq2\fcharset0 Times New Roman;}{\f1\fswiss\fprq2\fcharset0 Verdana;}}"
        ' Row height and cell width are computed here, before the InfoMarginHeadFoot call below
        ' sets portrait, so they follow the orientation left by the last Margin, Orientation or
        ' Section call. With portrait defaults the row is 15139 − 2000 = 13139 twips tall and
        ' 10207 wide: a bordered box with diagonal hatching filling most of the page.
        Dim rptBase As String = "\viewkind4\uc1" & vbCrLf & _
                                "\pard\f1\fs18\par" & vbCrLf & _
                                "\trowd\trgaph70\trrh" & (ClientHeightPt() - 2000).ToString & "\trpaddl70\trpaddr70\trpaddfl3\trpaddfr3" & vbCrLf & _
                                "\clbrdrl\brdrw10\brdrs" & _
                                    "\clbrdrt\brdrw10\brdrs" & _
                                    "\clbrdrr\brdrw10\brdrs" & _
                                    "\clbrdrb\brdrw10\brdrs" & _
                                    "\clbgbdiag " & _
                                    "\cellx" & ClientWidthPt.ToString & vbCrLf & _
                                "\pard\cell\row" & vbCrLf & _
                                "\pard\par}"
        Dim strTest As String = strRTF & InfoMarginHeadFoot("EC-MENU", "TEST") & rptBase


        ' ReportNewHeadFoot gets the user's name, address and the test path before the text is
        ' passed to Sample and then saved and opened under the owner form.
        Dim rtf As New clsRTF
        rtf.ReportNewHeadFoot(UserName, UserAddress, RptTestName)
        rtf.Sample(strTest)
        rtf.RtfSaveAndOpenAuto(RptTestName, "", "", True, vfrmOwn)

    End Sub

End Class
