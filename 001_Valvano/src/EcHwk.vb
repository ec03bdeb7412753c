Public Module EcHwk
#Region " eKeyStatus "
	''' <summary>
	''' Every value is negative so it cannot clash with the non-negative program mask that ReadKey
	''' returns through this same type.
	''' </summary>
	Public Enum eKeyStatus
		ecKeyNormal = -9
		ecKeyNone = -8
		ecKeyTooManyUser = -7
		ecKeyHwFailure = -6
		ecKeyPrgDisabled = -5
		ecKeyWrongUser = -4
		ecKeyReadErr = -3
		ecKeyReadWrfErr = -2
		ecKeyDisable = -1
	End Enum
#End Region
	Private mobjUserCfg As CfgUser = Nothing

	''' <summary>
	''' Verifica presenza chiave e i programmi abilitati
	''' Lettura delle chiavi per Windows 2000 e XP
	''' </summary>
	''' <param name="rblnNome">true se lettura nome avvenuta</param>
	''' <param name="rstrNome1">Cognome\Ragione sociale</param>
	''' <param name="rstrNome2">Nome</param>
	''' <param name="rstrNome3">Codice utente</param>
	''' <param name="vstrNome4">Password</param>
	''' <param name="vstrNome5">Program ID</param>
	''' <returns>!0\Tipo chiave
	''' 0 - Il programma è abilitato
	''' -1 - Protezione non presente
	''' -2 - Errore scrittura su protezione
	''' -3 - Errore generico lettura protezione
	''' -4 - Utente errato
	''' -5 - Il programma non è abilitato 
	''' -6 - Errore generico
	''' </returns>
	''' <remarks>Creata il 13/03/2000</remarks>
    <Obsolete("Usare quella con il controllo di versione", False)> _
	Public Function Hwk(ByRef rblnNome As Boolean, _
	ByRef rstrNome1 As String, _
	ByRef rstrNome2 As String, _
	ByRef rstrNome3 As String, _
   ByVal vstrNome4 As String, _
	ByVal vstrNome5 As String) As eKeyStatus
		Dim lngRet As Integer
		Dim strPout3 As String
		Dim eRet As eKeyStatus

		'*** inizializza il risultato della funzione
		strPout3 = ""

		'*** setta il risultato nel caso di errore bloccante
		eRet = eKeyStatus.ecKeyReadWrfErr

		'*** legge la Licenza 
		If ReadLic(vstrNome4, rstrNome3, rstrNome1, rstrNome2) >= 0 Then
			'*** se ok legge la appVers
			lngRet = ReadHwk(rstrNome3, vstrNome5, strPout3, "")
			'*** verifica il risultato ************
			eRet = ReadKey(vstrNome5, strPout3, lngRet)
		End If

		Hwk = eRet
	End Function

	''' <summary>
	''' Verifica presenza chiave e i programmi abilitati
	''' Lettura delle chiavi per Windows 2000 e XP
	''' </summary>
	''' <param name="rstrNome1">Cognome\Ragione sociale</param>
	''' <param name="rstrNome2">Nome</param>
	''' <param name="rstrNome3">Codice utente</param>
	''' <param name="vstrNome4">Password</param>
	''' <param name="vstrNome5">Program ID</param>
	''' <param name="raintV">0 - Errore lettura
	''' 1  - Programma abilitato
	''' -1 - Programma non abilitato
	''' </param>
	''' <returns>!0\Tipo chiave
	''' 0 - Il programma è abilitato
	''' -1 - Protezione non presente
	''' -2 - Errore scrittura su protezione
	''' -3 - Errore generico lettura protezione
	''' -4 - Utente errato
	''' -5 - Il programma non è abilitato 
	''' -6 - Errore generico
	''' </returns>
	''' <remarks>Creata il 13/03/2000</remarks>
	Public Function Hwk(ByRef rstrNome1 As String, _
	ByRef rstrNome2 As String, _
	ByRef rstrNome3 As String, _
	ByVal vstrNome4 As String, _
	ByVal vstrNome5 As String, _
	ByRef raintV() As Integer) As Integer

		Dim strVers As String = ""
		Dim lngRet As Integer = -1
		Dim lngProgs As Integer = 0
		Dim bln As Boolean = False

		' This calls the Boolean overload. In trial mode, or with an empty password, it reads the
		' user from the configuration file instead of the key.
		If Hwk(bln, rstrNome1, rstrNome2, rstrNome3, vstrNome4) Then
			'*** se ok legge la appVers
			lngRet = ReadHwk(rstrNome3, vstrNome5, strVers, "")

			If lngRet >= 0 Then
				'*** carica i programmi abilitati e li filtra 
				ReDim raintV(Len(vstrNome5) - 1)

				For i As Integer = 0 To Len(vstrNome5) - 1
					raintV(i) = AppVers(i + 1, strVers)
					If raintV(i) > 0 Then
						' Bit i is set when program i+1 is enabled. For example, with 3 programs
						' where the first and third are enabled, the result is 1 + 4 = 5.
						lngProgs = lngProgs + 2 ^ i
					End If
				Next i
			Else
				' A negative key code is returned as is, and raintV is left unchanged. If the
				' licence read fails, the result is 0, the same value as "no programs enabled".
				lngProgs = lngRet
			End If
		End If

		Hwk = lngProgs
	End Function

	''' <summary>
	''' Verifica presenza chiave e i programmi abilitati
	''' Lettura delle chiavi per Windows 2000 e XP
	''' </summary>
	''' <param name="rstrNome1">Cognome\Ragione sociale</param>
	''' <param name="rstrNome2">Nome</param>
	''' <param name="rstrNome3">Codice utente</param>
	''' <param name="vstrNome4">Password</param>
	''' <param name="vstrNome5">Program ID</param>
	''' <param name="vstrNome6">Codice Prodotto per condizionare il nome chiave</param>
	''' <param name="raintV">0 - Errore lettura
	''' 1  - Programma abilitato
	''' -1 - Programma non abilitato
	''' </param>
	''' <returns>!0\Tipo chiave
	''' 0 - Il programma è abilitato
	''' -1 - Protezione non presente
	''' -2 - Errore scrittura su protezione
	''' -3 - Errore generico lettura protezione
	''' -4 - Utente errato
	''' -5 - Il programma non è abilitato 
	''' -6 - Errore generico
	''' </returns>
	''' <remarks></remarks>
	Public Function Hwk(ByRef rstrNome1 As String, _
	ByRef rstrNome2 As String, _
	ByRef rstrNome3 As String, _
	ByVal vstrNome4 As String, _
	ByVal vstrNome5 As String, _
	ByVal vstrNome6 As String, _
	ByRef raintV() As Integer) As Integer

		Dim strVers As String = ""
		Dim lngRet As Integer = -1
		Dim lngProgs As Integer = 0

		'*** legge la Licenza 
		If ReadLic(vstrNome4, rstrNome3, rstrNome1, rstrNome2) >= 0 Then
			'*** se ok legge la appVers
			If vstrNome6 = "" Then
				lngRet = ReadHwk(rstrNome3, vstrNome5, strVers, "")
			Else
				lngRet = ReadHwkStr(rstrNome3, vstrNome5, strVers, "", False)
			End If

			If lngRet >= 0 Then
				'*** carica i programmi abilitati e li filtra 
				ReDim raintV(Len(vstrNome5) - 1)

				For i As Integer = 0 To Len(vstrNome5) - 1
					raintV(i) = AppVers(i + 1, strVers)
					If raintV(i) > 0 Then
						lngProgs = lngProgs + 2 ^ i
					End If
				Next i
			Else
				lngProgs = lngRet
			End If
		End If

		Hwk = lngProgs
	End Function
	''' <summary>
	''' Verifica presenza chiave e i programmi abilitati
	''' Lettura delle chiavi per Windows 2000 e XP
	''' </summary>
	''' <param name="rstrNome1">Cognome\Ragione sociale</param>
	''' <param name="rstrNome2">Nome</param>
	''' <param name="rstrNome3">Codice utente</param>
	''' <param name="vstrNome4">Password</param>
	''' <returns>
	''' </returns>
	''' <remarks></remarks>
	Public Function Hwk(ByRef rblnNome As Boolean, _
	ByRef rstrNome1 As String, _
	ByRef rstrNome2 As String, _
	ByRef rstrNome3 As String, _
	ByVal vstrNome4 As String) As Boolean

		rblnNome = True
		' rblnNome is always set to True, whatever the outcome.
		If EcSystem.IsTrial OrElse vstrNome4.Length = 0 Then
			'*** legge i dati dell'utente ottenuti dal file di configurazione
			Hwk = (ReadUserCfg(rstrNome3, rstrNome1, rstrNome2) >= 0)
		Else
			Hwk = (ReadLic(vstrNome4, rstrNome3, rstrNome1, rstrNome2) >= 0)
		End If
	End Function


	''' <summary>
	''' Verifica la presenza della
	''' chiave di EC-CERT
	''' </summary>
	''' <returns>true=chiave OK</returns>
	''' <remarks>
	''' </remarks>
	<Obsolete("Usare quella con tipo di chiave EC/STR", False)> _
	Public Function Hwk(ByVal vstrNome As String, ByRef rstrErr As String) As Boolean
		Return ReadHwk(vstrNome, "", "", rstrErr, False) >= 0
	End Function

	<Obsolete("Usare quella con in più le lettere")> _
	Public Function Hwk(ByVal vstrNome As String, ByVal vstrProdotto As String, ByRef rstrErr As String) As Boolean
		If vstrProdotto = "" Then
			Return ReadHwk(vstrNome, "", "", rstrErr, False) >= 0
		Else
			Return ReadHwkStr(vstrNome, "", "", rstrErr, False) >= 0
		End If
	End Function

	''' <summary>
	''' Verifica che la chiave abbia abilitate le 
	''' specifiche lettere
	''' </summary>
	''' <param name="vstrNome"></param>
	''' <param name="vstrProdotto">"" oppure il codice prodotto della chiave</param>
	''' <param name="vstrLetters">Lettere abilitate da controllare</param>
	''' <param name="rstrErr"></param>
	''' <returns>
	''' </returns>
	''' <remarks>08/06/2002</remarks>
	Public Function Hwk(ByVal vstrNome As String, ByVal vstrProdotto As String, ByVal vstrLetters As String, ByRef rstrErr As String) As Boolean
		If vstrProdotto = "" Then
			Return ReadHwk(vstrNome, vstrLetters, "", rstrErr, False) >= 0
		Else
			Return ReadHwkStr(vstrNome, vstrLetters, "", rstrErr, False) >= 0
		End If
	End Function

	''' <summary>
	''' Verifica la presenza della
	''' chiave di EC-CERT
	''' </summary>
	''' <returns>true=chiave OK</returns>
	''' <remarks>
	''' </remarks>
	Public Function Hwk(ByVal vstrOp As Integer, ByVal vstrNome As String) As Boolean
		Dim out1 As String = ""
		Dim out2 As String = ""
		Dim out3 As String = ""
		Dim out4 As String = ""
		Return Hwk(vstrOp, vstrNome, "", "", "", out1, out2, out3, out4, True) >= 0
	End Function

	''' <summary>
	''' Verifica la presenza della
	''' chiave di EC-CERT
	''' </summary>
	''' <returns>true=chiave OK</returns>
	''' <remarks>
	''' </remarks>
	Public Sub Hwk()
		Dim out1 As String = ""
		Dim out2 As String = ""
		Dim out3 As String = ""
		Dim out4 As String = ""

		Hwk(1, "", "", "", "", out1, out2, out3, out4, True)
	End Sub

	Private Function ReadKey(ByVal vstrApps As String, _
														ByVal vstrVers As String, _
														ByVal vintRet As Integer) As eKeyStatus
		' i is a Byte, so the loop fails if vstrApps is longer than 255 characters.
		Dim i As Byte
		Dim eRet As eKeyStatus
		Dim lngProgs As Integer

		' Case Is < 0 must stay after the specific codes, because Select Case takes the first
		' match.
		Select Case vintRet
			Case -1, -3, -4
				'*** chiave non presente
				eRet = eKeyStatus.ecKeyNone
			Case -8
				eRet = eKeyStatus.ecKeyTooManyUser
			Case -21
				eRet = eKeyStatus.ecKeyWrongUser
			Case Is < 0
				'*** tutti gli altri errori generici
				eRet = eKeyStatus.ecKeyHwFailure
			Case Else
				'*** carica e filtra i programmi abilitati
				lngProgs = 0
				For i = 1 To Len(vstrApps)
					If AppVers(i, vstrVers) > 0 Then
						lngProgs = lngProgs + 2 ^ (i - 1)
					End If
				Next
				' The result is a bitmask of enabled programs, not an enum member. All enum values
				' are negative, so callers can tell a mask (0 or more) from an error. A mask of 0
				' means the key was read but no program is enabled.
				eRet = lngProgs
		End Select
		ReadKey = eRet
	End Function


	Public Function ReadUserCfg(ByRef rstrUser As String, ByRef rstrNome As String, ByRef rstrIndir As String) As Integer
		' The configuration is read once and cached for the rest of the process, so later changes
		' to the file are not seen here.
		If mobjUserCfg Is Nothing Then
			mobjUserCfg = CfgUser.ReadUserCfg()
		End If
		rstrUser = mobjUserCfg.Utente
		rstrNome = mobjUserCfg.Descr
		rstrIndir = mobjUserCfg.Indir
		Return 0
	End Function

	''' <summary>
    ''' Ritorna la versione dell'ultimo aggiornamento scaricato per un modulo
    ''' </summary>
    ''' <param name="appName">Nome dell'applicazione</param>
    ''' <param name="appMajor">Versione dell'applicazione</param>
    ''' <returns>Codice versione, se è disponibile un aggiornamento per l'app specificata</returns>
    ''' <remarks></remarks>
    Public Function CheckLastVersion(appName As String, appMajor As Integer) As Integer
        Dim strModule As String = appName
        Dim intMajor As Integer = appMajor


        Dim codVersion As Integer = 0
        ' The module code is the last two characters of appName. Names shorter than 2 characters
        ' always give 0.
        If strModule.Length >= 2 Then
            If mobjUserCfg Is Nothing Then
                mobjUserCfg = CfgUser.ReadUserCfg
            End If

            'recupera l'oggetto versione dell'applicaizone
            Dim currentVers As Item = (From x As Item In mobjUserCfg.ModItem _
                                           Where x.Modulo = strModule.Substring(strModule.Length - 2) AndAlso x.Major = intMajor _
                                           Select x).FirstOrDefault

            If currentVers IsNot Nothing Then
                'legge l'ultima versione disponibile per il modulo specificato (anche minor diversa
                Dim curVerRel As Integer = currentVers.Last
                ' Example for an app name ending in UI with appMajor 5: the (UI,5) entry has Last
                ' 7, so the (UI,7) entry is looked up. If that entry is downloadable with Last 8,
                ' then 8 > 5 and the result is 7. If it is not downloadable and has Last 6, then 6
                ' - 1 = 5, which is not greater than 5, so the result is 0.
                Dim curVerNew As Integer = curVerRel
                If curVerNew > intMajor Then
                    Dim modItem As Item = (From x As Item In mobjUserCfg.ModItem _
                                                       Where x.Modulo = strModule.Substring(strModule.Length - 2) AndAlso x.Major = curVerNew _
                                                       Select x).FirstOrDefault()
                    If modItem IsNot Nothing Then
                        curVerNew = If(modItem.Downloadable, modItem.Last, modItem.Last - 1)
                        If curVerNew > intMajor Then
                            codVersion = currentVers.Last
                        End If
                    End If
                End If
            End If
        End If
        Return codVersion
    End Function

    ''' <summary>
    ''' Ritorna il numero di versione del modulo richiesto
    ''' </summary>
    ''' <param name="vstrModule"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetLastAvailableVersion(ByVal vstrModule As String) As Item
        If mobjUserCfg Is Nothing Then
            mobjUserCfg = CfgUser.ReadUserCfg
        End If
        ' Among downloadable entries with exactly this module code, returns the one with the
        ' highest Major. Returns Nothing if there is none.
        Return (From x As Item In mobjUserCfg.ModItem _
            Where x.Modulo = vstrModule AndAlso x.Downloadable).OrderByDescending(Function(o) o.Major).FirstOrDefault
    End Function

    ''' <summary>
    ''' Ritorna l'istanza del modulo in base ai parametri specificati
    ''' </summary>
    ''' <param name="vstrModule">Modulo richiesto (UI o AR)</param>
    ''' <param name="vintMajor">Stringa di 2 che rappresenta Major</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetModuleVersion(vstrModule As String, ByVal vintMajor As Integer) As Item
        If mobjUserCfg Is Nothing Then
            mobjUserCfg = CfgUser.ReadUserCfg
        End If
        ' Returns Nothing if no entry matches both the module and the major number.
        Return (From x As Item In mobjUserCfg.ModItem _
            Where x.Modulo = vstrModule AndAlso x.Major = vintMajor).FirstOrDefault
    End Function

	Private Function ReadLic(ByVal vstrLic As String, ByRef rstrUser As String, ByRef rstrNome As String, ByRef rstrIndir As String) As Integer
		Dim intCmd As Integer = 6

		' The outputs arrive in order: user code, name, address. The error text goes to a literal
		' argument and is discarded. A message box appears on failure.
		Return Hwk(intCmd, vstrLic, "", "", "", rstrUser, rstrNome,
       rstrIndir, "", True)
	End Function

	Private Function ReadHwk(ByVal vstrUser As String, ByVal vstrApps As String, ByRef rstrVers As String, ByRef rstrErr As String, Optional ByVal vblnShowMsg As Boolean = True) As Integer
		Dim strType As String
		Dim intCmd As Integer = 0

		'*** legge la appVers>=1.1

		If EcSystem.IsTrial Then
			' In trial mode a KeyProduct below 10 is sent as "10". Outside trial mode the type is
			' sent empty.
			If EcSystem.KeyProduct < 10 Then
				strType = "10"
			Else
				strType = EcSystem.KeyProduct.ToString
			End If
		Else
			strType = ""
		End If
        ' The second output of this command is stored in EcSystem.mstrExpDate.
        Return Hwk(intCmd, vstrUser, vstrApps, strType, "", rstrVers, EcSystem.mstrExpDate, "", rstrErr, vblnShowMsg)
	End Function

    Private Function ReadHwkStr(ByVal vstrUser As String, ByVal vstrApps As String, ByRef rstrVers As String, ByRef rstrErr As String, Optional ByVal vblnShowMsg As Boolean = True) As Integer
        Dim verKeyManagerObsolete As Boolean = False
        Dim strFileKeyMngr As String = EcSystem.AddSlash(Environment.GetFolderPath(Environment.SpecialFolder.System)) & "EcCmd.dll"

        If IO.File.Exists(strFileKeyMngr) Then
            Dim fv As FileVersionInfo = FileVersionInfo.GetVersionInfo(strFileKeyMngr)
            ' The key is queried only if EcCmd.dll in the system folder has file version 1.4 or
            ' higher. For example, 1.3 gives -1 and 2.0 proceeds. A missing file also gives -1,
            ' which ReadKey maps to ecKeyNone.
            verKeyManagerObsolete = ((fv.FileMajorPart = 1 AndAlso fv.FileMinorPart >= 4) OrElse fv.FileMajorPart > 1)
            If verKeyManagerObsolete Then
                Return Hwk(0, vstrUser, vstrApps, "1", "", rstrVers, "", "", rstrErr, vblnShowMsg)
            End If
        End If
        Return -1
    End Function

	Public Function CmdInfoHwk(ByVal vintTipo As Integer, ByRef rstrUser As String, ByRef rstrInfo As String, ByRef rstrApps As String, ByRef rstrErr As String) As Integer
		' The outputs come back in the order info, user, apps, which differs from the parameter
		' order of this method.
		Return Hwk(2, CStr(vintTipo), "", "", "", rstrInfo, rstrUser, rstrApps, rstrErr, False)
	End Function
	Public Function CmdInfoHwk(ByVal vbytTipo As Byte, ByRef rstrUser As String, ByRef rstrInfo As String, ByRef rstrApps As String, ByRef rstrErr As String) As Integer
		Return Hwk(2, CStr(vbytTipo), "", "", "", rstrInfo, rstrUser, rstrApps, rstrErr, False)
	End Function


    Public Sub ReadKeyData(ByRef rintKeyType As Integer, ByRef rstrKeySerial As String, ByRef rstrUserCode As String, ByRef rstrKeyInfo As String)
        Dim strProdInfo As String = ""
        Dim strAppsVer As String = ""
        Dim strErrDesc As String = ""
        ' Key types are probed in this order and the first one that answers wins, so changing the
        ' order changes which key is reported.
        Dim bytKeyTypes() As Byte = New Byte() {2, 0, 3, 6, 1, 4, 5} '0=EC\STR, 1=VALVANO PRO, 2=EC, 3=STR, 4=CAL, 5=VMC, 6=BIM

		rintKeyType = -1   'Tipo chiave vuoto
		rstrKeySerial = "" 'Codice chiave vuoto
		rstrUserCode = ""

		Try
			For idx As Integer = 0 To bytKeyTypes.Length - 1
                ' In trial mode only KeyProduct is probed, and the loop stops after the first
                ' pass.
                If CmdInfoHwk(If(EcSystem.IsTrial, EcSystem.KeyProduct, bytKeyTypes(idx)), strProdInfo, rstrKeyInfo, strAppsVer, strErrDesc) > -1 Then
                    ' Split on a non-null string always returns at least one element, so vals(0)
                    ' is the text before the first "|".
                    Dim vals() As String = rstrKeyInfo.Split("|"c)
                    ' Types 3 and 5 count only if the info has a third field that does not start
                    ' with "*".
                    If (bytKeyTypes(idx) = 3 OrElse bytKeyTypes(idx) = 5) AndAlso (vals Is Nothing OrElse vals.Length <= 2 OrElse vals(2).StartsWith("*")) Then
                        Continue For
                    Else
                        rstrUserCode = strProdInfo
                        If vals IsNot Nothing AndAlso vals.Length > 0 Then
                            rintKeyType = If(EcSystem.IsTrial, EcSystem.KeyProduct, bytKeyTypes(idx))
                            rstrKeySerial = vals(0)
                            Exit For
                        End If
                    End If
                End If
                'ho trovato la chiave di trial quindi posso procedere
                If EcSystem.IsTrial Then Exit For
			Next
		Catch ex As Exception

		End Try

	End Sub

    Public Sub ReadKeysData(ByRef rintKeyType() As Integer, ByRef rstrKeySerial() As String, ByRef rstrUserCode() As String, ByRef rstrKeyInfo() As String)
        Dim strProdInfo As String = ""
        Dim strAppsVer As String = ""
        Dim strErrDesc As String = ""
        Dim strInfo As String = ""
        Dim bytKeyTypes() As Byte = New Byte() {0, 1, 2, 6}

		Try
			Dim ki As Integer = 0
			For idx As Integer = 0 To bytKeyTypes.Length - 1
                If CmdInfoHwk(CInt(bytKeyTypes(idx)), strProdInfo, strInfo, strAppsVer, strErrDesc) > -1 Then
                    Dim vals() As String = strInfo.Split("|"c)
                    ' The arrays grow by one entry for each key that answers, so they stay
                    ' parallel, with index ki pointing at the same key in each.
                    ReDim Preserve rintKeyType(ki)
                    ReDim Preserve rstrKeySerial(ki)
                    ReDim Preserve rstrUserCode(ki)
                    ReDim Preserve rstrKeyInfo(ki)
                    rstrUserCode(ki) = strProdInfo
                    If vals IsNot Nothing AndAlso vals.Length > 0 Then
                        rintKeyType(ki) = bytKeyTypes(idx)
                        rstrKeySerial(ki) = vals(0)
                        rstrKeyInfo(ki) = strInfo
                    End If
                    ki += 1
                End If
			Next

		Catch ex As Exception

		End Try

	End Sub

	Public Function DisableKey(ByVal keyType As Integer, ByVal keySerial As String) As Boolean
		' Command 15 with "1" disables the key. Success is only an exact return of 0 from the DLL.
		Return Hwk(15, "1", keyType.ToString, keySerial, "", "", "", "", "", False) = 0
	End Function

	Public Function EnableKey(ByVal keyType As Integer, ByVal keySerial As String) As Boolean
		' Same command as DisableKey, with "0" to enable.
		Return Hwk(15, "0", keyType.ToString, keySerial, "", "", "", "", "", False) = 0
	End Function


    <Obsolete("Usare la vesione con più parametri")> _
	Public Sub ReadKeyData(ByRef rintKeyType As Integer, ByRef rstrKeySerial As String, ByRef rstrUserCode As String)
		Dim strProdInfo As String = ""
		Dim strAppsVer As String = ""
		Dim strErrDesc As String = ""
		Dim strInfo As String = ""
		Dim bytKeyTypes() As Byte = New Byte() {2, 0, 3, 6, 1, 4, 5} '0=EC\STR, 1=VALVANO PRO, 2=EC, 3=STR, 4=CAL, 5=VMC, 6=BIM

		rintKeyType = -1   'Tipo chiave vuoto
		rstrKeySerial = "" 'Codice chiave vuoto
		rstrUserCode = ""

		Try

			For idx As Integer = 0 To bytKeyTypes.Length - 1
				If CmdInfoHwk(If(EcSystem.IsTrial, EcSystem.KeyProduct, bytKeyTypes(idx)), strProdInfo, strInfo, strAppsVer, strErrDesc) > -1 Then
					Dim vals() As String = strInfo.Split("|"c)
					If (bytKeyTypes(idx) = 3 OrElse bytKeyTypes(idx) = 5) AndAlso (vals Is Nothing OrElse vals.Length <= 2 OrElse vals(2).StartsWith("*")) Then
						Continue For
					Else
						rstrUserCode = strProdInfo
						If vals IsNot Nothing AndAlso vals.Length > 0 Then
							rintKeyType = If(EcSystem.IsTrial, EcSystem.KeyProduct, bytKeyTypes(idx))
							rstrKeySerial = vals(0)
							Exit For
						End If
					End If
				End If
				'ho trovato la chiave di trial quindi posso procedere
				If EcSystem.IsTrial Then Exit For
			Next
		Catch ex As Exception

		End Try

	End Sub

	Private Function AppVers(ByVal vbytPrg As Byte, ByVal vstrApps As String) As Byte
		' Each program takes two digit characters, so program n is read from positions 2n-1 and
		' 2n. For example, program 3 in "010200" reads "00" and gives 0. CByte throws if those two
		' characters are missing or are not a number.
		AppVers = CByte(Mid(vstrApps, (vbytPrg * 2) - 1, 2))
	End Function

	Private Function Hwk(ByVal vlngOp As Integer, _
												ByVal vstrPin1 As String, _
												ByVal vstrPin2 As String, _
												ByVal vstrPin3 As String, _
												ByVal vstrPin4 As String, _
												ByRef rstrPout1 As String, _
												ByRef rstrPout2 As String, _
												ByRef rstrPout3 As String, _
												ByRef rstrErr As String, _
												Optional ByVal vblnShowMsg As Boolean = True) As Integer

		Dim lngRet As Short

		' Output buffers: 65536 characters for the first output, 255 for the others. NullTrim
		' afterwards cuts off the unused part.
		rstrPout1 = Space(65536)
		rstrPout2 = Space(255)
		rstrPout3 = Space(255)
		rstrErr = Space(255)

		lngRet = _Hwk(vlngOp, vstrPin1, vstrPin2, vstrPin3, vstrPin4, _
					   rstrPout1, rstrPout2, rstrPout3, rstrErr)

		rstrPout1 = NullTrim(rstrPout1)
		rstrPout2 = NullTrim(rstrPout2)
		rstrPout3 = NullTrim(rstrPout3)

		' The error text is shown before it is trimmed, and only when vblnShowMsg is True. Every
		' other caller here passes False and gets the code back silently.
		If lngRet < 0 Then
			If vblnShowMsg Then
				MsgBox(rstrErr, MsgBoxStyle.Critical, My.Application.Info.Title)
			End If
		End If

		rstrErr = NullTrim(rstrErr)

		Return lngRet
	End Function


	''' <summary>
	''' The DLL writes its results into the text arguments, so every call must go through the
	''' wrapper below, which fills them with spaces first to give the DLL room to write.
	''' </summary>
	Private Declare Function _Hwk Lib "EcCmd.dll" Alias "SendCmd" ( _
													ByVal vlngOp As Integer, _
													ByVal vstrPin1 As String, _
													ByVal vstrPin2 As String, _
													ByVal vstrPin3 As String, _
													ByVal vstrPin4 As String, _
													ByVal vstrPout1 As String, _
													ByVal vstrPout2 As String, _
													ByVal vstrPout3 As String, _
													ByVal vstrMerr As String) As Short
End Module
