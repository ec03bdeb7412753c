''' <summary>
''' Wraps the catalogue archive library. Each catalogue has two levels, passed as eUtente or edit
''' level: 0 for Valvano data and 1 for user data, as in eArcType. The field and table numbers
''' below must match what the library puts in its caption arrays, because arcGet matches by value,
''' not by name.
''' </summary>
Public Module EcDitte

    ''' <summary>
    ''' Each Declare binds a private name to an export of EcArch20.dll. Every Integer parameter and
    ''' result is 32-bit. Where an Alias is given, the export has that name while this module calls
    ''' it by the VB name, so a search for the wrapper name will not find the export.
    ''' </summary>
    Private Declare Function ARCHIVIOInit Lib "EcArch20.dll" () As Integer
    Private Declare Function ARCHIVIOTerm Lib "EcArch20.dll" () As Integer
    ''' <summary>
    ''' ApriArchivi and ChiudiArchivi take only a level as eUtente, not a catalogue number.
    ''' arcFormPrint calls ChiudiArchivi with the level it has just printed.
    ''' </summary>
    Private Declare Function ApriArchivi Lib "EcArch20.dll" (ByVal eUtente As Integer) As Integer
    Private Declare Function ChiudiArchivi Lib "EcArch20.dll" (ByVal eUtente As Integer) As Integer
    ''' <summary>
    ''' The Integer is passed ByRef, so the library receives a pointer to the caller's variable and
    ''' may write a value back into it.
    ''' </summary>
    Private Declare Function SetFlatStyle Lib "EcArch20.dll" (ByRef FlatStyle As Integer) As Integer
    ''' <summary>
    ''' MarshalAs Struct on an Object parameter marshals it as a COM VARIANT, so the array of
    ''' catalogue numbers reaches the library as a SAFEARRAY inside a VARIANT. ParentWinHandle is a
    ''' plain Integer, and arcFormPrint sends 0 for it.
    ''' </summary>
    Private Declare Function StampaDBArchEx Lib "EcArch20.dll" (ByVal ParentWinHandle As Integer, ByVal Title As String, ByVal eUtente As Integer, ByVal UsaFiltroDitta As Integer, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.Struct)> ByVal Archivi As Object) As Integer
    ''' <summary>
    ''' The four caption and data Objects are ByRef VARIANTs, so the library can put arrays into the
    ''' caller's variables. The four SQL strings are marshalled as ANSI text, the default for
    ''' Declare without a charset keyword.
    ''' </summary>
    Private Declare Function SelezioneSQL Lib "EcArch20.dll" (ByVal hWndOwner As Integer, ByVal lngPrecCode As Integer, ByVal eArchivio As Integer, ByVal eUtente As Integer, ByVal blnMultiSel As Integer, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.Struct)> ByRef GrupCaptions As Object, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.Struct)> ByRef GrupDati As Object, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.Struct)> ByRef ItemCaptions As Object, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.Struct)> ByRef ItemDati As Object, ByVal strSQLWhereG As String, ByVal strSQLOrderG As String, ByVal strSQLWhereI As String, ByVal strSQLOrderI As String) As Integer
    ''' <summary>
    ''' CompattaDBArch takes a catalogue number, a level and a path string passed ByVal.
    ''' </summary>
    Private Declare Function CompattaDBArch Lib "EcArch20.dll" (ByVal eArchivio As Integer, ByVal eUtente As Integer, ByVal PercorsoArch As String) As Integer
    Private Declare Function ControllaDitte Lib "EcArch20.dll" (ByVal eUtente As Integer) As Integer
    ''' <summary>
    ''' GetArchPath and GetArchVersion take their String ByRef, so the library can return a new
    ''' string in the caller's variable.
    ''' </summary>
    Private Declare Function GetArchPath Lib "EcArch20.dll" (ByVal eUtente As Integer, ByRef PercorsoArch As String) As Integer
    Private Declare Function GetArchVersion Lib "EcArch20.dll" (ByVal eUtente As Integer, ByVal eArchivio As Integer, ByRef Version As String) As Integer
    ''' <summary>
    ''' The catalogue number (an eArcDB value) comes first and the level second. arcOpenSingle,
    ''' arcCloseSingle and arcShow all pass the arguments in that order.
    ''' </summary>
    Private Declare Function ApriArchivio Lib "EcArch20.dll" (ByVal eArchivio As Integer, ByVal eUtente As Integer) As Integer
    Private Declare Function ChiudiArchivio Lib "EcArch20.dll" (ByVal eArchivio As Integer, ByVal eUtente As Integer) As Integer
    ''' <summary>
    ''' arcGet later reads Captions and Dati as parallel arrays, with field numbers in one and
    ''' values at the same positions in the other. The wrappers here pass -1 for Chiave right after
    ''' a filter call, and arcLoad passes 0 inside its scan.
    ''' </summary>
    Private Declare Function arcRec Lib "EcArch20.dll" Alias "LeggoRec" (ByVal eArchivio As Integer, ByVal eTabella As Integer, ByVal eUtente As Integer, ByVal Chiave As Integer, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.Struct)> ByRef Captions As Object, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.Struct)> ByRef Dati As Object) As Integer
    Private Declare Function arcFilterTbl Lib "EcArch20.dll" Alias "FiltraTbl" (ByVal eArchivio As Integer, ByVal eTabella As Integer, ByVal eUtente As Integer, ByVal strFilter As String, ByVal strOrder As String) As Integer
    ''' <summary>
    ''' arcLoad calls this once before its read loop and then with an offset of 1 per step, stopping
    ''' when the result is not eArcRet.arcSUCCESS.
    ''' </summary>
    Private Declare Function arcMoveRec Lib "EcArch20.dll" Alias "MuoviRec" (ByVal eArchivio As Integer, ByVal eTabella As Integer, ByVal eUtente As Integer, ByVal eOffset As Integer) As Integer
    ''' <summary>
    ''' Both arcUpd and arcView take a window handle first. arcShow passes 0 for it, and for arcView
    ''' also passes 0 for lngPrecCode.
    ''' </summary>
    Private Declare Function arcUpd Lib "EcArch20.dll" Alias "Modifica" (ByVal hWndOwner As Integer, ByVal eArchivio As Integer) As Integer
    Private Declare Function arcView Lib "EcArch20.dll" Alias "Visualizza" (ByVal hWndOwner As Integer, ByVal eArchivio As Integer, ByVal lngPrecCode As Integer) As Integer
    Private Declare Function arcField Lib "EcArch20.dll" Alias "LeggoCampo" (ByVal eArchivio As Integer, ByVal eTabella As Integer, ByVal eUtente As Integer, ByVal eField As Integer, ByVal lngIdChiave As Integer, ByRef vntDato As Object) As Integer
    ''' <summary>
    ''' Captions and data go ByVal as Objects, so the arrays travel only into the library. arcUpdRec
    ''' also takes lngIdChiave to pick the record to update.
    ''' </summary>
    Private Declare Function arcInsRec Lib "EcArch20.dll" Alias "InsRec" (ByVal eArchivio As Integer, ByVal eTabella As Integer, ByVal aintCaptions As Object, ByVal avntDati As Object) As Integer
    Private Declare Function arcUpdRec Lib "EcArch20.dll" Alias "UpdRec" (ByVal eArchivio As Integer, ByVal eTabella As Integer, ByVal lngIdChiave As Integer, ByVal aintCaptions As Object, ByVal avntDati As Object) As Integer
    Private Declare Function arcQueryTbl Lib "EcArch20.dll" Alias "QueryTbl" (ByVal eArchivio As Integer, ByVal eTabella As Integer, ByVal eUtente As Integer, ByVal strQuery As String) As Integer
    ''' <summary>
    ''' The record count comes back through the ByRef eNumRec, while the function result is the
    ''' status.
    ''' </summary>
    Private Declare Function arcCountRec Lib "EcArch20.dll" Alias "ContaRec" (ByVal eArchivio As Integer, ByVal eTabella As Integer, ByVal eUtente As Integer, ByRef eNumRec As Integer) As Integer
    ''' <summary>
    ''' Unlike SelezioneSQL, the caption Objects here are ByRef without MarshalAs. blnModifica is an
    ''' Integer flag rather than a Boolean.
    ''' </summary>
    Private Declare Function arcGestione Lib "EcArch20.dll" Alias "Gestione" (ByVal hWndOwner As Integer, ByVal lngPrecCode As Integer, ByVal eArchivio As Integer, ByVal eUtente As Integer, ByVal blnModifica As Integer, ByRef GrupCaptions As Object, ByRef ItemCaptions As Object, ByVal strSQLOrderG As String, ByVal strSQLOrderI As String) As Integer
    Private Declare Function RicreaLinkDitte Lib "EcArch20.dll" (ByVal eUtente As Integer) As Integer

    ''' <summary>
    ''' Looks up one field of a record by its number. aintTmp holds field numbers and avntTmp holds
    ''' values at the same positions. The loop finds the first position whose number equals
    ''' vintIndex and returns the value there. Example: aintTmp = {0, 3, 1}, avntTmp = {"A", 5, "B"}
    ''' and vintIndex = 1 give position 2, so "B" is returned through NullTrim. vintIndex = 3
    ''' returns 5 unchanged.
    ''' </summary>
    Public Function arcGet(ByRef avntTmp As Object, ByRef aintTmp As Object, ByRef vintIndex As Integer) As Object
        ' cntPos is declared outside the loop so it keeps its value after the loop ends, which the
        ' found/not-found test below relies on.
        Dim cntPos As Short

        'Determina indice del vettore di campi non ordinato
        For cntPos = LBound(aintTmp) To UBound(aintTmp)
            ' Exit For leaves cntPos on the first match, so when a field number appears twice the
            ' earlier position wins.
            If aintTmp(cntPos) = vintIndex Then Exit For
        Next

        ' If nothing matched, the For loop ran to completion and left cntPos at UBound + 1. This
        ' single comparison therefore tells found from not found without a separate flag.
        If cntPos <= UBound(aintTmp) Then
            ' Only String values go through NullTrim. Numbers, dates and every other VARIANT type
            ' come back exactly as stored.
            If VarType(avntTmp(cntPos)) = VariantType.String Then
                ' Appending "" makes the argument a String expression before NullTrim receives it.
                arcGet = NullTrim(avntTmp(cntPos) & "")
            Else
                arcGet = avntTmp(cntPos)
            End If
        Else
            ' A missing field yields an empty string, not Nothing, so a caller expecting a number
            ' gets "". The message box uses the default style "x", which is the critical icon.
            arcGet = ""
            Message_("Campo non trovato in archivio Ditte: " & vintIndex, , "Archivio Componenti")
        End If

    End Function

    ''' <summary>
    ''' Returns True at once without calling the library. Catalogues are opened one number at a time
    ''' through arcOpenSingle, or inside arcShow.
    ''' </summary>
    Public Function arcOpen() As Boolean

        arcOpen = True
        Exit Function

    End Function

    ''' <summary>
    ''' Like arcOpen, this returns True without any library call. Per-catalogue closing is done by
    ''' arcCloseSingle.
    ''' </summary>
    Public Function arcClose() As Boolean

        arcClose = True
        Exit Function

    End Function

    ''' <summary>
    ''' Opens one catalogue at both levels, Valvano (0) first and then user (1). Returns True only
    ''' when both opens succeed. Each failure shows its own message naming the level and the
    ''' catalogue number.
    ''' </summary>
    Public Function arcOpenSingle(ByVal vintArch As Short) As Boolean
        Dim intRet As Integer

        ' The result starts as False, so every path that does not reach the success branch reports
        ' failure.
        arcOpenSingle = False

        'apro archivio Valvano
        intRet = ApriArchivio(vintArch, eArcType.arcEC)
        ' Level 1 is attempted only after level 0 succeeded, so a level 0 failure leaves nothing
        ' to undo.
        If intRet = eArcRet.arcSUCCESS Then

            'apro archivio UserCode
            intRet = ApriArchivio(vintArch, eArcType.arcUS)

            If intRet = eArcRet.arcSUCCESS Then
                arcOpenSingle = True
            Else
                Message_("Errore in Apertura Archivio Utente " & vintArch, , "Archivio Componenti")
                ' Level 0 is closed again when level 1 fails, so a False result leaves neither
                ' level opened by this call. The status of this close is not checked.
                Call ChiudiArchivio(vintArch, eArcType.arcEC)
            End If
        Else
            Message_("Errore in Apertura Archivio Valvano " & vintArch, , "Archivio Componenti")
        End If

    End Function

    ''' <summary>
    ''' Closes one catalogue at level 0 (arcEC) and then at level 1 (arcUS), the same order
    ''' arcOpenSingle opens them. Returns True only when both closes return arcSUCCESS. If level 0
    ''' fails to close, level 1 is not attempted, and a message names the level and catalogue
    ''' number. Nothing is reopened after a level 1 failure.
    ''' </summary>
    Public Function arcCloseSingle(ByVal vintArch As Short) As Boolean
        Dim intRet As Integer

        ' False until both closes succeed, so either failure path returns False.
        arcCloseSingle = False
        intRet = ChiudiArchivio(vintArch, eArcType.arcEC)
        If intRet = eArcRet.arcSUCCESS Then
            ' Reached only when the level 0 close succeeded.
            intRet = ChiudiArchivio(vintArch, eArcType.arcUS)
            If intRet = eArcRet.arcSUCCESS Then
                arcCloseSingle = True
            Else
                Message_("Errore in Chiusura Archivio Utente " & vintArch, , "Archivio Componenti")
            End If
        Else
            Message_("Errore in Chiusura Archivio Valvano " & vintArch, , "Archivio Componenti")
        End If

    End Function

    ''' <summary>
    ''' Prints catalogues through the library's dialog at the Valvano or user level. valngArch
    ''' takes either a list of catalogue numbers or one array of them. When the first argument is
    ''' itself an array, that array is passed on and any further arguments are ignored. At least one
    ''' argument is needed, because valngArch(0) throws on an empty list.
    ''' </summary>
    Public Function arcFormPrint(ByRef frmOwner As System.Windows.Forms.Form, ByVal vblnValvano As Boolean, ByVal ParamArray valngArch() As Object) As Integer

        Dim intTmp As Integer

        ' The title's last word depends on vblnValvano. IIf evaluates both branches and returns an
        ' Object, which is concatenated into the String here.
        Dim strTitle As String = "Stampa Archivi " & IIf(vblnValvano, "Valvano", "Utente")
        ' The library receives 0 as the parent window; frmOwner is not passed on.
        Dim parentHandle As Integer = 0
        ' Despite its name, intArchivio holds a level (0 or 1) and goes to the library's eUtente
        ' parameter. The Object from IIf is converted to Integer on assignment.
        Dim intArchivio As Integer = IIf(vblnValvano, eArcType.arcEC, eArcType.arcUS)
        ' UsaFiltroDitta is always sent as 0 by this wrapper.
        Dim usaFiltroDitta As Integer = 0
        Dim arrTmp As Object

        ' Example: arcFormPrint(f, True, 3, 5) sends the two-element ParamArray {3, 5}.
        ' arcFormPrint(f, False, New Object() {3, 5}, 7) sends only the inner array {3, 5}, and
        ' the 7 is dropped.
        If IsArray(valngArch(0)) Then
            arrTmp = valngArch(0)
        Else
            arrTmp = valngArch
        End If

        ' arrTmp crosses as a VARIANT wrapping the array, because StampaDBArchEx marks that
        ' parameter MarshalAs Struct.
        intTmp = StampaDBArchEx(parentHandle, strTitle, intArchivio, usaFiltroDitta, arrTmp)

        ' Provvisorio
        Call ChiudiArchivi(intArchivio)

        ' Returns StampaDBArchEx's status unchanged. ChiudiArchivi for the printed level has
        ' already run by this point, whatever that status was, and its own result is discarded.
        arcFormPrint = intTmp
    End Function

    ''' <summary>
    ''' A pass-through to the library's SQL selection call at one level. GrupCaptions, GrupDati,
    ''' ItemCaptions and ItemDati are ByRef, so whatever the library puts in them comes back in the
    ''' caller's variables. The four optional clauses default to "" and are forwarded as given.
    ''' frmOwner is not used; the owner window goes as 0. The library status is returned unchanged.
    ''' </summary>
    Public Function arcSel(ByRef frmOwner As System.Windows.Forms.Form, ByVal lngPrecCode As Integer, ByVal eArchivio As Integer, ByVal vblnValvano As Boolean, ByVal blnMultiSel As Integer, ByRef GrupCaptions As Object, ByRef GrupDati As Object, ByRef ItemCaptions As Object, ByRef ItemDati As Object, Optional ByVal strSQLWhereG As String = "", Optional ByVal strSQLOrderG As String = "", Optional ByVal strSQLWhereI As String = "", Optional ByVal strSQLOrderI As String = "") As Integer
        Dim intRet As Integer
        ' This 0 is what SelezioneSQL gets as hWndOwner.
        Dim parentHandle As Integer = 0

        ' vblnValvano becomes level 0 or 1, and blnMultiSel goes through as an Integer flag.
        intRet = SelezioneSQL(parentHandle, lngPrecCode, eArchivio, IIf(vblnValvano, eArcType.arcEC, eArcType.arcUS), blnMultiSel, GrupCaptions, GrupDati, ItemCaptions, ItemDati, strSQLWhereG, strSQLOrderG, strSQLWhereI, strSQLOrderI)
        arcSel = intRet

    End Function

    ''' <summary>
    ''' Opens one catalogue at a single level and shows it. The Valvano level goes through
    ''' Visualizza and the user level through Modifica. The same level is closed afterwards.
    ''' </summary>
    Public Sub arcShow(ByRef frmOwner As System.Windows.Forms.Form, ByVal vintArch As Short, Optional ByVal vblnValvano As Boolean = True)
        Dim intRet As Integer
        Dim lngTmp As Integer

        'Apertura Archivio vblnValvano
        intRet = ApriArchivio(vintArch, IIf(vblnValvano, eArcType.arcEC, eArcType.arcUS))
        If intRet = eArcRet.arcSUCCESS Then
            'Visualizzazione Record
            If vblnValvano Then

                ' Both the owner window and lngPrecCode are sent as 0. The result is stored in
                ' lngTmp, but nothing after it depends on that value.
                lngTmp = arcView(0, vintArch, 0)
                If lngTmp = 1 Then
                End If
            Else
                ' The level 1 path uses arcUpd instead, again with 0 as the owner window. Its
                ' result is stored and not examined.
                lngTmp = arcUpd(0, vintArch)
            End If

            intRet = ChiudiArchivio(vintArch, IIf(vblnValvano, eArcType.arcEC, eArcType.arcUS))
            ' Only arcERROR (1) is treated as a close failure here, while the open above required
            ' exactly arcSUCCESS (0). Any other close code shows no message.
            If intRet = eArcRet.arcERROR Then
                Message_("Errore in Chiusura Archivio", , "Archivio Componenti")
            End If
        Else
            ' When the open fails, only this message is shown and no close is attempted.
            Message_("Errore in Apertura Archivio " & vintArch, , "Archivio Componenti")
        End If

    End Sub

    Public Function arcRecKey(ByVal eArchivio As Integer, ByVal eTabella As Integer, ByVal vblnValvano As Boolean, ByVal eKey As Integer, ByVal vlngKeyVal As Integer, ByRef rvntCaption As Object, ByRef rvntDati As Object) As Integer
        Dim strTmp As String
        Dim strOrderX As String = ""
        Dim intEditLevel As Integer

        ' Numbers are concatenated in their default string form, so a negative key such as -5
        ' gives "@1.0@=-5".
        strTmp = "@" & eTabella & "." & eKey & "@" & "=" & vlngKeyVal

        ' Level 0 for vblnValvano True and level 1 otherwise, the same rule every wrapper in this
        ' module uses.
        intEditLevel = IIf(vblnValvano, eArcType.arcEC, eArcType.arcUS)
        Call arcFilterTbl(eArchivio, eTabella, intEditLevel, strTmp, strOrderX)
        ' -1 is the Chiave value used after a filter call, whereas arcLoad passes 0 while it steps
        ' through records.
        arcRecKey = arcRec(eArchivio, eTabella, intEditLevel, -1, rvntCaption, rvntDati)

    End Function

    ''' <summary>
    ''' Does the same read as arcRecKey, except that the caller writes both the filter and the order
    ''' text, and both go to the library unchanged. arcRecKey shows one filter form the library is
    ''' given. The filter status is ignored, and the result is arcRec's status.
    ''' </summary>
    Public Function arcRecAny(ByVal eArchivio As Integer, ByVal eTabella As Integer, ByVal vblnValvano As Boolean, ByVal vstrFilter As String, ByVal vstrOrder As String, ByRef rvntCaption As Object, ByRef rvntDati As Object) As Integer
        Dim intEditLevel As Integer

        ' The same level rule as the other wrappers, so filter and read happen at one level.
        intEditLevel = IIf(vblnValvano, eArcType.arcEC, eArcType.arcUS)
        Call arcFilterTbl(eArchivio, eTabella, intEditLevel, vstrFilter, vstrOrder)
        arcRecAny = arcRec(eArchivio, eTabella, intEditLevel, -1, rvntCaption, rvntDati)

    End Function

    ''' <summary>
    ''' Loads chosen columns of each record that passes a filter into a two-dimensional array
    ''' indexed (column, row). vntColIndx lists the wanted field numbers in output order. Each value
    ''' comes through arcGet, so a missing field gives "" plus a message for every row. Returns
    ''' Nothing when no record was read. Example: fields {0, 2} over three records give an array
    ''' sized (1, 2), and element (1, 2) holds field 2 of the third record.
    ''' </summary>
    Public Function arcLoad(ByVal eArchivio As Integer, ByVal eTabella As Integer, ByVal vblnValvano As Boolean, ByVal vstrFilter As String, ByVal vstrOrder As String, ByVal ParamArray vntColIndx() As Object) As Object
        ' Both arrays are passed ByRef to every read and consumed right after it, so only the
        ' latest record's captions and data are held.
        Dim rvntCaption As Object = Nothing
        Dim rvntDati As Object = Nothing
        ' rvntRet stays Nothing until the first successful read, which is how the first ReDim is
        ' told apart from the later ones.
        Dim rvntRet As Object = Nothing
        Dim intEditLevel As Integer

        intEditLevel = IIf(vblnValvano, eArcType.arcEC, eArcType.arcUS)
        ' The filter and order apply at the same level the loop then reads from.
        Call arcFilterTbl(eArchivio, eTabella, intEditLevel, vstrFilter, vstrOrder)

        ' Called once before the loop with a large negative offset; its status is not checked.
        Call arcMoveRec(eArchivio, eTabella, intEditLevel, -10000)
        ' A Do ... Loop While body runs before the first move test, so one read is always
        ' attempted, even when the filter matched nothing. A failed read simply adds no row.
        Do
            ' Chiave 0 here, unlike the -1 used by arcRecKey and arcRecAny.
            If arcRec(eArchivio, eTabella, intEditLevel, 0, rvntCaption, rvntDati) = eArcRet.arcSUCCESS Then
                If IsNothing(rvntRet) Then
                    ' For the first record, the array gets one row and UBound(vntColIndx) + 1
                    ' columns.
                    ReDim rvntRet(UBound(vntColIndx), 0)
                Else
                    ' ReDim Preserve may change only the last dimension, which is why rows are the
                    ' second index and columns the first. Each successful record grows the array
                    ' by one row.
                    ReDim Preserve rvntRet(UBound(vntColIndx), UBound(rvntRet, 2) + 1)
                End If

                Dim aintIndx As Short

                For aintIndx = 0 To UBound(vntColIndx)
                    ' UBound(rvntRet, 2) is the row just added, so every column of the current
                    ' record lands in the newest row.
                    rvntRet(aintIndx, UBound(rvntRet, 2)) = arcGet(rvntDati, rvntCaption, vntColIndx(aintIndx))
                Next
            End If
        Loop While arcMoveRec(eArchivio, eTabella, intEditLevel, 1) = eArcRet.arcSUCCESS

        ' Callers get Nothing, not an empty array, when no record was read, and must test for that
        ' before calling UBound.
        arcLoad = rvntRet

    End Function

    ''' <summary>
    ''' Shows a message box whose icon is picked by a one-character style, and restores the mouse
    ''' cursor afterwards. A message that is empty or only trailing spaces shows nothing. Every call
    ''' in this module leaves the style and title at their defaults.
    ''' </summary>
    Private Sub Message_(ByVal vstrMess As String, Optional ByVal vstrStile As String = "x", Optional ByVal vvntTitle As String = "Archivio Componenti")

        Dim intTmp As Integer
        Dim lngOldCursor As System.Windows.Forms.Cursor

        If RTrim(vstrMess) <> "" Then
            ' The current cursor is saved and replaced with the default arrow while the box is up,
            ' then put back once the box closes.
            lngOldCursor = System.Windows.Forms.Cursor.Current
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

            ' intTmp starts at 0 and at most one Case below adds to it, so it ends as a single
            ' icon flag or 0.
            intTmp = 0
            ' Styles map to MsgBox icon flags: "x" is 16 (Critical), "?" is 32 (Question), "!" is
            ' 48 (Exclamation) and "i" is 64 (Information). Any other string leaves 0, which gives
            ' an OK-only box with no icon. Matching is case-sensitive under the default Option
            ' Compare Binary, so "I" gets no icon.
            Select Case vstrStile
                Case "x"
                    intTmp = intTmp + 16
                Case "?"
                    intTmp = intTmp + 32
                Case "!"
                    intTmp = intTmp + 48
                Case "i"
                    intTmp = intTmp + 64
            End Select

            ' MsgBox is modal, so the cursor restore below runs only after the user closes the
            ' box.
            MsgBox(vstrMess, intTmp, vvntTitle)

            'n.b. anche globlale
            System.Windows.Forms.Cursor.Current = lngOldCursor
        End If

    End Sub

#Region " Constants "

    ''' <summary>
    ''' Level values passed as eUtente. Every wrapper in this module chooses between arcEC (0) and
    ''' arcUS (1) with IIf; none produces arcNone (-1).
    ''' </summary>
    Public Enum eArcType
        arcNone = -1
        arcEC = 0
        arcUS = 1
    End Enum

    ''' <summary>
    ''' Status values the wrappers compare library results against. The open, close and load checks
    ''' treat only 0 as success, while arcShow treats only 1 as a close error.
    ''' </summary>
    Public Enum eArcRet
        arcSUCCESS = 0
        arcERROR = 1
    End Enum

    ''' <summary>
    ''' Catalogue numbers passed as eArchivio. Only arcDitta has a value, so each following member
    ''' is one more than the one before: arcColl 1, arcBruc 2, and so on up to arcPannSoffitto 34. A
    ''' member inserted in the middle shifts every later catalogue number by one, and the library
    ''' matches by number.
    ''' </summary>
    Public Enum eArcDB
        arcNone = -1
        arcDitta = 0
        arcColl
        arcBruc
        arcGen
        arcCompCentr
        arcIsol
        arcPompe
        arcRadiat
        arcRefrig
        arcScamb
        arcUTA
        arcVasi
        arcValvInt
        arcValvSic
        arcVentilC
        arcValvGen
        arcVari
        arcTubi
        arcCamini
        arcCompL46
        arcRiduttori
        arcPannelli
        arcMateriali
        arcStrutture
        arcPannFot
        arcPannSol
        arcSprinkler
        arcIdranti
        arcBocchette
        arcAnagraf
        arcCompAntinc
        arcPompeCalore
        arcFinestre
        arcPiccoliElementi
        arcPannSoffitto
        ''' <summary>
        ''' MaxValue follows the last catalogue and equals 35, the number of catalogues counted from
        ''' 0. A loop from 0 to MaxValue - 1 therefore visits each catalogue once, and new
        ''' catalogues belong before this line.
        ''' </summary>
        MaxValue
    End Enum

    ''' <summary>
    ''' Table numbers passed as eTabella. Each catalogue's block restarts at 0, so values repeat
    ''' across catalogues: arcCollTi, arcBrucTi and arcGenTi are all 1. A table number means
    ''' something only together with its eArcDB catalogue. VB allows the repeated values, but
    ''' ToString on one of them returns one of the members sharing that value, not necessarily the
    ''' one written.
    ''' </summary>
    Public Enum eArcTable
        arcNone = -1

        arcDittaTg = 0
        ''' <summary>
        ''' Pinned at 2, which leaves table 1 of this catalogue without a name.
        ''' </summary>
        arcDittaTAmb = 2

        arcCollTg = 0
        arcCollTi

        arcBrucTg = 0
        arcBrucTi

        arcGenTg = 0
        arcGenTi

        arcCompCentrTg = 0
        arcCompCentrTi
        ''' <summary>
        ''' An implicit member counts on from the one before it, so arcCompCentrTTipi is 2.
        ''' </summary>
        arcCompCentrTTipi

        arcIsolTg = 0
        arcIsolTi
        arcIsolTSpess

        arcPompeTg = 0
        arcPompeTi
        arcPompeTCurve
        arcPompeTPunti
        ''' <summary>
        ''' The five tables of this catalogue take 0 to 4, so arcPompeTCoeff is 4.
        ''' </summary>
        arcPompeTCoeff

        arcRadiatTg = 0
        arcRadiatTi

        arcRefrigTg = 0
        arcRefrigTi

        arcScambTg = 0
        arcScambTi

        arcUTATg = 0
        arcUTATi

        arcVasiTg = 0
        arcVasiTi

        arcValvIntTg = 0
        arcValvInrTi

        arcValvSicTg = 0
        arcValvSicTi

        arcVentilCTg = 0
        arcVentilCTi

        arcValvGenTg = 0
        arcValvGenTi
        ''' <summary>
        ''' This member ends in Girig, while the field enum below is named eArcValvGenTGiri. Code
        ''' that refers to either must use the spelling as written.
        ''' </summary>
        arcValvGenTGirig

        arcVariTg = 0
        arcVariTi
        arcVariTDett

        arcTubiTg = 0
        arcTubiTi
        arcTubiTImpg
        arcTubiTlImp

        arcCamTg = 0
        arcCamTi
        arcCamTPezzi
        ''' <summary>
        ''' arcCamTTipol is table 3, but its field enum below is declared as eArcCamTTipo, with
        ''' members spelled arcCamTTipol....
        ''' </summary>
        arcCamTTipol
        ''' <summary>
        ''' arcCamTFam is 4, the highest table number in the chimney block.
        ''' </summary>
        arcCamTFam

        arcCompL46Tg = 0
        arcCompL46Ti
        arcCompL46TTipi

        arcRiduttTg = 0
        arcRiduttTi
        arcRiduttTFlug
        arcRiduttTlFlu

        arcPannTg = 0
        arcPannTi
        arcPannTTb
        arcPannTRt

        arcMaterTg = 0
        arcMaterTi
        arcMaterTFamg
        arcMaterTImg
        ''' <summary>
        ''' arcMaterTPref is 4. The field enums for this catalogue are named eArcMat..., not
        ''' eArcMater....
        ''' </summary>
        arcMaterTPref

        arcStrutTg = 0
        arcStrutTi
        arcStrutTs
        ''' <summary>
        ''' arcStrutTs is 2 and arcStrutTf is 3, matching the eArcStrutTs and eArcStrutTf field
        ''' enums below.
        ''' </summary>
        arcStrutTf

        arcPannFotTg = 0
        arcPannFotTi

        arcPannSolTg = 0
        arcPannSolTi

        arcSprinklerTg = 0
        arcSprinklerTi

        arcIdrantiTg = 0
        arcIdrantiTi

        arcBocchetteTg = 0
        arcBocchetteTi

        arcAnagrafTg = 0
        arcAnagrafTi

        arcCompAntincTg = 0
        arcCompAntincTi

        arcPompeCaloreTg = 0
        arcPompeCaloreTi
        arcPompeCaloreTCondRif

        arcFinestreTg = 0
        arcFinestreTi
        arcFinestreTf

        arcPiccoliElementiTg = 0
        arcPiccoliElementiTi
        arcPiccoliElementiTf

        arcPannSoffittoTg = 0
        arcPannSoffittoTi
        arcPannSoffittoTTb

    End Enum

    ''' <summary>
    ''' Field numbers arcGet looks for in the captions of table arcDittaTg. The thirteen members run
    ''' 0 to 12 without gaps, with arcDittaTgORDINE last at 12.
    ''' </summary>
    Public Enum eArcDittaTg

        arcDittaTgID = 0
        arcDittaTgNOME
        arcDittaTgINDIRIZZO
        arcDittaTgCAP
        arcDittaTgCOMUNE
        arcDittaTgPROVINCIA
        arcDittaTgTELEFONO
        arcDittaTgFAX
        arcDittaTgINTERNET
        arcDittaTgEMAIL
        arcDittaTgNOTE
        arcDittaTgIMGPATH

        ' AGGIUNTO IL CAMPO DI ORDINAMENTO
        arcDittaTgORDINE
    End Enum

    ''' <summary>
    ''' Starting at -1 puts CODE at 0. The rest follow as NOMEMARCA 1, DATAAGG 2, IMGPATH 3, SCHEDA
    ''' 4, IMPIEGO 5 and SERIE 6, with SCHEMA01 to SCHEMA03 at 7 to 9. arcGet compares numbers only,
    ''' so a negative member matches a negative entry in a captions array like any other.
    ''' </summary>
    Public Enum eArcCollTg

        arcCollTgIDMARCA = -1
        arcCollTgCODE
        arcCollTgNOMEMARCA
        arcCollTgDATAAGG
        arcCollTgIMGPATH
        arcCollTgSCHEDA
        arcCollTgIMPIEGO
        arcCollTgSERIE

        arcCollTgSCHEMA01
        arcCollTgSCHEMA02
        arcCollTgSCHEMA03

    End Enum

    Public Enum eArcCollTi

        ''' <summary>
        ''' Field numbers for the items table of this catalogue, which has its own numbering
        ''' independent of eArcCollTg.
        ''' </summary>
        arcCollTiCODE = 0
        arcCollTiTIPO
        arcCollTiDIAMETRO
        arcCollTiK
        arcCollTiESPN
        arcCollTiNUMATTACCHI
        ''' <summary>
        ''' NOTE is pinned at 9, so 6, 7 and 8 have no member. The implicit members after it run
        ''' from PREZZO 10 to SCHEMA03 26.
        ''' </summary>
        arcCollTiNOTE = 9
        arcCollTiPREZZO
        arcCollTiIMGPATH
        arcCollTiPAGE
        arcCollTiCERTIF
        arcCollTiFUORIPRODUZ
        arcCollTiNORME
        arcCollTiAMBIENTI
        arcCollTiALTROAMB
        arcCollTiMARCA
        arcCollTiSCHEDA
        arcCollTiCOSTO
        arcCollTiMODELLO
        arcCollTiDPK
        arcCollTiPORTK
        arcCollTiSCHEMA01
        arcCollTiSCHEMA02
        arcCollTiSCHEMA03

    End Enum

    Public Enum eArcBrucTg

        ''' <summary>
        ''' Four members sit below zero, POTMINIMA -4 through RANGEPOT -1. That puts CODE on 0,
        ''' COMBUSTMAIN on 13 and SCHEMA03 on 16.
        ''' </summary>
        arcBrucTgPOTMINIMA = -4
        arcBrucTgPOTMASSIMA
        arcBrucTgIDMARCA
        arcBrucTgRANGEPOT
        arcBrucTgCODE
        arcBrucTgNOMEMARCA
        arcBrucTgTIPOCOMBUSTIB
        arcBrucTgTIPOCOMBUSTIO
        arcBrucTgTIPOPOTENZA
        arcBrucTgSTRTIPOCOMBUSTIB
        arcBrucTgSTRTIPOCOMBUSTIO
        arcBrucTgSTRTIPOPOTENZA
        arcBrucTgDATAAGG
        arcBrucTgIMGPATH
        arcBrucTgSCHEDA
        arcBrucTgIMPIEGO
        arcBrucTgCOMBUSTIBILE
        arcBrucTgCOMBUSTMAIN

        arcBrucTgSCHEMA01
        arcBrucTgSCHEMA02
        arcBrucTgSCHEMA03

    End Enum

    Public Enum eArcBrucTi

        ''' <summary>
        ''' No pinned values after CODE, so the run is continuous: SERIE is 17 and SCHEMA01 to
        ''' SCHEMA03 are 18 to 20.
        ''' </summary>
        arcBrucTiCODE = 0
        arcBrucTiMODELLO
        arcBrucTiPOTMINIMA
        arcBrucTiPOTMASSIMA
        arcBrucTiPOTELETTR
        arcBrucTiACCESSORI
        arcBrucTiNOTE
        arcBrucTiPREZZO
        arcBrucTiIMGPATH
        arcBrucTiPAGE
        arcBrucTiCERTIF
        arcBrucTiFUORIPRODUZ
        arcBrucTiNORME
        arcBrucTiAMBIENTI
        arcBrucTiALTROAMB
        arcBrucTiSCHEDA
        arcBrucTiCOSTO
        arcBrucTiSERIE

        arcBrucTiSCHEMA01
        arcBrucTiSCHEMA02
        arcBrucTiSCHEMA03

    End Enum

    Public Enum eArcGenTg

        ''' <summary>
        ''' IDMARCA -2 and RANGEPOT -1 put CODE at 0, and SCHEMA01 lands on 25. eArcRefrigTg
        ''' declares the same two names in the opposite order, so those two values differ between
        ''' the catalogues.
        ''' </summary>
        arcGenTgIDMARCA = -2
        arcGenTgRANGEPOT
        arcGenTgCODE
        arcGenTgNOMEMARCA
        arcGenTgSERIE
        arcGenTgTIPOAPP
        arcGenTgTIPOCOMBUSTIB
        arcGenTgTIPOCOMBRIF
        arcGenTgTIPOCOMBUSTIO
        arcGenTgTIPOPOTENZA
        arcGenTgTIPO
        arcGenTgTIPOISPESL
        arcGenTgSTRTIPOAPP
        arcGenTgSTRTIPOCOMBUSTIB
        arcGenTgSTRTIPOCOMBRIF
        arcGenTgSTRTIPOCOMBUSTIO
        arcGenTgSTRTIPOPOTENZA
        arcGenTgSTRTIPO
        arcGenTgSTRTIPOISPESL
        arcGenTgDATAAGG
        arcGenTgIMGPATH
        arcGenTgPOTMINIMA
        arcGenTgPOTMASSIMA
        arcGenTgSCHEDA
        arcGenTgIMPIEGO
        arcGenTgCOMBUSTIBILE
        arcGenTgCOMBUSTMAIN

        arcGenTgSCHEMA01
        arcGenTgSCHEMA02
        arcGenTgSCHEMA03

    End Enum

    Public Enum eArcGenTi

        ''' <summary>
        ''' No value is pinned after CODE = 0, so the members run without gaps up to SCHEMA03 at 49.
        ''' Inserting one anywhere renumbers everything after it.
        ''' </summary>
        arcGenTiCODE = 0
        arcGenTiMODELLO
        arcGenTiPOTFOCNOM
        arcGenTiPOTFOCRID
        arcGenTiPOTUTNOM
        arcGenTiPOTUTRID
        arcGenTiRENDUT100
        arcGenTiRENDUT30
        arcGenTiPF
        arcGenTiPD
        arcGenTiPCAMBRUCSP
        arcGenTiPELBRUC
        arcGenTiKV
        arcGenTiAREANETTAINTTIR
        arcGenTiKVINTTIR
        arcGenTiCO2APNOM
        arcGenTiCO2APRID
        arcGenTiTFUMIAPNOM
        arcGenTiTFUMIAPRID
        arcGenTiDPCIRCCOMBPNOM
        arcGenTiDPCIRCCOMBPRID
        arcGenTiPMAXESERCIZIO
        arcGenTiCONTH2O
        arcGenTiCONDTRIT30
        arcGenTiCONDTRIT50
        arcGenTiGRUPPOTERMICO
        arcGenTiACCESSORI
        arcGenTiNOTE
        arcGenTiPREZZO
        arcGenTiIMGPATH
        arcGenTiCODPOMPA
        arcGenTiPAGE
        arcGenTiPFUMIPOSITIVA
        arcGenTiPORTFUMIPNOM
        arcGenTiPORTFUMIPRID
        arcGenTiDIAMSCARICOFUMI
        arcGenTiDNATTACCHIH2O
        arcGenTiCERTIF
        arcGenTiFUORIPRODUZ
        arcGenTiNORME
        arcGenTiAMBIENTI
        arcGenTiALTROAMB
        arcGenTiSCHEDA
        arcGenTiCOSTO
        arcGenTiSERIE
        arcGenTiDPKV
        arcGenTiPORTKV

        ''' <summary>
        ''' SCHEMA01 is 47 here but 25 in eArcGenTg: members with the same name in a catalogue's Tg
        ''' and Ti enums have unrelated numbers.
        ''' </summary>
        arcGenTiSCHEMA01
        arcGenTiSCHEMA02
        arcGenTiSCHEMA03

    End Enum

    Public Enum eArcCompCentrTg

        ''' <summary>
        ''' IDMARCA -2 and NUMDATI -1 put CODE at 0. DATO1DESCR to DATO10DESCR take 3 to 12 and
        ''' DATO1UM to DATO10UM take 13 to 22, so each DATOnUM is its DATOnDESCR + 10.
        ''' </summary>
        arcCompCentrTgIDMARCA = -2
        arcCompCentrTgNUMDATI
        arcCompCentrTgCODE
        arcCompCentrTgNOMEMARCA
        arcCompCentrTgDESCRIZIONE
        arcCompCentrTgDATO1DESCR
        arcCompCentrTgDATO2DESCR
        arcCompCentrTgDATO3DESCR
        arcCompCentrTgDATO4DESCR
        arcCompCentrTgDATO5DESCR
        arcCompCentrTgDATO6DESCR
        arcCompCentrTgDATO7DESCR
        arcCompCentrTgDATO8DESCR
        arcCompCentrTgDATO9DESCR
        arcCompCentrTgDATO10DESCR
        arcCompCentrTgDATO1UM
        arcCompCentrTgDATO2UM
        arcCompCentrTgDATO3UM
        arcCompCentrTgDATO4UM
        arcCompCentrTgDATO5UM
        arcCompCentrTgDATO6UM
        arcCompCentrTgDATO7UM
        arcCompCentrTgDATO8UM
        arcCompCentrTgDATO9UM
        arcCompCentrTgDATO10UM
        arcCompCentrTgDATAAGG
        ''' <summary>
        ''' IMGPATH is pinned at 25 while DATAAGG before it is 23, so 24 has no name. The list ends
        ''' at SCHEMA03 32.
        ''' </summary>
        arcCompCentrTgIMGPATH = 25
        arcCompCentrTgTIPOLOGIA
        arcCompCentrTgDESCRTIPOLOGIA
        arcCompCentrTgSCHEDA
        arcCompCentrTgIMPIEGO

        arcCompCentrTgSCHEMA01
        arcCompCentrTgSCHEMA02
        arcCompCentrTgSCHEMA03

    End Enum

    Public Enum eArcCompCentrTTipi

        ''' <summary>
        ''' The first member has no initializer and so is 0. BLOCCATO = 3 only restates the value it
        ''' would get anyway, and DATO1DESCR to DATO10UM follow as 4 to 23.
        ''' </summary>
        arcCompCentrTTipiID
        arcCompCentrTTipiIDTIPO
        arcCompCentrTTipiDESCR
        arcCompCentrTTipiBLOCCATO = 3
        arcCompCentrTTipiDATO1DESCR
        arcCompCentrTTipiDATO2DESCR
        arcCompCentrTTipiDATO3DESCR
        arcCompCentrTTipiDATO4DESCR
        arcCompCentrTTipiDATO5DESCR
        arcCompCentrTTipiDATO6DESCR
        arcCompCentrTTipiDATO7DESCR
        arcCompCentrTTipiDATO8DESCR
        arcCompCentrTTipiDATO9DESCR
        arcCompCentrTTipiDATO10DESCR
        arcCompCentrTTipiDATO1UM
        arcCompCentrTTipiDATO2UM
        arcCompCentrTTipiDATO3UM
        arcCompCentrTTipiDATO4UM
        arcCompCentrTTipiDATO5UM
        arcCompCentrTTipiDATO6UM
        arcCompCentrTTipiDATO7UM
        arcCompCentrTTipiDATO8UM
        arcCompCentrTTipiDATO9UM
        arcCompCentrTTipiDATO10UM

    End Enum

    Public Enum eArcCompCentrTi

        ''' <summary>
        ''' DATOnVALUE is simply n here, from DATO1VALUE 1 to DATO10VALUE 10; DESCRIZIONE ends the
        ''' plain run at 23.
        ''' </summary>
        arcCompCentrTiCODE = 0
        arcCompCentrTiDATO1VALUE
        arcCompCentrTiDATO2VALUE
        arcCompCentrTiDATO3VALUE
        arcCompCentrTiDATO4VALUE
        arcCompCentrTiDATO5VALUE
        arcCompCentrTiDATO6VALUE
        arcCompCentrTiDATO7VALUE
        arcCompCentrTiDATO8VALUE
        arcCompCentrTiDATO9VALUE
        arcCompCentrTiDATO10VALUE
        arcCompCentrTiPREZZO
        arcCompCentrTiIMGPATH
        arcCompCentrTiPAGE
        arcCompCentrTiCERTIF
        arcCompCentrTiNOTE
        arcCompCentrTiFUORIPRODUZ
        arcCompCentrTiNORME
        arcCompCentrTiAMBIENTI
        arcCompCentrTiALTROAMB
        arcCompCentrTiSCHEDA
        arcCompCentrTiCOSTO
        arcCompCentrTiSERIE
        arcCompCentrTiDESCRIZIONE

        arcCompCentrTiSCHEMA01
        arcCompCentrTiSCHEMA02
        arcCompCentrTiSCHEMA03

    End Enum

    Public Enum eArcIsolTg

        ''' <summary>
        ''' Starts like eArcCollTg, with IDMARCA -1 and CODE 0, and ends at IMPIEGO 5 with no SCHEMA
        ''' members.
        ''' </summary>
        arcIsolTgIDMARCA = -1
        arcIsolTgCODE
        arcIsolTgNOMEMARCA
        arcIsolTgDATAAGG
        arcIsolTgIMGPATH
        arcIsolTgSCHEDA
        arcIsolTgIMPIEGO

    End Enum

    Public Enum eArcIsolTi

        arcIsolTiCODE = 0
        arcIsolTiMATERIALE
        arcIsolTiCONDUTTIV
        arcIsolTiSPESSORI
        arcIsolTiPREZZO
        arcIsolTiIMGPATH
        arcIsolTiPAGE
        arcIsolTiSPESSORIEX
        arcIsolTiCAMPOTEMP
        arcIsolTiCERTIF
        arcIsolTiNOTE
        arcIsolTiFUORIPRODUZ
        arcIsolTiNORME
        arcIsolTiAMBIENTI
        arcIsolTiALTROAMB
        ''' <summary>
        ''' SCHEDA is pinned at 16, so 15 has no member after ALTROAMB 14. SERIE ends at 19.
        ''' </summary>
        arcIsolTiSCHEDA = 16
        arcIsolTiCOSTO
        arcIsolTiMODELLO
        arcIsolTiSERIE

    End Enum

    Public Enum eArcIsolTSpess

        ''' <summary>
        ''' Three fields, numbered 0 to 2.
        ''' </summary>
        arcIsolTSpessCODE = 0
        arcIsolTSpessSPESSORE
        arcIsolTSpessPAGE

    End Enum

    Public Enum eArcPompeTg

        ''' <summary>
        ''' CODE 0 through IMPIEGO 9, followed by SCHEMA01 to SCHEMA03 at 10 to 12.
        ''' </summary>
        arcPompeTgIDMARCA = -1
        arcPompeTgCODE
        arcPompeTgNOMEMARCA
        arcPompeTgELETTRONICA
        arcPompeTgTIPO
        arcPompeTgIMPIEGOTIPO
        arcPompeTgDATAAGG
        arcPompeTgIMGPATH
        arcPompeTgPERGENERATORI
        arcPompeTgSCHEDA
        arcPompeTgIMPIEGO

        arcPompeTgSCHEMA01
        arcPompeTgSCHEMA02
        arcPompeTgSCHEMA03

    End Enum

    Public Enum eArcPompeTi

        ''' <summary>
        ''' No gaps: NPSHR is 19 and the SCHEMA members are 20 to 22.
        ''' </summary>
        arcPompeTiCODE = 0
        arcPompeTiMODELLO
        arcPompeTiPOTENZAMIN
        arcPompeTiPOTENZAMAX
        arcPompeTiPOTENZAEL
        arcPompeTiNOTE
        arcPompeTiPREZZO
        arcPompeTiIMGPATH
        arcPompeTiPAGE
        arcPompeTiCERTIF
        arcPompeTiATTACCHI
        arcPompeTiFUORIPRODUZ
        arcPompeTiNORME
        arcPompeTiAMBIENTI
        arcPompeTiALTROAMB
        arcPompeTiSCHEDA
        arcPompeTiCOSTO
        arcPompeTiSERIE
        arcPompeTiMOTORE
        arcPompeTiNPSHR

        arcPompeTiSCHEMA01
        arcPompeTiSCHEMA02
        arcPompeTiSCHEMA03

    End Enum

    Public Enum eArcPompeTCurve

        ''' <summary>
        ''' Seven fields numbered 0 to 6, ending with NUMPUNTI.
        ''' </summary>
        arcPompeTCurveCODE = 0
        arcPompeTCurvePAGE
        arcPompeTCurveDESCR
        arcPompeTCurveVELOCITA
        arcPompeTCurveLIMITIW1
        arcPompeTCurveLIMITIW2
        arcPompeTCurveNUMPUNTI

    End Enum

    Public Enum eArcPompeTPunti

        ''' <summary>
        ''' Five fields numbered 0 to 4.
        ''' </summary>
        arcPompeTPuntiCODE = 0
        arcPompeTPuntiPAGE
        arcPompeTPuntiNUMPUNTO
        arcPompeTPuntiW
        arcPompeTPuntiDP

    End Enum

    Public Enum eArcPompeTCoeff

        ''' <summary>
        ''' Three fields numbered 0 to 2, with NUMCOEFF first rather than a CODE field.
        ''' </summary>
        arcPompeTCoeffNUMCOEFF = 0
        arcPompeTCoeffPAGE
        arcPompeTCoeffVALORE

    End Enum

    Public Enum eArcRefrigTg

        ''' <summary>
        ''' RANGEPOT -2 and IDMARCA -1 put CODE at 0, and IMPIEGO ends at 9.
        ''' </summary>
        arcRefrigTgRANGEPOT = -2
        arcRefrigTgIDMARCA
        arcRefrigTgCODE
        arcRefrigTgNOMEMARCA
        arcRefrigTgSERIE
        arcRefrigTgAPPARECCHIO
        arcRefrigTgDATAAGG
        arcRefrigTgIMGPATH
        arcRefrigTgPOTMINIMA
        arcRefrigTgPOTMASSIMA
        arcRefrigTgSCHEDA
        arcRefrigTgIMPIEGO

    End Enum

    Public Enum eArcRefrigTi

        ''' <summary>
        ''' Continuous from CODE 0 to PORTKV 25.
        ''' </summary>
        arcRefrigTiCODE = 0
        arcRefrigTiMODELLO
        arcRefrigTiPOTNOM
        arcRefrigTiPOTELETTR
        arcRefrigTiPOTAUSIL
        arcRefrigTiCOP
        arcRefrigTiTRIFERIM
        arcRefrigTiKV
        arcRefrigTiATTACCHI
        arcRefrigTiPRESSMAX
        arcRefrigTiNOTE
        arcRefrigTiPREZZO
        arcRefrigTiIMGPATH
        arcRefrigTiPAGE
        arcRefrigTiCERTIF
        arcRefrigTiFUORIPRODUZ
        arcRefrigTiCONTH2O
        arcRefrigTiCODPOMPA
        arcRefrigTiNORME
        arcRefrigTiAMBIENTI
        arcRefrigTiALTROAMB
        arcRefrigTiSCHEDA
        arcRefrigTiCOSTO
        arcRefrigTiSERIE
        arcRefrigTiDPKV
        arcRefrigTiPORTKV

    End Enum

    Public Enum eArcScambTg

        ''' <summary>
        ''' IDMARCA -1 and CODE 0, then IMPIEGO at 8 and SCHEMA01 to SCHEMA03 at 9 to 11.
        ''' </summary>
        arcScambTgIDMARCA = -1
        arcScambTgCODE
        arcScambTgNOMEMARCA
        arcScambTgSERIE
        arcScambTgAPPARECCHIO
        arcScambTgFLUIDOPRIMARIO
        arcScambTgDATAAGG
        arcScambTgIMGPATH
        arcScambTgSCHEDA
        arcScambTgIMPIEGO

        arcScambTgSCHEMA01
        arcScambTgSCHEMA02
        arcScambTgSCHEMA03

    End Enum

    Public Enum eArcScambTi

        ''' <summary>
        ''' Continuous from 0; PORTKV is 28 and the SCHEMA members are 29 to 31.
        ''' </summary>
        arcScambTiCODE = 0
        arcScambTiMODELLO
        arcScambTiPOTNOM
        arcScambTiTIPRIMARIO
        arcScambTiTISECONDARIO
        arcScambTiKV
        arcScambTiVOLUMEPRIM
        arcScambTiPIASTRE
        arcScambTiATTACCHIPRIM
        arcScambTiTEMPMAX
        arcScambTiPRESSMAX
        arcScambTiNOTE
        arcScambTiPREZZO
        arcScambTiIMGPATH
        arcScambTiPAGE
        arcScambTiCERTIF
        arcScambTiTUPRIMARIO
        arcScambTiTUSECONDARIO
        arcScambTiVOLUMESEC
        arcScambTiATTACCHISEC
        arcScambTiFUORIPRODUZ
        arcScambTiNORME
        arcScambTiAMBIENTI
        arcScambTiALTROAMB
        arcScambTiSCHEDA
        arcScambTiCOSTO
        arcScambTiSERIE
        arcScambTiDPKV
        arcScambTiPORTKV

        arcScambTiSCHEMA01
        arcScambTiSCHEMA02
        arcScambTiSCHEMA03

    End Enum

    Public Enum eArcUTATg

        arcUTATgIDMARCA = -1
        arcUTATgCODE
        arcUTATgNOMEMARCA
        arcUTATgSERIE
        arcUTATgAPPARECCHIO
        arcUTATgDATAAGG
        arcUTATgIMGPATH
        ''' <summary>
        ''' SCHEDA = 6 repeats its implicit value (IMGPATH is 5), so there is no gap; IMPIEGO is 7.
        ''' </summary>
        arcUTATgSCHEDA = 6
        arcUTATgIMPIEGO

    End Enum

    Public Enum eArcUTATi

        ''' <summary>
        ''' Continuous from 0 to 29. The three DPKV/PORTKV pairs take 24 to 29 in the order CALDO,
        ''' FREDDO, POST.
        ''' </summary>
        arcUTATiCODE = 0
        arcUTATiMODELLO
        arcUTATiKVCALDO
        arcUTATiKVFREDDO
        arcUTATiKVPOST
        arcUTATiQARIAMAND
        arcUTATiQARIARIPR
        arcUTATiFILTRI
        arcUTATiUMIDIFICAZIONE
        arcUTATiRECUPERATORE
        arcUTATiPOTELMANDATA
        arcUTATiPOTELRIPRESA
        arcUTATiNOTE
        arcUTATiPREZZO
        arcUTATiIMGPATH
        arcUTATiPAGE
        arcUTATiCERTIF
        arcUTATiFUORIPRODUZ
        arcUTATiNORME
        arcUTATiAMBIENTI
        arcUTATiALTROAMB
        arcUTATiSCHEDA
        arcUTATiCOSTO
        arcUTATiSERIE
        arcUTATiDPKVCALDO
        arcUTATiPORTKVCALDO
        arcUTATiDPKVFREDDO
        arcUTATiPORTKVFREDDO
        arcUTATiDPKVPOST
        arcUTATiPORTKVPOST

    End Enum

    Public Enum eArcVentilCTg

        arcVentilCTgIDMARCA = -1
        arcVentilCTgCODE
        arcVentilCTgNOMEMARCA
        arcVentilCTgMODELLO
        arcVentilCTgAPPARECCHIO
        arcVentilCTgANCHEFREDDO
        ''' <summary>
        ''' DATAAGG is pinned at 11, so 5 to 10 are unnamed after ANCHEFREDDO 4. SCHEMA03 is 17.
        ''' </summary>
        arcVentilCTgDATAAGG = 11
        arcVentilCTgIMGPATH
        arcVentilCTgIMPIEGO
        arcVentilCTgSCHEDA

        arcVentilCTgSCHEMA01
        arcVentilCTgSCHEMA02
        arcVentilCTgSCHEMA03

    End Enum


    Public Enum eArcVentilCTi

        arcVentilCTiCODE = 0
        arcVentilCTiTIPO
        arcVentilCTiALTEZZA
        arcVentilCTiLARGHEZZA
        arcVentilCTiPROFONDITA
        arcVentilCTiFILETTATURA
        arcVentilCTiCONTENUTO
        arcVentilCTiMASSA
        arcVentilCTiK
        arcVentilCTiESPN
        arcVentilCTiPMAXRISC
        arcVentilCTiPMEDRISC
        arcVentilCTiPMINRISC
        arcVentilCTiQNOMRISC
        arcVentilCTiESPQ
        arcVentilCTiPMAXRAFFRTOT
        arcVentilCTiPMEDRAFFRTOT
        arcVentilCTiPMINRAFFRTOT
        arcVentilCTiQNOMRAFFR
        arcVentilCTiPMAXRAFFRSENS
        arcVentilCTiPMEDRAFFRSENS
        arcVentilCTiPMINRAFFRSENS
        ''' <summary>
        ''' NOTE is pinned at 25 after PMINRAFFRSENS 21, leaving 22 to 24 unnamed.
        ''' </summary>
        arcVentilCTiNOTE = 25
        arcVentilCTiPREZZO
        arcVentilCTiIMGPATH
        arcVentilCTiPAGE
        arcVentilCTiCERTIF
        ''' <summary>
        ''' From here the names drop the C of the prefix (arcVentilTi...), but the values keep
        ''' counting: FUORIPRODUZ 30 up to PORTK 38, then SCHEMA01 to SCHEMA03 at 39 to 41. VB
        ''' ignores case, so arcVentilTIDESCRIZIONE belongs to the same spelling.
        ''' </summary>
        arcVentilTiFUORIPRODUZ
        arcVentilTiNORME
        arcVentilTiAMBIENTI
        arcVentilTiALTROAMB
        arcVentilTiSCHEDA
        arcVentilTiCOSTO
        arcVentilTIDESCRIZIONE
        arcVentilTiDPK
        arcVentilTiPORTK

        arcVentilCTiSCHEMA01
        arcVentilCTiSCHEMA02
        arcVentilCTiSCHEMA03

    End Enum

    Public Enum eArcVariTg

        ''' <summary>
        ''' IDMARCA -2 is followed by CODE pinned at 0, so -1 has no member. CALCPERDITE ends the
        ''' list at 7.
        ''' </summary>
        arcVariTgIDMARCA = -2
        arcVariTgCODE = 0
        arcVariTgCATEGORIA
        arcVariTgNOMEMARCA
        arcVariTgDATAAGG
        arcVariTgIMGPATH
        arcVariTgIMPIEGO
        arcVariTgSCHEDA
        arcVariTgCALCPERDITE

    End Enum

    Public Enum eArcVariTi

        arcVariTiCODE = 0
        ''' <summary>
        ''' TIPO is pinned at 2, leaving 1 unnamed.
        ''' </summary>
        arcVariTiTIPO = 2
        arcVariTiMODELLO
        arcVariTiK
        arcVariTiESPN
        arcVariTiPHI
        ''' <summary>
        ''' NOTE is pinned at 10 after PHI 6, leaving 7 to 9 unnamed. MISURA ends the list at 24.
        ''' </summary>
        arcVariTiNOTE = 10
        arcVariTiPREZZO
        arcVariTiIMGPATH
        arcVariTiPAGE
        arcVariTiCERTIF
        arcVariTiFUORIPRODUZ
        arcVariTiNORME
        arcVariTiAMBIENTI
        arcVariTiALTROAMB
        arcVariTiSCHEDA
        arcVariTiCOSTO
        arcVariTiSERIE
        arcVariTiDPK
        arcVariTiPORTK
        arcVariTiMISURA

    End Enum

    Public Enum eArcVariTDett

        arcVariTDettCODE = 0
        arcVariTDettDESCRIZIONE
        arcVariTDettQUANTITA
        ''' <summary>
        ''' IMGPATH is pinned at 4 after QUANTITA 2, so 3 is unnamed; PAGE is 5.
        ''' </summary>
        arcVariTDettIMGPATH = 4
        arcVariTDettPAGE

    End Enum

    Public Enum eArcValvGenTg

        ''' <summary>
        ''' IDMARCA -3 and then CODE pinned at 0 leave -2 and -1 unnamed. SCHEMA03 is 10.
        ''' </summary>
        arcValvGenTgIDMARCA = -3
        arcValvGenTgCODE = 0
        arcValvGenTgCATEGORIA
        arcValvGenTgREGOLABILE
        arcValvGenTgNOMEMARCA
        arcValvGenTgDATAAGG
        arcValvGenTgIMGPATH
        arcValvGenTgIMPIEGO
        arcValvGenTgSCHEDA

        arcValvGenTgSCHEMA01
        arcValvGenTgSCHEMA02
        arcValvGenTgSCHEMA03

    End Enum

    Public Enum eArcValvGenTi

        arcValvGenTiCODE = 0
        ''' <summary>
        ''' TIPO = 2 skips 1 after CODE.
        ''' </summary>
        arcValvGenTiTIPO = 2
        arcValvGenTiMODELLO
        arcValvGenTiDIAMETRO
        arcValvGenTiK
        arcValvGenTiESPN
        arcValvGenTiPORTATAEQ
        arcValvGenTiDMIN
        arcValvGenTiDMAX
        ''' <summary>
        ''' REGOLABILE is pinned at 13 after DMAX 9, so 10 to 12 are unnamed.
        ''' </summary>
        arcValvGenTiREGOLABILE = 13
        arcValvGenTiNOTE
        arcValvGenTiPREZZO
        arcValvGenTiIMGPATH
        arcValvGenTiPAGE
        arcValvGenTiKVMIN
        arcValvGenTiKVMAX
        arcValvGenTiCERTIF
        ''' <summary>
        ''' These four drop Gen from the prefix (arcValvTi...) but continue the count: FUORIPRODUZ
        ''' 21 to ALTROAMB 24.
        ''' </summary>
        arcValvTiFUORIPRODUZ
        arcValvTiNORME
        arcValvTiAMBIENTI
        arcValvTiALTROAMB
        arcValvGenTiSCHEDA
        arcValvGenTiCOSTO
        arcValvGenTiSERIE
        arcValvGenTiCV
        ''' <summary>
        ''' DPK is pinned at 37 after CV 28, so 29 to 36 are unnamed. PORTK is 38, SCHEMA01 to
        ''' SCHEMA03 are 39 to 41, and TIPOLOGIA to GASDIPROVA follow at 42 to 45.
        ''' </summary>
        arcValvGenTiDPK = 37
        arcValvGenTiPORTK

        arcValvGenTiSCHEMA01
        arcValvGenTiSCHEMA02
        arcValvGenTiSCHEMA03

        arcValvGenTiTIPOLOGIA
        arcValvGenTiPOSIZIONE
        arcValvGenTiKV
        arcValvGenTiGASDIPROVA

    End Enum

    Public Enum eArcValvGenTGiri

        ''' <summary>
        ''' Every member has an explicit value and they are declared out of numeric order: PAGE 0,
        ''' POSIZIONE 1, KV 2, CODE 3, DPK 4, PORTK 5. Moving a line here changes nothing, while
        ''' changing a number does.
        ''' </summary>
        arcValvGenTGiriCODE = 3
        arcValvGenTGiriPOSIZIONE = 1
        arcValvGenTGiriKV = 2
        arcValvGenTGiriPAGE = 0
        arcValvGenTGiriDPK = 4
        arcValvGenTGiriPORTK = 5

    End Enum

    Public Enum eArcValvIntTg

        ''' <summary>
        ''' IDMARCA -1 and CODE 0 through IMPIEGO 5, then SCHEMA01 to SCHEMA03 at 6 to 8.
        ''' </summary>
        arcValvIntTgIDMARCA = -1
        arcValvIntTgCODE
        arcValvIntTgNOMEMARCA
        arcValvIntTgDATAAGG
        arcValvIntTgIMGPATH
        arcValvIntTgSCHEDA
        arcValvIntTgIMPIEGO

        arcValvIntTgSCHEMA01
        arcValvIntTgSCHEMA02
        arcValvIntTgSCHEMA03

    End Enum

    Public Enum eArcValvIntTi

        arcValvIntTiCODE = 0
        arcValvIntTiMODELLO
        arcValvIntTiDIAMETRO
        arcValvIntTiQ_METANO
        arcValvIntTiDP_METANO
        arcValvIntTiEXP_METANO
        arcValvIntTiQ_GPL
        arcValvIntTiDP_GPL
        arcValvIntTiEXP_GPL
        arcValvIntTiQ_GASOLIO
        arcValvIntTiDP_GASOLIO
        arcValvIntTiEXP_GASOLIO
        arcValvIntTiQ_OLIOCOMB
        arcValvIntTiDP_OLIOCOMB
        arcValvIntTiEXP_OLIOCOMB
        arcValvIntTiNOTE
        arcValvIntTiPREZZO
        arcValvIntTiIMGPATH
        arcValvIntTiPAGE
        arcValvIntTiCERTIF
        arcValvIntTiFUORIPRODUZ
        arcValvIntTiNORME
        arcValvIntTiAMBIENTI
        arcValvIntTiALTROAMB
        arcValvIntTiSCHEDA
        ''' <summary>
        ''' SERIE is pinned at 26 after SCHEDA 24, so 25 is unnamed. SCHEMA03 ends the list at 30.
        ''' </summary>
        arcValvIntTiSERIE = 26
        arcValvIntTiDESCRIZIONE
        arcValvIntTiSCHEMA01
        arcValvIntTiSCHEMA02
        arcValvIntTiSCHEMA03

    End Enum

    Public Enum eArcValvSicTg

        ''' <summary>
        ''' Same numbering as eArcValvIntTg: CODE 0, IMPIEGO 5, SCHEMA members 6 to 8.
        ''' </summary>
        arcValvSicTgIDMARCA = -1
        arcValvSicTgCODE
        arcValvSicTgNOMEMARCA
        arcValvSicTgDATAAGG
        arcValvSicTgIMGPATH
        arcValvSicTgSCHEDA
        arcValvSicTgIMPIEGO

        arcValvSicTgSCHEMA01
        arcValvSicTgSCHEMA02
        arcValvSicTgSCHEMA03

    End Enum

    Public Enum eArcValvSicTi

        arcValvSicTiCODE = 0
        arcValvSicTiMODELLO
        arcValvSicTiMISURA
        arcValvSicTiDIAMETRO
        arcValvSicTiDIAMETROSC
        arcValvSicTiK
        arcValvSicTiPOTENZASC
        arcValvSicTiPRESSTAR
        arcValvSicTiSOVRAPRESS
        arcValvSicTiSOVRAPRESSCH
        ''' <summary>
        ''' NOTE is pinned at 13 after SOVRAPRESSCH 9, leaving 10 to 12 unnamed. SCHEMA03 is 31.
        ''' </summary>
        arcValvSicTiNOTE = 13
        arcValvSicTiPREZZO
        arcValvSicTiIMGPATH
        arcValvSicTiPAGE
        arcValvSicTiCERTIF
        arcValvSicTiFUORIPRODUZ
        arcValvSicTiNORME
        arcValvSicTiAMBIENTI
        arcValvSicTiALTROAMB
        arcValvSicTiSCHEDA
        arcValvSicTiCOSTO
        arcValvSicTiSERIE
        arcValvSicTiDESCRIZIONE
        arcValvSicTiESPN
        arcValvSicTiDPK
        arcValvSicTiPORTK

        arcValvSicTiSCHEMA01
        arcValvSicTiSCHEMA02
        arcValvSicTiSCHEMA03

    End Enum

    Public Enum eArcVasiTg

        ''' <summary>
        ''' Same numbering as eArcValvIntTg: CODE 0, IMPIEGO 5, SCHEMA members 6 to 8.
        ''' </summary>
        arcVasiTgIDMARCA = -1
        arcVasiTgCODE
        arcVasiTgNOMEMARCA
        arcVasiTgDATAAGG
        arcVasiTgIMGPATH
        arcVasiTgSCHEDA
        arcVasiTgIMPIEGO

        arcVasiTgSCHEMA01
        arcVasiTgSCHEMA02
        arcVasiTgSCHEMA03

    End Enum

    Public Enum eArcVasiTi

        arcVasiTiCODE = 0
        arcVasiTiMODELLO
        arcVasiTiUSO
        arcVasiTiATTACCO
        arcVasiTiPRESSIONE
        arcVasiTiTEMPERATURA
        arcVasiTiCAPACITA
        arcVasiTiCOLLAUDATO
        ''' <summary>
        ''' NOTE is pinned at 11 after COLLAUDATO 7, leaving 8 to 10 unnamed.
        ''' </summary>
        arcVasiTiNOTE = 11
        arcVasiTiPREZZO
        arcVasiTiIMGPATH
        arcVasiTiPAGE
        arcVasiTiCERTIF
        arcVasiTiFUORIPRODUZ
        arcVasiTiNORME
        arcVasiTiAMBIENTI
        arcVasiTiALTROAMB
        arcVasiTiSCHEDA
        arcVasiTiCOSTO
        arcVasiTiSERIE
        ''' <summary>
        ''' Here the SCHEMA members sit at 23 to 25 and two more fields follow them, DIAMINTATTACCO
        ''' 26 and PRESSPRE 27. A new field would follow PRESSPRE, not SCHEMA03.
        ''' </summary>
        arcVasiTiSCHEMA01
        arcVasiTiSCHEMA02
        arcVasiTiSCHEMA03
        arcVasiTiDIAMINTATTACCO
        arcVasiTiPRESSPRE

    End Enum

    Public Enum eArcTubiTg

        ''' <summary>
        ''' Most members carry explicit values out of declaration order. An implicit member is one
        ''' more than the member declared just before it, not the largest value so far: IMPIEGO is 2
        ''' because it follows DENOMINAZIONE 1, and FORMULA_DP to NOTE run 4 to 12 after MASSAVOL 3.
        ''' Values 0 to 18 are each used once, and -1 is unnamed.
        ''' </summary>
        arcTubiTgIDMARCA = -2
        arcTubiTgCODE = 0
        arcTubiTgNOMEMARCA = 14
        arcTubiTgDENOMINAZIONE = 1
        arcTubiTgIMPIEGO
        arcTubiTgMATERALE = 13
        arcTubiTgMASSAVOL = 3
        arcTubiTgFORMULA_DP
        arcTubiTgFORMULA_DISP
        arcTubiTgHW_NUOVO
        arcTubiTgHW_USATO
        arcTubiTgRUGOSITA
        arcTubiTgCONDUTTIVITA
        arcTubiTgPN
        arcTubiTgRIVESTIMENTI
        ''' <summary>
        ''' An implicit member added right after NOTE (12) would take 13 and collide with MATERALE.
        ''' </summary>
        arcTubiTgNOTE
        arcTubiTgDATAAGG = 16
        arcTubiTgIMGPATH = 15
        arcTubiTgSCHEDA = 17
        ''' <summary>
        ''' NORME follows SCHEDA 17 and so is 18, the highest value here.
        ''' </summary>
        arcTubiTgNORME

    End Enum

    Public Enum eArcTubiTi

        arcTubiTiCODE = 0
        arcTubiTiDIAMNOM
        arcTubiTiDIAMEST
        arcTubiTiDIAMINT
        ''' <summary>
        ''' NOTE is pinned at 7 after DIAMINT 3, leaving 4 to 6 unnamed. MODELLO ends the list at
        ''' 25.
        ''' </summary>
        arcTubiTiNOTE = 7
        arcTubiTiCODISOL
        arcTubiTiSPESSISOL
        arcTubiTiSPESSORE
        arcTubiTiVOLUMELIN
        arcTubiTiMASSALIN
        arcTubiTiPREZZO
        arcTubiTiIMGPATH
        arcTubiTiPAGE
        arcTubiTiCERTIF
        arcTubiTiFUORIPRODUZ
        arcTubiTiNORME
        arcTubiTiAMBIENTI
        arcTubiTiALTROAMB
        arcTubiTiRMINCURV
        arcTubiTiSCHEDA
        arcTubiTiCOSTO
        arcTubiTiSERIE
        arcTubiTiMODELLO

    End Enum

    Public Enum eArcTubiTlImp

        ''' <summary>
        ''' Three fields numbered 0 to 2.
        ''' </summary>
        arcTubiTlImpCODE = 0
        arcTubiTlImpPAGE
        arcTubiTlImpIMPIEGO

    End Enum

    Public Enum eArcTubiTImpg

        ''' <summary>
        ''' Three fields numbered 0 to 2.
        ''' </summary>
        arcTubiTImpgCODE = 0
        arcTubiTImpgSIMBOLO
        arcTubiTImpgDESCRIZIONE

    End Enum

    Public Enum eArcTubiValImpieghi

        ''' <summary>
        ''' All twelve values are explicit, 1 to 12. No member has 0, so Enum.IsDefined returns
        ''' False for 0.
        ''' </summary>
        eIdranti = 1
        eLiquidoCombustibile = 2
        eScarichiInterniUsate = 3
        eGasCombustibile = 4
        eScarichiInterniMeteoriche = 5
        ePannelliRadianti = 6
        eImpRiscaldamento = 7
        eImpIdricoSanitario = 8
        eScarichiEsterniUsate = 9
        eScarichiEsterniMeteoriche = 10
        eAltriUsi = 11
        eGasNonCombustibile = 12

    End Enum

    Public Enum eArcStrutTg

        ''' <summary>
        ''' IDMARCA -1 puts CODE at 0, and SCHEDA ends the list at 8.
        ''' </summary>
        arcStrutTgIDMARCA = -1
        arcStrutTgCODE
        arcStrutTgNOMEMARCA
        arcStrutTgDESCRIZ
        arcStrutTgTIPO
        arcStrutTgDATAAGG
        arcStrutTgIMGPATH
        arcStrutTgCATEGO
        arcStrutTgSUBCATEGO
        arcStrutTgSCHEDA

    End Enum

    Public Enum eArcStrutTi

        ''' <summary>
        ''' Continuous from CODE 0 to APPLICAZIONE 32, with no pinned values.
        ''' </summary>
        arcStrutTiCODE = 0
        arcStrutTiPAGE
        arcStrutTiDESCR
        arcStrutTiUPOT
        arcStrutTiSPESS
        arcStrutTiMASSASUP
        arcStrutTiPERMEANZA
        arcStrutTiPOTFONOISOL
        arcStrutTiC
        arcStrutTiCTR
        arcStrutTiISOLCALP
        arcStrutTiCI
        arcStrutTiPROVDATI
        arcStrutTiNOTE
        arcStrutTiCERTIF
        arcStrutTiIMGPATH
        arcStrutTiFUORIPRODUZ
        arcStrutTiNORME
        arcStrutTiUPOTSOFF
        arcStrutTiUPOTPAV
        arcStrutTiTIPO
        arcStrutTiCON_STRATI
        arcStrutTiRW_UNICO
        arcStrutTiLW_UNICO
        arcStrutTiSCHEDA
        arcStrutTiCOSTO
        arcStrutTiSERIE
        arcStrutTiMODELLO
        ''' <summary>
        ''' Obsolete makes the compiler warn wherever these two members are used. They still hold 28
        ''' and 29, so EDITPOTFONOISOL 30, EDITISOLCALP 31 and APPLICAZIONE 32 keep their numbers;
        ''' deleting them would shift those three down by two.
        ''' </summary>
        <Obsolete("arcStrutTiAPPLICAZVERT non più usato, lasciato x compatibilità, usare arcStrutTiAPPLICAZIONE")> arcStrutTiAPPLICAZVERT
        <Obsolete("arcStrutTiAPPLICAZORIZ non più usato, lasciato x compatibilità, usare arcStrutTiAPPLICAZIONE")> arcStrutTiAPPLICAZORIZ
        arcStrutTiEDITPOTFONOISOL
        arcStrutTiEDITISOLCALP
        arcStrutTiAPPLICAZIONE

    End Enum

    Public Enum eArcStrutTs

        ''' <summary>
        ''' COUNTER -1 puts CODE at 0, and the continuous run ends at HBUGNA 23.
        ''' </summary>
        arcStrutTsCOUNTER = -1
        arcStrutTsCODE
        arcStrutTsSTRATO
        arcStrutTsCODMATR
        arcStrutTsDESCR
        arcStrutTsSPESS
        arcStrutTsCONDUTT
        arcStrutTsMAGGIORAZ
        arcStrutTsPERMEANZ50
        arcStrutTsPERMEANZ95
        arcStrutTsCAPACTERM
        arcStrutTsMASSAVOL
        arcStrutTsMASSASUP
        arcStrutTsRESISTENZA
        arcStrutTsTRASMITTANZA
        arcStrutTsSPESSORESTD
        arcStrutTsTIPODIS
        arcStrutTsIMGPATH
        arcStrutTsPASSOMIN
        arcStrutTsPASSOMAX
        arcStrutTsPASSOSTEP
        arcStrutTsCODPANNELLO
        arcStrutTsCODFAMIGLIA
        arcStrutTsNORMARIF
        arcStrutTsHBUGNA
        ''' <summary>
        ''' CODMATR_NEW is pinned at 99, far past the others, so 24 to 98 are unnamed and a member
        ''' added after it would be 100.
        ''' </summary>
        arcStrutTsCODMATR_NEW = 99

    End Enum

    Public Enum eArcStrutTf

        ''' <summary>
        ''' CODE 0, PAGE 1 and TIPOCALC 2, then the sixteen numbered members from 0100 to 3150 take
        ''' 3 to 18.
        ''' </summary>
        arcStrutTfCODE = 0
        arcStrutTfPAGE
        arcStrutTfTIPOCALC
        arcStrutTf0100
        arcStrutTf0125
        arcStrutTf0160
        arcStrutTf0200
        arcStrutTf0250
        arcStrutTf0315
        arcStrutTf0400
        arcStrutTf0500
        arcStrutTf0630
        arcStrutTf0800
        arcStrutTf1000
        arcStrutTf1250
        arcStrutTf1600
        arcStrutTf2000
        arcStrutTf2500
        arcStrutTf3150

    End Enum

    Public Enum eArcRiduttTg

        ''' <summary>
        ''' IDMARCA -1 and CODE 0 through IMPIEGO 8, then SCHEMA01 to SCHEMA03 at 9 to 11.
        ''' </summary>
        arcRiduttTgIDMARCA = -1
        arcRiduttTgCODE
        arcRiduttTgNOMEMARCA
        arcRiduttTgSERIE
        arcRiduttTgFLUIDI
        arcRiduttTgDATAAGG
        arcRiduttTgIMGPATH
        arcRiduttTgTIPOLOGIA
        arcRiduttTgSCHEDA
        arcRiduttTgIMPIEGO

        arcRiduttTgSCHEMA01
        arcRiduttTgSCHEMA02
        arcRiduttTgSCHEMA03

    End Enum

    Public Enum eArcRiduttTi

        ''' <summary>
        ''' PAGE is 1 here, and the run is continuous to SERIE 21, with SCHEMA members at 22 to 24.
        ''' </summary>
        arcRiduttTiCODE = 0
        arcRiduttTiPAGE
        arcRiduttTiTIPO
        arcRiduttTiMODELLO
        arcRiduttTiDIAMETRO
        arcRiduttTiAREARIF
        arcRiduttTiWLIM
        arcRiduttTiPMAXMONTE
        arcRiduttTiPMINVALLE
        arcRiduttTiPMAXVALLE
        arcRiduttTiTMAXESERC
        arcRiduttTiNOTE
        arcRiduttTiCERTIF
        arcRiduttTiPREZZO
        arcRiduttTiIMGPATH
        arcRiduttTiFUORIPRODUZ
        arcRiduttTiNORME
        arcRiduttTiAMBIENTI
        arcRiduttTiALTROAMB
        arcRiduttTiSCHEDA
        arcRiduttTiCOSTO
        arcRiduttTiSERIE

        arcRiduttTiSCHEMA01
        arcRiduttTiSCHEMA02
        arcRiduttTiSCHEMA03

    End Enum

    Public Enum eArcRiduttTFlug

        ''' <summary>
        ''' Three fields numbered 0 to 2.
        ''' </summary>
        arcRiduttTFlugCODE = 0
        arcRiduttTFlugSIMBOLO
        arcRiduttTFlugDESCRIZIONE

    End Enum

    Public Enum eArcRiduttTlFlu

        ''' <summary>
        ''' Three fields numbered 0 to 2.
        ''' </summary>
        arcRiduttTlFluCODE = 0
        arcRiduttTlFluPAGE
        arcRiduttTlFluFLUIDO

    End Enum

    Public Enum eArcPannTg

        ''' <summary>
        ''' IDMARCA -1 and CODE 0 through IMPIEGO 6.
        ''' </summary>
        arcPannTgIDMARCA = -1
        arcPannTgCODE
        arcPannTgNOMEMARCA
        arcPannTgSERIE
        arcPannTgDATAAGG
        arcPannTgIMGPATH
        arcPannTgSCHEDA
        arcPannTgIMPIEGO

    End Enum

    Public Enum eArcPannTi

        ''' <summary>
        ''' Continuous from CODE 0 to SERIE 23.
        ''' </summary>
        arcPannTiCODE = 0
        arcPannTiMODELLO
        arcPannTiCODISOL
        arcPannTiSPESSORE
        arcPannTiSPESSORESTD
        arcPannTiBUGNE
        arcPannTiHBUGNA
        arcPannTiRBUGNA
        arcPannTiPASSOMIN
        arcPannTiPASSOMAX
        arcPannTiPASSOSTEP
        arcPannTiNOTE
        arcPannTiPREZZO
        arcPannTiIMGPATH
        arcPannTiPAGE
        arcPannTiCERTIF
        arcPannTiFUORIPRODUZ
        arcPannTiNORME
        arcPannTiAMBIENTI
        arcPannTiALTROAMB
        arcPannTiTUBAZIONI
        arcPannTiSCHEDA
        arcPannTiCOSTO
        arcPannTiSERIE

    End Enum

    Public Enum eArcPannTTb

        ''' <summary>
        ''' Four fields numbered 0 to 3.
        ''' </summary>
        arcPannTTbCODTUBO = 0
        arcPannTTbPAGTUBO
        arcPannTTbCODARCH
        arcPannTTbROTOLI

    End Enum

    Public Enum eArcPannTRt

        ''' <summary>
        ''' PAGE is 2 here, after LUNGHEZZA 1.
        ''' </summary>
        arcPannTRtCODE = 0
        arcPannTRtLUNGHEZZA
        arcPannTRtPAGE

    End Enum

    Public Enum eArcPannSoffittoTg

        ''' <summary>
        ''' IDMARCA -1 and CODE 0 through IMPIEGO 7.
        ''' </summary>
        arcPannSoffittoTgIDMARCA = -1
        arcPannSoffittoTgCODE
        arcPannSoffittoTgNOMEMARCA
        arcPannSoffittoTgSERIE
        arcPannSoffittoTgDESCRIZIONE
        arcPannSoffittoTgDATAAGG
        arcPannSoffittoTgIMGPATH
        arcPannSoffittoTgSCHEDA
        arcPannSoffittoTgIMPIEGO

    End Enum
    Public Enum eArcPannSoffittoTi

        ''' <summary>
        ''' Continuous from 0 to 43 with no pinned values. The RISC group DELTATMINRISC to RESA2RISC
        ''' takes 17 to 22 and the RAFF group takes 23 to 28, so each RAFF member is its RISC
        ''' counterpart + 6.
        ''' </summary>
        arcPannSoffittoTiCODE = 0
        arcPannSoffittoTiPAGE
        arcPannSoffittoTiMODELLO
        arcPannSoffittoTiNUMCIRCUITI
        arcPannSoffittoTiPORTACQUA
        arcPannSoffittoTiCODISOL
        arcPannSoffittoTiCODMAT
        arcPannSoffittoTiTUBAZIONI
        arcPannSoffittoTiPASSO
        arcPannSoffittoTiLUNGMODULO
        arcPannSoffittoTiLARGMODULO
        arcPannSoffittoTiAREA
        arcPannSoffittoTiLUNGCIRCUITO
        arcPannSoffittoTiPESO
        arcPannSoffittoTiKV
        arcPannSoffittoTiDPKV
        arcPannSoffittoTiPORTKV
        arcPannSoffittoTiDELTATMINRISC
        arcPannSoffittoTiDELTATMAXRISC
        arcPannSoffittoTiDELTAT1RISC
        arcPannSoffittoTiRESA1RISC
        arcPannSoffittoTiDELTAT2RISC
        arcPannSoffittoTiRESA2RISC
        arcPannSoffittoTiDELTATMINRAFF
        arcPannSoffittoTiDELTATMAXRAFF
        arcPannSoffittoTiDELTAT1RAFF
        arcPannSoffittoTiRESA1RAFF
        arcPannSoffittoTiDELTAT2RAFF
        arcPannSoffittoTiRESA2RAFF
        arcPannSoffittoTiNOTE
        arcPannSoffittoTiPREZZO
        arcPannSoffittoTiIMGPATH
        arcPannSoffittoTiCERTIF
        arcPannSoffittoTiFUORIPRODUZ
        arcPannSoffittoTiNORME
        arcPannSoffittoTiAMBIENTI
        arcPannSoffittoTiALTROAMB
        arcPannSoffittoTiSCHEDA
        arcPannSoffittoTiCOSTO
        arcPannSoffittoTiEDITDELTATRISC
        arcPannSoffittoTiEDITDELTATRAFF
        arcPannSoffittoTiCONTACQUAMODULO
        arcPannSoffittoTiDESCISOL
        arcPannSoffittoTiDESCMAT

    End Enum


    Public Enum eArcPannSoffittoTTb

        ''' <summary>
        ''' Three fields numbered 0 to 2, with the same first three names as eArcPannTTb and no
        ''' ROTOLI.
        ''' </summary>
        arcPannSoffittoTTbCODTUBO = 0
        arcPannSoffittoTTbPAGTUBO
        arcPannSoffittoTTbCODARCH

    End Enum

    Public Enum eArcMatTg

        ''' <summary>
        ''' Two members below zero, IDFAMIGLIA -2 and IDMARCA -1, then CODE 0 through IMPIEGO 9.
        ''' </summary>
        arcMatTgIDFAMIGLIA = -2
        arcMatTgIDMARCA
        arcMatTgCODE
        arcMatTgNOMEMARCA
        arcMatTgFAMIGLIA
        arcMatTgDESCRIZ
        arcMatTgNORMAUNI
        arcMatTgTIPODIS
        arcMatTgDATAAGG
        arcMatTgIMGPATH
        arcMatTgSCHEDA
        arcMatTgIMPIEGO

    End Enum

    Public Enum eArcMatTi

        arcMatTiCODE = 0
        arcMatTiPAGE
        arcMatTiDESCR
        arcMatTiCONDUTT
        arcMatTiMAGGIORAZ
        arcMatTiPERMEANZ50
        arcMatTiPERMEANZ95
        arcMatTiCAPACTERM
        arcMatTiMASSAVOL
        arcMatTiMASSASUP
        arcMatTiRESISTENZA
        arcMatTiTRASMITTANZA
        arcMatTiSPESSORESTD
        arcMatTiCODICEUNI
        arcMatTiTIPOBLOCCO
        arcMatTiPERCFORATURA
        arcMatTiTIPOFORATURA
        arcMatTiTIPODIS
        arcMatTiIMGPATH
        arcMatTiFUORIPRODUZ
        arcMatTiNORME
        arcMatTiNOTE
        ''' <summary>
        ''' SCHEDA is pinned at 23 after NOTE 21, so 22 is unnamed. IMPIEGO ends the list at 27.
        ''' </summary>
        arcMatTiSCHEDA = 23
        arcMatTiCOSTO
        arcMatTiSERIE
        arcMatTiMODELLO
        arcMatTiIMPIEGO

    End Enum

    Public Enum eArcMatTImg

        ''' <summary>
        ''' Seven fields numbered 0 to 6.
        ''' </summary>
        arcMatTImgCODE = 0
        arcMatTImgCLASS
        arcMatTImgDESCR
        arcMatTImgIMGPATH
        arcMatTImgDRAWMODE
        arcMatTImgDESCR01
        arcMatTImgDESCR02

    End Enum

    Public Enum eArcMatTf

        ''' <summary>
        ''' Five fields numbered 0 to 4.
        ''' </summary>
        arcMatTfCODE = 0
        arcMatTfDESCR
        arcMatTfUSO
        arcMatTfTIPODIS
        arcMatTfISDEFAULT

    End Enum

    Public Enum eArcMatTPref

        ''' <summary>
        ''' Two fields, 0 and 1.
        ''' </summary>
        arcMatTPrefCodice = 0
        arcMatTPrefFamiglia

    End Enum

    Public Enum eArcSprinkTg

        ''' <summary>
        ''' IDMARCA -1 and CODE 0 through TIPOLOGIA 7.
        ''' </summary>
        arcSprinkTgIDMARCA = -1
        arcSprinkTgCODE
        arcSprinkTgNOMEMARCA
        arcSprinkTgSERIE
        arcSprinkTgDATAAGG
        arcSprinkTgIMGPATH
        arcSprinkTgSCHEDA
        arcSprinkTgIMPIEGO
        arcSprinkTgTIPOLOGIA

    End Enum

    Public Enum eArcSprinkTi

        ''' <summary>
        ''' Continuous from CODE 0 to TEMPINTERVENTO 26.
        ''' </summary>
        arcSprinkTiCODE = 0
        arcSprinkTiPAGE
        arcSprinkTiMODELLO
        arcSprinkTiTIPOAPP
        arcSprinkTiPOSIZIONE
        arcSprinkTiDNORIF
        arcSprinkTiDNFILETT
        arcSprinkTiFATTK
        arcSprinkTiPORTNOM
        arcSprinkTiPRESSNOM
        arcSprinkTiPRESSMIN
        arcSprinkTiPRESSMAX
        arcSprinkTiNOTE
        arcSprinkTiPREZZO
        arcSprinkTiIMGPATH
        arcSprinkTiCERTIF
        arcSprinkTiFUORIPRODUZ
        arcSprinkTiNORME
        arcSprinkTiAMBIENTI
        arcSprinkTiALTROAMB
        arcSprinkTiSTRTIPOAPP
        arcSprinkTiSTRPOSIZIONE
        arcSprinkTiSCHEDA
        arcSprinkTiCOSTO
        arcSprinkTiSERIE
        arcSprinkTiDESCRIZIONE
        arcSprinkTiTEMPINTERVENTO

    End Enum

    Public Enum eArcIdrantiTg

        ''' <summary>
        ''' IDMARCA -1 and CODE 0 through IMPIEGO 8.
        ''' </summary>
        arcIdrantiTgIDMARCA = -1
        arcIdrantiTgCODE
        arcIdrantiTgNOMEMARCA
        arcIdrantiTgSERIE
        arcIdrantiTgTIPOAPP
        arcIdrantiTgDATAAGG
        arcIdrantiTgIMGPATH
        arcIdrantiTgSTRTIPOAPP
        arcIdrantiTgSCHEDA
        arcIdrantiTgIMPIEGO

    End Enum

    Public Enum eArcIdrantiTi

        ''' <summary>
        ''' Continuous from CODE 0 to DNLANCIA 29.
        ''' </summary>
        arcIdrantiTiCODE = 0
        arcIdrantiTiPAGE
        arcIdrantiTiMODELLO
        arcIdrantiTiPORTNOM
        arcIdrantiTiLUNGHMANIC
        arcIdrantiTiDIAMMANIC
        arcIdrantiTiPRESSMANIC
        arcIdrantiTiDIAMBOCC
        arcIdrantiTiPRESSBOCC
        arcIdrantiTiPRESSATTACCO
        arcIdrantiTiDN
        arcIdrantiTiNUMATTACCIDR
        arcIdrantiTiNUMATTACCPOM
        arcIdrantiTiNOTE
        arcIdrantiTiPREZZO
        arcIdrantiTiIMGPATH
        arcIdrantiTiCERTIF
        arcIdrantiTiFUORIPRODUZ
        arcIdrantiTiNORME
        arcIdrantiTiAMBIENTI
        arcIdrantiTiALTROAMB
        arcIdrantiTiFATTK
        arcIdrantiTiSCHEDA
        arcIdrantiTiCOSTO
        arcIdrantiTiSERIE
        arcIdrantiTiDESCRIZIONE
        arcIdrantiTiKVIDRANTE
        arcIdrantiTiKVMANIC
        arcIdrantiTiKLANCIA
        arcIdrantiTiDNLANCIA

    End Enum

    Public Enum eArcBocchetteTg

        ''' <summary>
        ''' IDMARCA -1 and CODE 0, with SCHEMA01 to SCHEMA03 at 8 to 10.
        ''' </summary>
        arcBocchetteTgIDMARCA = -1
        arcBocchetteTgCODE
        arcBocchetteTgNOMEMARCA
        arcBocchetteTgMODELLO
        arcBocchetteTgATTACCO
        arcBocchetteTgDATAAGG
        arcBocchetteTgIMGPATH
        arcBocchetteTgSCHEDA
        arcBocchetteTgIMPIEGO
        arcBocchetteTgSCHEMA01
        arcBocchetteTgSCHEMA02
        arcBocchetteTgSCHEMA03

    End Enum

    Public Enum eArcBocchetteTi

        ''' <summary>
        ''' Continuous from 0, with SCHEMA01 to SCHEMA03 at 18 to 20.
        ''' </summary>
        arcBocchetteTiCODE = 0
        arcBocchetteTiPAGE
        arcBocchetteTiDESC
        arcBocchetteTiDIAM
        arcBocchetteTiLATO1
        arcBocchetteTiLATO2
        arcBocchetteTiPORTNOM
        arcBocchetteTiDPNOM
        arcBocchetteTiNOTE
        arcBocchetteTiPREZZO
        arcBocchetteTiIMGPATH
        arcBocchetteTiCERTIF
        arcBocchetteTiFUORIPRODUZ
        arcBocchetteTiNORME
        arcBocchetteTiAMBIENTI
        arcBocchetteTiALTROAMB
        arcBocchetteTiSCHEDA
        arcBocchetteTiCOSTO
        arcBocchetteTiSCHEMA01
        arcBocchetteTiSCHEMA02
        arcBocchetteTiSCHEMA03

    End Enum

    Public Enum eArcAnagrafTg

        ''' <summary>
        ''' No member below zero here; CODE 0 through ULTERIORIABILITAZIONI 25.
        ''' </summary>
        arcAnagrafTgCODE = 0
        arcAnagrafTgNOMEDITTA
        arcAnagrafTgTIPODITTA
        arcAnagrafTgINDIRIZZO
        arcAnagrafTgNUMCIVICO
        arcAnagrafTgCAP
        arcAnagrafTgCOMUNE
        arcAnagrafTgPROVINCIA
        arcAnagrafTgTEL
        arcAnagrafTgFAX
        arcAnagrafTgEMAIL
        arcAnagrafTgPEC
        arcAnagrafTgSITOWEB
        arcAnagrafTgPARTIVA
        arcAnagrafTgLUOGOISCRREGIMPR
        arcAnagrafTgNUMISCRREGIMPR
        arcAnagrafTgSETTORE
        arcAnagrafTgNOTE
        arcAnagrafTgDATAAGG
        arcAnagrafTgIMGPATH
        arcAnagrafTgTIPODITTAALTRO
        arcAnagrafTgLUOGOISCRALBOARTIG
        arcAnagrafTgNUMISCRALBOARTIG
        arcAnagrafTgABILIMPIANTILETTERE
        arcAnagrafTgNORMAUNICERTIFQUALITA
        arcAnagrafTgULTERIORIABILITAZIONI
    End Enum

    Public Enum eArcAnagrafTi

        ''' <summary>
        ''' Continuous from CODE 0 to ACUSTICAISCRIZIONE 27.
        ''' </summary>
        arcAnagrafTiCODE = 0
        arcAnagrafTiPAGE
        arcAnagrafTiCOGNOME
        arcAnagrafTiNOME
        arcAnagrafTiTITOLO
        arcAnagrafTiORDINEALBO
        arcAnagrafTiPROVALBO
        arcAnagrafTiNUMALBO
        arcAnagrafTiINDIRIZZO
        arcAnagrafTiNUMCIVICO
        arcAnagrafTiCAP
        arcAnagrafTiCOMUNE
        arcAnagrafTiPROVINCIA
        arcAnagrafTiTEL
        arcAnagrafTiFAX
        arcAnagrafTiEMAIL
        arcAnagrafTiPEC
        arcAnagrafTiQUALIF
        arcAnagrafTiSETTORE
        arcAnagrafTiNUMISCRL818
        arcAnagrafTiNOTE
        arcAnagrafTiTIPOALBO
        arcAnagrafTiCODICEFISCALE
        arcAnagrafTiTELEFONOCELL
        arcAnagrafTiLUOGONASCITA
        arcAnagrafTiDATANASCITA
        arcAnagrafTiACUSTICAREGIONE
        arcAnagrafTiACUSTICAISCRIZIONE

    End Enum

    Public Enum eArcCompAntincTg

        ''' <summary>
        ''' IDMARCA -1 and CODE 0 through IMPIEGO 7.
        ''' </summary>
        arcCompAntincTgIDMARCA = -1
        arcCompAntincTgCODE
        arcCompAntincTgNOMEMARCA
        arcCompAntincTgDESCRIZIONE
        arcCompAntincTgANNOPROD
        arcCompAntincTgDATAAGG
        arcCompAntincTgIMGPATH
        arcCompAntincTgSCHEDA
        arcCompAntincTgIMPIEGO

    End Enum

    Public Enum eArcCompAntincTi

        ''' <summary>
        ''' Continuous from CODE 0 to COSTO 17.
        ''' </summary>
        arcCompAntincTiCODE = 0
        arcCompAntincTiPAGE
        arcCompAntincTiSERIE
        arcCompAntincTiMODELLO
        arcCompAntincTiOMOLOGAZIONE
        arcCompAntincTiNUMCERTIF
        arcCompAntincTiCLASSEREAZ
        arcCompAntincTiCLASSERESIST
        arcCompAntincTiNOTE
        arcCompAntincTiPREZZO
        arcCompAntincTiIMGPATH
        arcCompAntincTiCERTIF
        arcCompAntincTiFUORIPRODUZ
        arcCompAntincTiNORME
        arcCompAntincTiAMBIENTI
        arcCompAntincTiALTROAMB
        arcCompAntincTiSCHEDA
        arcCompAntincTiCOSTO

    End Enum

    Public Enum eArcCamTg

        ''' <summary>
        ''' IDMARCA -1 and CODE 0 through ALTROAMB 23.
        ''' </summary>
        arcCamTgIDMARCA = -1
        arcCamTgCODE
        arcCamTgNOMEMARCA
        arcCamTgSERIE
        arcCamTgMATERIALE
        arcCamTgTIPOFUNZ
        arcCamTgTIPOSEZIONE
        arcCamTgFORMA
        arcCamTgSTRFORMA
        arcCamTgPERCAMSINGOLI
        arcCamTgPERCAMTIPOB
        arcCamTgPERCAMTIPOC
        arcCamTgPERCANALEFUMO
        arcCamTgPERESTERNO
        arcCamTgPERRITUBAZIONE
        arcCamTgPERCAMPRESSIONE
        arcCamTgPRESSIONEMAX
        arcCamTgCERTIF
        arcCamTgNOTE
        arcCamTgDATAAGG
        arcCamTgIMGPATH
        arcCamTgCAPITOLPATH
        arcCamTgNORME
        arcCamTgAMBIENTI
        arcCamTgALTROAMB

    End Enum

    Public Enum eArcCamTi

        ''' <summary>
        ''' Continuous from CODE 0 to FUORIPROD 12.
        ''' </summary>
        arcCamTiCODE = 0
        arcCamTiMISURA1
        arcCamTiMISURA2
        arcCamTiAREA
        arcCamTiPERIMETRO
        arcCamTiRUGOSITA
        arcCamTiRESISTTERM
        arcCamTiSPESSORE
        arcCamTiNOTE
        arcCamTiPREZZO
        arcCamTiIMGPATH
        arcCamTiPAGE
        arcCamTiFUORIPROD

    End Enum

    Public Enum eArcCamTPezzi

        ''' <summary>
        ''' Continuous numbering, with MISURA1 to MISURA10 at 13 to 22.
        ''' </summary>
        arcCamTPezziCODE = 0
        arcCamTPezziPAGE
        arcCamTPezziIDFAM
        arcCamTPezziDESCRTIPOLOGIA
        arcCamTPezziDESCRFAMIGLIA
        arcCamTPezziDESCRIZIONE
        arcCamTPezziACCCANALE
        arcCamTPezziACCCAMINO
        arcCamTPezziCOEFFACC
        arcCamTPezziALTEZZA
        arcCamTPezziMASSA
        arcCamTPezziNOTE
        arcCamTPezziIMGPATH
        arcCamTPezziMISURA1
        arcCamTPezziMISURA2
        arcCamTPezziMISURA3
        arcCamTPezziMISURA4
        arcCamTPezziMISURA5
        arcCamTPezziMISURA6
        arcCamTPezziMISURA7
        arcCamTPezziMISURA8
        arcCamTPezziMISURA9
        arcCamTPezziMISURA10

    End Enum

    Public Enum eArcCamTTipo

        ''' <summary>
        ''' SIMB1DESCR to SIMB10DESCR take 3 to 12, DATO1DESCR to DATO10DESCR take 13 to 22 and
        ''' DATO1UM to DATO10UM take 23 to 32. NOTE ends the list at 34.
        ''' </summary>
        arcCamTTipolIDTIPO = 0
        arcCamTTipolDESCR
        arcCamTTipolPEZZOINLINEA
        arcCamTTipolSIMB1DESCR
        arcCamTTipolSIMB2DESCR
        arcCamTTipolSIMB3DESCR
        arcCamTTipolSIMB4DESCR
        arcCamTTipolSIMB5DESCR
        arcCamTTipolSIMB6DESCR
        arcCamTTipolSIMB7DESCR
        arcCamTTipolSIMB8DESCR
        arcCamTTipolSIMB9DESCR
        arcCamTTipolSIMB10DESCR
        arcCamTTipolDATO1DESCR
        arcCamTTipolDATO2DESCR
        arcCamTTipolDATO3DESCR
        arcCamTTipolDATO4DESCR
        arcCamTTipolDATO5DESCR
        arcCamTTipolDATO6DESCR
        arcCamTTipolDATO7DESCR
        arcCamTTipolDATO8DESCR
        arcCamTTipolDATO9DESCR
        arcCamTTipolDATO10DESCR
        arcCamTTipolDATO1UM
        arcCamTTipolDATO2UM
        arcCamTTipolDATO3UM
        arcCamTTipolDATO4UM
        arcCamTTipolDATO5UM
        arcCamTTipolDATO6UM
        arcCamTTipolDATO7UM
        arcCamTTipolDATO8UM
        arcCamTTipolDATO9UM
        arcCamTTipolDATO10UM
        arcCamTTipolIMGPATH
        arcCamTTipolNOTE

    End Enum

    Public Enum eArcCamTFam

        ''' <summary>
        ''' Four fields numbered 0 to 3.
        ''' </summary>
        arcCamTFamIDFAMIGLIA = 0
        arcCamTFamIDTIPO
        arcCamTFamDESCR
        arcCamTFamDESCRTIPOLOGIA

    End Enum

    Public Enum eArcCompL46Tg

        ''' <summary>
        ''' IDMARCA -1 and CODE 0 through arcCompL46TGSCHEDA 8. VB identifiers ignore case, so TG
        ''' and Tg are the same spelling to the compiler.
        ''' </summary>
        arcCompL46TgIDMARCA = -1
        arcCompL46TgCODE
        arcCompL46TgNOMEMARCA
        arcCompL46TgDESCRIZIONE
        arcCompL46TgTIPOLOGIA
        arcCompL46TgDESCRTIPOLOGIA
        arcCompL46TgDATAAGG
        arcCompL46TgIMGPATH
        arcCompL46TgIMPIEGO
        arcCompL46TGSCHEDA

    End Enum

    Public Enum eArcCompL46Ti

        arcCompL46TiCODE = 0
        arcCompL46TiPAGE
        arcCompL46TiMODELLO
        arcCompL46TiMISURA
        arcCompL46TiDESCRIZIONE
        ''' <summary>
        ''' NOTE = 5 repeats the value that would follow DESCRIZIONE 4, so there is no gap. SERIE
        ''' ends the list at 15.
        ''' </summary>
        arcCompL46TiNOTE = 5
        arcCompL46TiCERTIF
        arcCompL46TiNORME
        arcCompL46TiAMBIENTI
        arcCompL46TiALTROAMB
        arcCompL46TiPREZZO

        arcCompL46TiIMGPATH
        arcCompL46TiFUORIPRODUZ
        arcCompL46TiSCHEDA
        arcCompL46TiCOSTO
        arcCompL46TiSERIE
    End Enum

    Public Enum eArcCompL46TTipi

        ''' <summary>
        ''' Four fields numbered 0 to 3.
        ''' </summary>
        arcCompL46TTipiID = 0
        arcCompL46TTipiIDTIPO
        arcCompL46TTipiDESCR
        arcCompL46TTipiBLOCCATO

    End Enum

    Public Enum eArcPompeCaloreTg

        ''' <summary>
        ''' IDMARCA -1 and CODE 0 through COMBUSTMAIN 14, then SCHEMA01 to SCHEMA03 at 15 to 17.
        ''' </summary>
        arcPompeCaloreTgIDMARCA = -1
        arcPompeCaloreTgCODE
        arcPompeCaloreTgNOMEMARCA
        arcPompeCaloreTgSERIE
        arcPompeCaloreTgSERVIZIO
        arcPompeCaloreTgTIPOPOMPA
        arcPompeCaloreTgMODOFUNZ
        arcPompeCaloreTgCOMBUSTIBILE
        arcPompeCaloreTgTIPOSORGFREDDA
        arcPompeCaloreTgTIPOSORGCALDA
        arcPompeCaloreTgDATAAGG
        arcPompeCaloreTgIMGPATH
        arcPompeCaloreTgSCHEDA
        arcPompeCaloreTgIMPIEGO
        arcPompeCaloreTgNOTECOMBUSTIB
        arcPompeCaloreTgCOMBUSTMAIN

        arcPompeCaloreTgSCHEMA01
        arcPompeCaloreTgSCHEMA02
        arcPompeCaloreTgSCHEMA03

    End Enum

    Public Enum eArcPompeCaloreTi

        ''' <summary>
        ''' Continuous from 0 to 97 with no pinned values, so any insertion renumbers everything
        ''' after it.
        ''' </summary>
        arcPompeCaloreTiCODE = 0
        arcPompeCaloreTiPAGE
        arcPompeCaloreTiMODELLO
        arcPompeCaloreTiTEMPCUTOFFMINFREDDA
        arcPompeCaloreTiTEMPCUTOFFMAXFREDDA
        arcPompeCaloreTiTEMPCUTOFFMINCALDA
        arcPompeCaloreTiTEMPCUTOFFMAXCALDA
        arcPompeCaloreTiCOP
        arcPompeCaloreTiGUE
        arcPompeCaloreTiPU
        arcPompeCaloreTiEER
        arcPompeCaloreTiPOTFRIG
        arcPompeCaloreTiPOTELETTRAUXRISC
        arcPompeCaloreTiPOTELETTRAUXRAFFR
        arcPompeCaloreTiFMIN
        arcPompeCaloreTiCDELETTR
        arcPompeCaloreTiCCELETTR
        arcPompeCaloreTiCDNONELETTR
        arcPompeCaloreTiNOTE
        arcPompeCaloreTiPREZZO
        arcPompeCaloreTiIMGPATH
        arcPompeCaloreTiCERTIF
        arcPompeCaloreTiFUORIPRODUZ
        arcPompeCaloreTiNORME
        arcPompeCaloreTiAMBIENTI
        arcPompeCaloreTiALTROAMB
        arcPompeCaloreTiSCHEDA
        arcPompeCaloreTiCOSTO
        arcPompeCaloreTiEDITFATTCORR
        ''' <summary>
        ''' FATTCORR01 to FATTCORR10 take 29 to 38, so FATTCORRn equals FATTCORR01 + n - 1 only for
        ''' n from 1 to 10.
        ''' </summary>
        arcPompeCaloreTiFATTCORR01
        arcPompeCaloreTiFATTCORR02
        arcPompeCaloreTiFATTCORR03
        arcPompeCaloreTiFATTCORR04
        arcPompeCaloreTiFATTCORR05
        arcPompeCaloreTiFATTCORR06
        arcPompeCaloreTiFATTCORR07
        arcPompeCaloreTiFATTCORR08
        arcPompeCaloreTiFATTCORR09
        arcPompeCaloreTiFATTCORR10
        arcPompeCaloreTiEDITALLFATTCORR
        arcPompeCaloreTiFATTCRMIN
        arcPompeCaloreTiEDITFATTCRMIN
        ''' <summary>
        ''' EER100 to EER1 take 42 to 51, and the EDIT members for 20 down to 1 take 52 to 57.
        ''' </summary>
        arcPompeCaloreTiEER100
        arcPompeCaloreTiEER75
        arcPompeCaloreTiEER50
        arcPompeCaloreTiEER25
        arcPompeCaloreTiEER20
        arcPompeCaloreTiEER15
        arcPompeCaloreTiEER10
        arcPompeCaloreTiEER5
        arcPompeCaloreTiEER2
        arcPompeCaloreTiEER1
        arcPompeCaloreTiEDITEER20
        arcPompeCaloreTiEDITEER15
        arcPompeCaloreTiEDITEER10
        arcPompeCaloreTiEDITEER5
        arcPompeCaloreTiEDITEER2
        arcPompeCaloreTiEDITEER1
        arcPompeCaloreTiMETODOCALCOLO
        arcPompeCaloreTiTEMPSORGFREDDA
        arcPompeCaloreTiTEMPSORGCALDA
        arcPompeCaloreTiSCOP_AV
        arcPompeCaloreTiSCOP_WARM
        arcPompeCaloreTiSCOP_COLD
        arcPompeCaloreTiSEER
        arcPompeCaloreTiCODPOMPA
        arcPompeCaloreTiKV
        arcPompeCaloreTiDPKV
        arcPompeCaloreTiPORTKV
        arcPompeCaloreTiTEMPGENERATORE
        ''' <summary>
        ''' FATTCORR00 is 70 because it follows TEMPGENERATORE 69, not FATTCORR01.
        ''' </summary>
        arcPompeCaloreTiFATTCORR00
        arcPompeCaloreTiEDITPDES
        arcPompeCaloreTiPDES
        ''' <summary>
        ''' Groups of four, A to D: DC at 73 to 76, COP at 77 to 80, COPP at 81 to 84, CR at 86 to
        ''' 89 and FCOP at 90 to 93. EDITCRFCOP at 85 sits between COPP and CR.
        ''' </summary>
        arcPompeCaloreTiDC_A
        arcPompeCaloreTiDC_B
        arcPompeCaloreTiDC_C
        arcPompeCaloreTiDC_D
        arcPompeCaloreTiCOP_A
        arcPompeCaloreTiCOP_B
        arcPompeCaloreTiCOP_C
        arcPompeCaloreTiCOP_D
        arcPompeCaloreTiCOPP_A
        arcPompeCaloreTiCOPP_B
        arcPompeCaloreTiCOPP_C
        arcPompeCaloreTiCOPP_D
        arcPompeCaloreTiEDITCRFCOP
        arcPompeCaloreTiCR_A
        arcPompeCaloreTiCR_B
        arcPompeCaloreTiCR_C
        arcPompeCaloreTiCR_D
        arcPompeCaloreTiFCOP_A
        arcPompeCaloreTiFCOP_B
        arcPompeCaloreTiFCOP_C
        arcPompeCaloreTiFCOP_D
        arcPompeCaloreTiTIPOCALCOLOCOEFFCORR

        arcPompeCaloreTiSCHEMA01
        arcPompeCaloreTiSCHEMA02
        arcPompeCaloreTiSCHEMA03

    End Enum

    Public Enum eArcPompeCaloreTCondRif

        ''' <summary>
        ''' The first member has no initializer and so is 0; six fields numbered 0 to 5.
        ''' </summary>
        arcPompeCaloreTCondRifCODE
        arcPompeCaloreTCondRifPAGE
        arcPompeCaloreTCondRifPU
        arcPompeCaloreTCondRifCOP_GUE
        arcPompeCaloreTCondRifTSORGFREDDA
        arcPompeCaloreTCondRifTSORGCALDA

    End Enum


    Public Enum eArcPannFotTi

        ''' <summary>
        ''' Continuous from CODE 0; BASE and ALTEZZA are 14 and 15, DESCRIZIONE is 19 and the SCHEMA
        ''' members are 20 to 22.
        ''' </summary>
        arcPannFotTiCODE = 0
        arcPannFotTiPAGE
        arcPannFotTiMODELLO
        arcPannFotTiPOTNOM
        arcPannFotTiSUPUTILE
        arcPannFotTiSUPLORDA
        arcPannFotTiNOTE
        arcPannFotTiPREZZO
        arcPannFotTiIMGPATH
        arcPannFotTiCERTIF
        arcPannFotTiFUORIPRODUZ
        arcPannFotTiNORME
        arcPannFotTiAMBIENTI
        arcPannFotTiALTROAMB

        'nuovi su tabella per calcolosempl (solo db generale)
        arcPannFotTiBASE
        arcPannFotTiALTEZZA
        arcPannFotTiSCHEDA
        arcPannFotTiCOSTO

        'tipi per chiave di ricerca su DITE
        arcPannFotTiSERIE
        arcPannFotTiDESCRIZIONE

        arcPannFotTiSCHEMA01
        arcPannFotTiSCHEMA02
        arcPannFotTiSCHEMA03
    End Enum


    Public Enum eArcPannFotTg
        ''' <summary>
        ''' IDMARCA -1 and CODE 0; SCHEDA is 8 and the SCHEMA members are 9 to 11.
        ''' </summary>
        arcPannFotTgIDMARCA = -1
        arcPannFotTgCODE
        arcPannFotTgNOMEMARCA
        arcPannFotTgSERIE
        arcPannFotTgDESCRIZIONE
        arcPannFotTgTIPOAPP
        arcPannFotTgDATAAGG
        arcPannFotTgIMGPATH
        arcPannFotTgIMPIEGO

        arcPannFotTgSCHEDA

        'Aggiunti per tabella temporanea calcolosempl (solo db generale)
        arcPannFotTgSCHEMA01
        arcPannFotTgSCHEMA02
        arcPannFotTgSCHEMA03

    End Enum

    Public Enum eArcPannSolTg

        'PRESENTI SU PANNELLI SOLARI
        arcPannSolTgIDMARCA = -1
        ''' <summary>
        ''' CODE is 0 after IDMARCA -1; IMPIEGO is 8 and the SCHEMA members are 9 to 11.
        ''' </summary>
        arcPannSolTgCODE
        arcPannSolTgNOMEMARCA
        arcPannSolTgSERIE
        arcPannSolTgDESCRIZIONE
        arcPannSolTgTIPOAPP
        arcPannSolTgDATAAGG
        arcPannSolTgIMGPATH
        arcPannSolTgSCHEDA
        arcPannSolTgIMPIEGO

        'Aggiunti per tabella temporanea calcolosempl (solo db generale)
        arcPannSolTgSCHEMA01
        arcPannSolTgSCHEMA02
        arcPannSolTgSCHEMA03
    End Enum

    Public Enum eArcPannSolTi

        'CAMPI PANNELLI SOLARI
        arcPannSolTiCODE = 0
        arcPannSolTiPAGE
        arcPannSolTiMODELLO
        arcPannSolTiSUPUTILE
        arcPannSolTiSUPLORDA
        arcPannSolTiETACOLL
        arcPannSolTiCOEFFA1
        arcPannSolTiCOEFFA2
        arcPannSolTiFATTIAM
        arcPannSolTiVOLACCUMULO
        arcPannSolTiPERDACCUMULO
        arcPannSolTiNOTE
        arcPannSolTiPREZZO
        arcPannSolTiIMGPATH
        arcPannSolTiCERTIF
        arcPannSolTiFUORIPRODUZ
        arcPannSolTiNORME
        arcPannSolTiAMBIENTI
        arcPannSolTiALTROAMB
        arcPannSolTiBASE
        arcPannSolTiALTEZZA
        'aggiunti x calcolo semplificato
        arcPannSolTiSCHEDA
        ''' <summary>
        ''' This member is 22. VB ignores case, so the lower-case ti is the same prefix as
        ''' elsewhere. SERIE and DESCRIZIONE follow at 23 and 24, and the SCHEMA members at 25 to
        ''' 27.
        ''' </summary>
        arcPannSoltiCOSTO

        'CHIAVE ALTERNATIVA
        arcPannSolTiSERIE
        arcPannSolTiDESCRIZIONE

        'Aggiunti per tabella temporanea calcolosempl (solo db generale)
        arcPannSolTiSCHEMA01
        arcPannSolTiSCHEMA02
        arcPannSolTiSCHEMA03
    End Enum


    Public Enum eArcFinestreTg
        ''' <summary>
        ''' IDMARCA -1 and CODE 0 through IMPIEGO 6.
        ''' </summary>
        arcFinestreTgIDMARCA = -1
        arcFinestreTgCODE
        arcFinestreTgNOMEMARCA
        arcFinestreTgDESCRIZIONE
        arcFinestreTgDATAAGG
        arcFinestreTgIMGPATH
        arcFinestreTgSCHEDA
        arcFinestreTgIMPIEGO
    End Enum

    Public Enum eArcFinestreTi
        ''' <summary>
        ''' The first member has no initializer and so is 0; the run is continuous to HFINESTRA 77.
        ''' </summary>
        arcFinestreTiCODE
        arcFinestreTiPAGE
        arcFinestreTiDESCRIZIONE
        arcFinestreTiTIPOLOGIA
        arcFinestreTiLARGHEZZA
        arcFinestreTiHTOTALE
        arcFinestreTiAREATOT
        arcFinestreTiAREAVETRO
        arcFinestreTiUW
        arcFinestreTiUG
        arcFinestreTiCLASSEPERM
        arcFinestreTiPOTFONOISOL
        arcFinestreTiRW_UNICO
        arcFinestreTiC
        arcFinestreTiCTR
        arcFinestreTiPROVDATI
        arcFinestreTiNOTE
        arcFinestreTiPREZZO
        arcFinestreTiIMGPATH
        arcFinestreTiCERTIF
        arcFinestreTiFUORIPRODUZ
        arcFinestreTiNORME
        arcFinestreTiAMBIENTI
        arcFinestreTiALTROAMB
        arcFinestreTiSCHEDA
        arcFinestreTiCOSTO
        arcFinestreTiCALCOLOSEMPL
        arcFinestreTiAREAVETROINT
        arcFinestreTiPERIMVETROINT
        ''' <summary>
        ''' SPESSTELAIOINT_A to _G take 29 to 35 and their EST counterparts 40 to 46. The interior
        ''' block AREAVETROINT 27 to NUMDIVVERTTELAIOINT 37 and the exterior block 38 to 48 have
        ''' eleven members each, so each EST member is its INT counterpart + 11.
        ''' </summary>
        arcFinestreTiSPESSTELAIOINT_A
        arcFinestreTiSPESSTELAIOINT_B
        arcFinestreTiSPESSTELAIOINT_C
        arcFinestreTiSPESSTELAIOINT_D
        arcFinestreTiSPESSTELAIOINT_E
        arcFinestreTiSPESSTELAIOINT_F
        arcFinestreTiSPESSTELAIOINT_G
        arcFinestreTiNUMDIVORIZTELAIOINT
        arcFinestreTiNUMDIVVERTTELAIOINT
        arcFinestreTiAREAVETROEST
        arcFinestreTiPERIMVETROEST
        arcFinestreTiSPESSTELAIOEST_A
        arcFinestreTiSPESSTELAIOEST_B
        arcFinestreTiSPESSTELAIOEST_C
        arcFinestreTiSPESSTELAIOEST_D
        arcFinestreTiSPESSTELAIOEST_E
        arcFinestreTiSPESSTELAIOEST_F
        arcFinestreTiSPESSTELAIOEST_G
        arcFinestreTiNUMDIVORIZTELAIOEST
        arcFinestreTiNUMDIVVERTTELAIOEST
        arcFinestreTiSOPRALUCE
        arcFinestreTiHSOPRALUCE
        ''' <summary>
        ''' The glass blocks UFINT 51 to UDISTINT 61 and UFEST 62 to UDISTEST 72 also differ by 11,
        ''' member for member.
        ''' </summary>
        arcFinestreTiUFINT
        arcFinestreTiNUMVETRIINT
        arcFinestreTiSPESSVETRO1INT
        arcFinestreTiSPESSVETRO2INT
        arcFinestreTiSPESSVETRO3INT
        arcFinestreTiLAMBDAVETRO1INT
        arcFinestreTiLAMBDAVETRO2INT
        arcFinestreTiLAMBDAVETRO3INT
        arcFinestreTiRESINTVETRI12INT
        arcFinestreTiRESINTVETRI23INT
        arcFinestreTiUDISTINT
        arcFinestreTiUFEST
        arcFinestreTiNUMVETRIEST
        arcFinestreTiSPESSVETRO1EST
        arcFinestreTiSPESSVETRO2EST
        arcFinestreTiSPESSVETRO3EST
        arcFinestreTiLAMBDAVETRO1EST
        arcFinestreTiLAMBDAVETRO2EST
        arcFinestreTiLAMBDAVETRO3EST
        arcFinestreTiRESINTVETRI12EST
        arcFinestreTiRESINTVETRI23EST
        arcFinestreTiUDISTEST
        arcFinestreTiRESINTTELAI
        arcFinestreTiUGNOTA
        arcFinestreTiUWNOTA
        arcFinestreTiEDITPOTFONOISOL
        arcFinestreTiHFINESTRA
    End Enum

    Public Enum eArcFinestreTf
        arcFinestreTfCODE = 0
        arcFinestreTfPAGE
        ''' <summary>
        ''' Pinned at 3, leaving 2 unnamed, so 0100 to 3150 take 3 to 18. These are the same values
        ''' as in eArcStrutTf, where TIPOCALC fills 2.
        ''' </summary>
        arcFinestreTf0100 = 3
        arcFinestreTf0125
        arcFinestreTf0160
        arcFinestreTf0200
        arcFinestreTf0250
        arcFinestreTf0315
        arcFinestreTf0400
        arcFinestreTf0500
        arcFinestreTf0630
        arcFinestreTf0800
        arcFinestreTf1000
        arcFinestreTf1250
        arcFinestreTf1600
        arcFinestreTf2000
        arcFinestreTf2500
        arcFinestreTf3150
    End Enum

    Public Enum eArcPiccoliElementiTg
        ''' <summary>
        ''' IDMARCA -1 and CODE 0 through IMPIEGO 6.
        ''' </summary>
        arcPiccoliElementiTgIDMARCA = -1
        arcPiccoliElementiTgCODE
        arcPiccoliElementiTgNOMEMARCA
        arcPiccoliElementiTgDESCRIZIONE
        arcPiccoliElementiTgDATAAGG
        arcPiccoliElementiTgIMGPATH
        arcPiccoliElementiTgSCHEDA
        arcPiccoliElementiTgIMPIEGO
    End Enum

    Public Enum eArcPiccoliElementiTi
        ''' <summary>
        ''' The first member has no initializer and so is 0; continuous to COSTO 19.
        ''' </summary>
        arcPiccoliElementiTiCODE
        arcPiccoliElementiTiPAGE
        arcPiccoliElementiTiDESCRIZIONE
        arcPiccoliElementiTiLARGHEZZA
        arcPiccoliElementiTiALTEZZA
        arcPiccoliElementiTiAREA
        arcPiccoliElementiTiEDITDNEW
        arcPiccoliElementiTiDNEW
        arcPiccoliElementiTiDNEW_UNICO
        arcPiccoliElementiTiPROVDATI
        arcPiccoliElementiTiNOTE
        arcPiccoliElementiTiPREZZO
        arcPiccoliElementiTiIMGPATH
        arcPiccoliElementiTiCERTIF
        arcPiccoliElementiTiFUORIPRODUZ
        arcPiccoliElementiTiNORME
        arcPiccoliElementiTiAMBIENTI
        arcPiccoliElementiTiALTROAMB
        arcPiccoliElementiTiSCHEDA
        arcPiccoliElementiTiCOSTO
    End Enum

    Public Enum eArcPiccoliElementiTf
        arcPiccoliElementiTfCODE = 0
        arcPiccoliElementiTfPAGE
        ''' <summary>
        ''' As in eArcFinestreTf, 2 is unnamed and 0100 to 3150 take 3 to 18.
        ''' </summary>
        arcPiccoliElementiTf0100 = 3
        arcPiccoliElementiTf0125
        arcPiccoliElementiTf0160
        arcPiccoliElementiTf0200
        arcPiccoliElementiTf0250
        arcPiccoliElementiTf0315
        arcPiccoliElementiTf0400
        arcPiccoliElementiTf0500
        arcPiccoliElementiTf0630
        arcPiccoliElementiTf0800
        arcPiccoliElementiTf1000
        arcPiccoliElementiTf1250
        arcPiccoliElementiTf1600
        arcPiccoliElementiTf2000
        arcPiccoliElementiTf2500
        arcPiccoliElementiTf3150
    End Enum

    Public Enum eArcRadiatTg
        ''' <summary>
        ''' IDMARCA -1 and CODE 0 through MATERIALE 3.
        ''' </summary>
        arcRadiatTgIDMARCA = -1
        arcRadiatTgCODE
        arcRadiatTgNOMEMARCA
        arcRadiatTgMODELLO
        arcRadiatTgMATERIALE
        ''' <summary>
        ''' DATAAGG is pinned at 10, so 4 to 9 are unnamed. The SCHEMA members are 14 to 16.
        ''' </summary>
        arcRadiatTgDATAAGG = 10
        arcRadiatTgIMGPATH
        arcRadiatTgIMPIEGO
        arcRadiatTgSCHEDA

        'campi per calcolo semplificato
        arcRadiatTgSCHEMA01
        arcRadiatTgSCHEMA02
        arcRadiatTgSCHEMA03

    End Enum

    Public Enum eArcRadiatTi
        ''' <summary>
        ''' The first member has no initializer and so is 0.
        ''' </summary>
        arcRadiatTiCODE
        arcRadiatTiTIPO
        arcRadiatTiALTEZZA
        arcRadiatTiINTERASSE
        arcRadiatTiLARGHEZZA
        arcRadiatTiPROFONDITA
        arcRadiatTiFILETTATURA
        arcRadiatTiQN
        arcRadiatTiESPONENTE
        arcRadiatTiCONTENUTO
        arcRadiatTiMASSA
        ''' <summary>
        ''' NOTE is pinned at 14 after MASSA 10, leaving 11 to 13 unnamed. DESCRIZIONE is 26 and
        ''' SCHEMA01 to SCHEMA03 are 27 to 29.
        ''' </summary>
        arcRadiatTiNOTE = 14
        arcRadiatTiPREZZO
        arcRadiatTiIMGPATH
        arcRadiatTiPAGE
        arcRadiatTiCERTIF
        arcRadiatTiFUORIPRODUZ
        arcRadiatTiNORME
        arcRadiatTiAMBIENTI
        arcRadiatTiALTROAMB
        arcRadiatTiDTPROG
        arcRadiatTiSCHEDA
        arcRadiatTiCOSTO
        arcRadiatTiDESCRIZIONE

        'campi per calcolo semplificato
        arcRadiatTiSCHEMA01
        arcRadiatTiSCHEMA02
        arcRadiatTiSCHEMA03

    End Enum

#End Region

End Module
