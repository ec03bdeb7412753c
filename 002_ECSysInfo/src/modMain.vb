' Shared constants and state, a message helper, and wrappers around the native SendCmd entry point
' of EcCmd.dll, which handles a hardware key's licence data. Each public Cmd function sends a
' numeric opcode through the private Hwk wrapper. Hwk preallocates the output strings, calls the
' native routine, passes the results through NullTrim and shows the DLL's error text for codes
' below -1. CmdDecode and CmdDecodeApp then split the pipe-separated info output field by field
' with PopHwk. The module also paints gradient backgrounds, finds the program registered for a
' file extension, and locates and opens PDF manuals.
Imports Valvano

Module modMain
    Public Const K_STR As Boolean = False
    Public Const K_PROD As String = "VALVANO"
    Public Const INI_FILE As String = "Ec-Menu"
    Public Const INI_OPTS As String = "Options"
    Public Const INI_INST As String = "INSTALLAZIONE"

    ''' <summary>
    ''' Each directory constant ends with a backslash, so the INI name paired with it can be
    ''' appended directly.
    ''' </summary>
    Public Const EC73_DIR As String = "Modulistica\"
    Public Const EC73_INI As String = "EC673v10.ini"
    Public Const EC74_DIR As String = "EC674\"
    Public Const EC74_INI As String = "EC674v08.ini"
    Public Const EC75_DIR As String = "DM_10-3-98\"
    Public Const EC75_INI As String = "EC675v02.ini"


    Structure tUtente
        Public Nome As String
        Public Indirizzo As String
        Public Numero As String
        Public Libero As Boolean
        Public AppsAbil As String
        Public PostAbil As Byte
        Public PercLic As String
        Public PercWrf As String
        Public Demo As Boolean
        Public STR As Boolean
    End Structure
    ''' <summary>
    ''' Module-level instance, so every caller in the program shares one copy of the user data.
    ''' </summary>
    Public UserD As tUtente

    Structure tLiveUpdate
        Public Auto As Boolean
        Public FoundN As Integer
        Public Check As Date
    End Structure
    Public LiveUpdate As tLiveUpdate

    ''' <summary>
    ''' One shared EcMsg instance, used by Msg for every message in the module.
    ''' </summary>
    Public gclsMsg As New EcMsg

    ''' <summary>
    ''' Style defaults to "x", and the third EcMsg argument is always passed as an empty string.
    ''' </summary>
    Public Sub Msg(ByVal vstrMess As String, _
                   Optional ByVal vstrStile As String = "x")
        gclsMsg.Message(vstrMess, vstrStile, "")
    End Sub
    Public Sub ErrorManager(ByVal objErr As ErrObject, ByVal vstrSub As String)
        ' Produces text such as "Attenzione errore [Load]:5" followed by a new line and the error
        ' description.
        Msg("Attenzione errore [" & vstrSub & "]:" & objErr.Number & vbNewLine & objErr.Description, "x")
    End Sub


    '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    ' HWDK BASIC OPERATION
    '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Private Declare Function Hwk Lib "EcCmd.dll" Alias "SendCmd" (ByVal vlngOp As Int32, _
                                                                  ByVal vstrPin1 As String, _
                                                                  ByVal vstrPin2 As String, _
                                                                  ByVal vstrPin3 As String, _
                                                                  ByVal vstrPin4 As String, _
                                                                  ByVal vstrPout1 As String, _
                                                                  ByVal vstrPout2 As String, _
                                                                  ByVal vstrPout3 As String, _
                                                                  ByVal vstrMerr As String) _
                                                                  As Int16
    ''' <summary>
    ''' Opcode 2: the type byte is sent as decimal text. vblnDummy is forwarded as the wrapper's
    ''' flag, so True suppresses the error popup.
    ''' </summary>
    Public Function CmdInfoHwk(ByVal vbytTipo As Byte, _
                               ByRef rstrUser As String, _
                               ByRef rstrInfo As String, _
                               ByRef rstrApps As String, _
                               Optional ByVal vblnDummy As Boolean = False) As Int16

        ' The output slots are filled in the order info, user, apps, which differs from this
        ' method's parameter order. Because the last argument is a Boolean, this call binds to the
        ' managed Hwk wrapper and not to the native declaration.
        CmdInfoHwk = Hwk(2, CStr(vbytTipo), "", "", "", rstrInfo, rstrUser, rstrApps, vblnDummy)
    End Function
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - 
    ' Cmd.Enter & Set Serial
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    ' Argomenti
    '   vstrUser  = utente registrato
    '   vintNPos  = n.max postazioni
    '   vblnDemo  = licenza demo
    '   vblnSTR   = flag modello struttura
    ' Ritorno
    '   0         = N.seriale acquisito correttamente
    '   -1        = Utente e N.seriale non compatibili
    '   -2        = Memory Key non accessibile
    Public Function CmdSetHwk(ByVal vstrUser As String, _
                              ByVal vintNPos As Byte, _
                              ByVal vstrVers As String, _
                              ByVal vblnDemo As Boolean, _
                              ByVal vblnSTR As Boolean) As Int16
        Dim vstrDemo As String

        ' Two flags become one digit: STR with demo gives "3", STR alone "2", demo alone "1" and
        ' neither "0".
        vstrDemo = IIf(vblnSTR, IIf(vblnDemo, "3", "2"), IIf(vblnDemo, "1", "0"))
        ' Opcode 4, with the station count sent as decimal text; all three outputs are discarded.
        CmdSetHwk = Hwk(4, vstrDemo, vstrUser, CStr(vintNPos), vstrVers, "", "", "", False)
    End Function

    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    '  Cmd.Read.Licenza.
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    ' Argomenti:
    '   vstrLic     = N.modello | N.Seriale | data scadenza 
    '   rstrUser    = nome utente
    '   rstrNome    = nome azienda
    '   rstrIndir   = indrizzo azienda
    ' Ritorno:
    '       0 = licenza HW scritta nel file .SHI
    '      -1 = errore di accesso ai codici
    Public Function CmdReadLic(ByVal vstrLic As String, _
                               ByRef rstrUser As String, _
                               ByRef rstrNome As String, _
                               ByRef rstrIndir As String) As Int16

        ' Opcode 6: the three output slots come back as user, company name and company address.
        CmdReadLic = Hwk(6, vstrLic, "", "", "", rstrUser, rstrNome, rstrIndir, False)

    End Function

    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    '  Cmd.Save.Licenza.
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    ' Argomenti:
    '   vstrLic     = N.modello | N.Seriale
    '   vstrUser    = nome utente
    '   vstrNome    = nome azienda
    '   vstrIndir   = indrizzo azienda
    ' Ritorno:
    '       0 = licenza HW scritta nel file .SHI
    '      -1 = errore di accesso ai codici
    Public Function CmdSaveLic(ByVal vstrLic As String, _
                               ByVal vstrUser As String, _
                               ByVal vstrNome As String, _
                               ByVal vstrIndir As String) As Int16

        ' Opcode 7 sends the same four values back in as inputs, and produces no outputs.
        CmdSaveLic = Hwk(7, vstrLic, vstrUser, vstrNome, vstrIndir, "", "", "", False)

    End Function

    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    '  Cmd.Decode
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Public Function CmdDecode(ByVal vstrCode As String, _
                              ByRef rstrUser As String, _
                              ByRef rintNPos As Byte, _
                              ByRef rintNcd As Int16, _
                              ByRef rbytNline As Byte, _
                              ByRef rstrVers As String) As Int16

        Dim vstrInfo As String = ""
        ' Opcode 8 returns a pipe-separated string in the first output slot, in the order user,
        ' stations, count and lines. The version text comes back in the second slot.
        CmdDecode = Hwk(8, vstrCode, "", "", "", vstrInfo, rstrVers, "", False)
        If CmdDecode = 0 Then
            ' PopHwk removes each field from vstrInfo as it reads it, so these three calls must
            ' stay in this order. For example, "ROSSI|5|12|3" gives ROSSI, 5 and 12, and leaves
            ' "3" for the line count.
            rstrUser = PopHwk(vstrInfo)
            rintNPos = PopHwk(vstrInfo)
            rintNcd = PopHwk(vstrInfo)
            ' The field left over after the three pops sets the line count. "-1" maps to 0, "-2"
            ' maps to 255, and any other value is converted straight to Byte; anything that is not
            ' a whole number from 0 to 255 throws.
            Select Case vstrInfo
                Case "-1"
                    rbytNline = 0
                Case "-2"
                    rbytNline = 255
                Case Else
                    rbytNline = vstrInfo
            End Select
        End If
    End Function
    Public Function CmdDecodeApp(ByVal vstrPathName As String, _
                              ByRef rstrUser As String, _
                              ByRef rbytNPos As Byte, _
                              ByRef rstrVers As String) As Int16

        Dim vstrInfo As String = ""
        ' Opcode 9 takes a file path. Only the first two pipe fields, user and stations, are read
        ' from the info output.
        CmdDecodeApp = Hwk(9, vstrPathName, "", "", "", vstrInfo, rstrVers, "", False)
        If CmdDecodeApp = 0 Then
            rstrUser = PopHwk(vstrInfo)
            rbytNPos = PopHwk(vstrInfo)
        End If
    End Function
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    '  Cmd.NewHwk()
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    ' Ritorno
    '   0       = ultimo upgrade usb permesso effettuato
    '  -1       = upgrade non ultimo
    '  -2       = modello memory key usata non HW
    Public Function CmdNewHwk() As Int16

        ' The dummy flag is True, so a code below -1 returns silently and the caller must
        ' interpret it.
        Return Hwk(10, "", "", "", "", "", "", "", True)

    End Function

    'Ritorno la versione abilitata delle App da INFO
    Public Function AppVers(ByVal vbytPrg As Byte, _
                            ByVal vstrApps As String) As Byte
        ' The apps string holds two digits per program, and program n starts at position 2n-1. For
        ' example, with "030512", program 2 reads "05" and returns 5. A program number of 0 gives
        ' a negative start, which makes Mid throw.
        AppVers = CByte(Mid(vstrApps, vbytPrg * 2 - 1, 2))
    End Function

    ' Ritorna una stringa formattata con i dati del Seriale Hardware
    Public Function MsgInfo(ByVal vstrDati As String, ByVal vintTipo As Byte, ByVal vstrSep As String) As String
        Dim i As Integer
        Dim vstrN() As String
        Dim vstrInfo As String
        Dim vstrSistop As String = ""

        ' A statement that fails, such as an index past the end or a bad number, is skipped whole,
        ' so that line is left out of the text.
        On Error Resume Next

        vstrN = Split(vstrDati, "|")
        ' With fewer than three fields the function exits without assigning a result, so it
        ' returns Nothing.
        If UBound(vstrN) < 2 Then Exit Function

        vstrInfo = ""

        ' For a NET model, fields 5 and 6 are collected here. They are appended only in case 1 and
        ' the default case.
        If vstrN(1) = "NET" Then
            vstrSistop = vstrSistop & vstrSep & "Err.Acc: " & vstrN(5)
            vstrSistop = vstrSistop & vstrSep & "N.Utenti: " & vstrN(6)
        End If

        ' Field 0 is the serial number and field 1 is the model. Types 5 and 4 add the STR prefix,
        ' types 3 and 5 read field 2 as an expiry date, and type 1 also reads fields 7 to 9.
        Select Case vintTipo
            Case 5
                vstrInfo = vstrInfo & "Modello: STR " & vstrN(1) & vstrSep
                vstrInfo = vstrInfo & "Seriale: " & vstrN(0) & vstrSep
                vstrInfo = vstrInfo & "Data scad. : " & vstrN(2) & vstrSep
                ' Field 3 is a duration in seconds, divided by 86400 and rounded to whole days.
                ' For example, 2592000 gives "30 giorni".
                vstrInfo = vstrInfo & "Durata  : " & CStr(CInt(CInt(vstrN(3)) / (60 * 60 * 24))) & " giorni"

            Case 4
                vstrInfo = vstrInfo & "Modello: STR " & vstrN(1) & vstrSep
                vstrInfo = vstrInfo & vstrN(2) & vstrSep
                vstrInfo = vstrInfo & "Seriale: " & vstrN(0)

            Case 3
                vstrInfo = vstrInfo & "Modello: " & vstrN(1) & vstrSep
                vstrInfo = vstrInfo & "Seriale: " & vstrN(0) & vstrSep
                vstrInfo = vstrInfo & "Data scad. : " & vstrN(2) & vstrSep
                vstrInfo = vstrInfo & "Durata  : " & CStr(CInt(CInt(vstrN(3)) / (60 * 60 * 24))) & " giorni"

            Case 2
                vstrInfo = vstrInfo & "Modello: " & vstrN(1) & vstrSep
                vstrInfo = vstrInfo & vstrN(2) & vstrSep
                vstrInfo = vstrInfo & "Seriale: " & vstrN(0)

            Case 1
                vstrInfo = vstrInfo & "Modello: SmartKey DEMO " & vstrN(1) & vstrSep
                vstrInfo = vstrInfo & vstrN(2) & " " & vstrN(3) & vstrSep
                vstrInfo = vstrInfo & "Seriale: " & vstrN(0) & vstrSep
                vstrInfo = vstrInfo & "Data scad.: " & vstrN(7) & vstrSep
                vstrInfo = vstrInfo & "Ultima es.: " & vstrN(8) & vstrSep
                vstrInfo = vstrInfo & "N.esec.: " & vstrN(9) & vstrSistop

            Case Else
                vstrInfo = vstrInfo & "Modello: SmartKey " & vstrN(1) & vstrSep
                vstrInfo = vstrInfo & vstrN(2) & " " & vstrN(3) & vstrSep
                vstrInfo = vstrInfo & "Seriale: " & vstrN(0) & vstrSistop

        End Select
        MsgInfo = vstrInfo
    End Function

    ''' <summary>
    ''' Returns the text before the first separator and strips that text and the separator from
    ''' rstrInfo. "A|B" returns "A" and leaves "B". With no separator, the whole string is returned
    ''' and rstrInfo becomes empty; empty input returns "".
    ''' </summary>
    Private Function PopHwk(ByRef rstrInfo As String, _
                            Optional ByVal vstrSep As String = "|") As String
        Dim i As Integer

        i = InStr(rstrInfo, vstrSep)
        If i > 0 Then
            PopHwk = Left(rstrInfo, i - 1)
            rstrInfo = Mid(rstrInfo, i + vstrSep.Length)
        Else
            PopHwk = rstrInfo
            rstrInfo = ""
        End If
    End Function
    ''' <summary>
    ''' Managed overload of Hwk. Its optional Boolean last parameter tells it apart from the native
    ''' declaration, whose last parameter is a String.
    ''' </summary>
    Private Function Hwk(ByVal vlngOp As Int32, _
                         ByVal vstrPin1 As String, _
                         ByVal vstrPin2 As String, _
                         ByVal vstrPin3 As String, _
                         ByVal vstrPin4 As String, _
                         ByRef rstrPout1 As String, _
                         ByRef rstrPout2 As String, _
                         ByRef rstrPout3 As String, _
                         Optional ByVal vblnDummy As Boolean = False) As Int16
        Dim strMerr As String
        Dim vntRes As Int16

        ' The outputs and the error text are filled with 255 spaces first, giving the native
        ' routine room to write its results.
        rstrPout1 = Space(255)
        rstrPout2 = Space(255)
        rstrPout3 = Space(255)
        strMerr = Space(255)

        ' A String as the ninth argument selects the native SendCmd declaration, so this line does
        ' not call the wrapper again.
        vntRes = Hwk(vlngOp, vstrPin1, vstrPin2, vstrPin3, vstrPin4, rstrPout1, rstrPout2, rstrPout3, strMerr)
        rstrPout1 = NullTrim(rstrPout1)
        rstrPout2 = NullTrim(rstrPout2)
        rstrPout3 = NullTrim(rstrPout3)

        ' -1 is a normal result that callers handle themselves, for example an incompatible user
        ' and serial in CmdSetHwk. Only lower codes show the DLL's message, and only when
        ' vblnDummy is False.
        If (vntRes < -1) And (Not vblnDummy) Then
            Msg(strMerr, "x")
        End If

        Hwk = vntRes
    End Function

    ''' <summary>
    ''' Fills the control's whole area with a linear gradient from colour 1 to colour 2. The
    ''' defaults go from a pale blue to a deeper blue.
    ''' </summary>
    Public Sub PaintGradientImg(ByVal vctlObj As Control, _
                                ByVal vgraObj As Graphics, _
                                ByVal vimgLogo As Image, _
                                ByVal vintGradMode As Drawing2D.LinearGradientMode, _
                                Optional ByVal vlngCol1R As Byte = 219, _
                                Optional ByVal vlngCol1G As Byte = 230, _
                                Optional ByVal vlngCol1B As Byte = 245, _
                                Optional ByVal vlngCol2R As Byte = 158, _
                                Optional ByVal vlngCol2G As Byte = 190, _
                                Optional ByVal vlngCol2B As Byte = 230)

        With vgraObj
            Using brush As New Drawing2D.LinearGradientBrush(New Rectangle(0, 0, vctlObj.Width, vctlObj.Height), Color.FromArgb(vlngCol1R, vlngCol1G, vlngCol1B), Color.FromArgb(vlngCol2R, vlngCol2G, vlngCol2B), vintGradMode)
                .FillRectangle(brush, New Rectangle(0, 0, vctlObj.Width, vctlObj.Height))
            End Using
            If Not IsNothing(vimgLogo) Then
                Try
                    ' Places the logo in the bottom-right corner with a 10-pixel margin. For
                    ' example, a 300x200 control and a 64x32 logo put the logo at (226,158). Any
                    ' drawing error is ignored.
                    .DrawImage(vimgLogo, vctlObj.Width - (vimgLogo.Width + 10), vctlObj.Height - (vimgLogo.Height + 10), vimgLogo.Width, vimgLogo.Height)
                Catch
                End Try
            End If
        End With

    End Sub
    '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - 
    '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - 
    '   LIVE UPDATE
    '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - 
    '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - 

    ' Parametri
    ' vstrExt = estensione del file di cui si vuole trovare l'applicazione
    Function GetAppByExt(ByVal vstrExt As String) As String
        Dim regkey As Microsoft.Win32.RegistryKey
        Dim s As String

        ' The default value of the extension key names the file type; the second lookup reads that
        ' type's open command.
        regkey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(vstrExt)
        If regkey Is Nothing Then Return ""
        ' With no values there is no default value to read, so the key is closed and an empty
        ' result is returned.
        If regkey.ValueCount = 0 Then regkey.Close() : Return ""
        s = Convert.ToString(regkey.GetValue(""))
        regkey.Close()
        If s = "" Then Return ""

        regkey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(s & "\shell\open\command")
        If regkey Is Nothing Then Return ""
        If regkey.ValueCount = 0 Then regkey.Close() : Return ""
        s = Convert.ToString(regkey.GetValue(""))
        regkey.Close()

        ' remove trailing "%1"
        If s.StartsWith("""") Then s = Mid(s, 2)
        ' The text is cut just after ".exe", matched case-insensitively, which drops the closing
        ' quote and any arguments. For example, "\"C:\App\X.EXE\" \"%1\"" becomes C:\App\X.EXE. If
        ' there is no ".exe", the command line is returned unchanged.
        Dim i As Integer = InStr(s, ".exe", CompareMethod.Text)
        If i > 0 Then s = Mid(s, 1, i + 3)
        Return (s)
    End Function

    Public Function HelpName(ByVal vstrNodeName As String) As String
        Dim vstrManDir As String
        Dim vstrSessn As String

        ' The manuals folder is the Manuali subfolder of the path read by IniGetPath from the
        ' EcMenu entry in the INSTALLAZIONE section.
        vstrManDir = IniGetPath(INI_FILE, INI_INST, "EcMenu") & "Manuali\"
        HelpName = ""
        ' Characters 3 and 4 of the node name select the section, so a node "AB03" looks for
        ' 703.pdf.
        vstrSessn = Mid(vstrNodeName, 3, 2)
        If System.IO.Directory.Exists(vstrManDir) Then
            Select Case vstrSessn
                ' Sections 01 and 05 switch to the name "xx" whenever 700.pdf is present in the
                ' folder.
                Case "01", "05"
                    If System.IO.File.Exists(vstrManDir & "700.pdf") Then
                        vstrSessn = "xx"
                    End If
            End Select
            ' The "7" file is tried first, then the "6" file. If neither exists, or the folder is
            ' missing, the result is an empty string.
            HelpName = vstrManDir & "7" & vstrSessn & ".pdf"
            If Not System.IO.File.Exists(HelpName) Then
                HelpName = vstrManDir & "6" & vstrSessn & ".pdf"
            End If
            If Not System.IO.File.Exists(HelpName) Then
                HelpName = ""
            End If
        End If
    End Function

    '---------------------------------------------------------------------------------------
    ' Procedure	: HelpItem
    ' Data		: 21/02/2005
    ' Scopo     : Apertura manualo utente (pdf) al capitolo richiesto
    '             Nome del pdf = 7|00.pdf
    '             dove | = sessione in formato "nn"
    '---------------------------------------------------------------------------------------
    Public Sub HelpItem(ByVal vstrNodeName As String)
        Dim vstrPathName As String
        Dim vintRes As Integer

        vstrPathName = HelpName(vstrNodeName)
        If vstrPathName <> "" Then
            vintRes = OpenApps(vstrPathName)
            ' A result of 32 or less from OpenApps is treated as failure to open the PDF.
            If vintRes <= 32 Then
                Msg("Attenzione! Per visualizzare il manuale utente è necessario avere installato una applicazione per la lettura dei file PDF (es. Adobe Reader).")
            End If
        Else
            Msg("Attenzione! Manuale utente non trovato.")
        End If
    End Sub
End Module
