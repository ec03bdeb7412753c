Imports Valvano

''' <summary>
''' The product catalogue. Ec.Cfg.ecx cannot be decrypted here (KeyCrypt holds no key), so the
''' tests start behind that check with a CfgUser built from JSON, as ReadUserCfg would deserialize
''' it, and exercise its own rules; program, archive and setup paths live in a temp folder.
''' </summary>
Public Class CatalogueTests

    ' AB v2 is owned and installed at 2.0.5 (offered 2.1.0); AB v3 replaces it and, like AB v2,
    ' needs CD v1 (trial, not installed); EF v1 is offered only from 2100; L1 is the line.
    Private Const JSON As String = "{""Utente"":""12"",""ModItem"":[" &
        "{""Linea"":""L1"",""Modulo"":""AB"",""Sigla"":""ECA"",""Major"":2,""Minor"":1,""Last"":3,""Weight"":5,""KeyBit"":1,""File"":""ab2.ini"",""Ini"":""ab.ini"",""PathUs"":""[EA]\\AB""}," &
        "{""Linea"":""L1"",""Modulo"":""AB"",""Sigla"":""ECA"",""Major"":3,""Last"":3,""Weight"":5,""KeyBit"":1,""File"":""ab3.ini"",""Ini"":""ab.ini"",""PathUs"":""[EA]\\AB""}," &
        "{""Linea"":""L1"",""Modulo"":""CD"",""Sigla"":""ECC"",""Major"":1,""Last"":1,""Weight"":5,""KeyBit"":2,""File"":""cd1.ini"",""Trial"":true}," &
        "{""Linea"":""L1"",""Modulo"":""EF"",""Sigla"":""ECE"",""Major"":1,""Last"":2,""Weight"":5,""File"":""ef1.ini""}," &
        "{""Linea"":""L1"",""Modulo"":""EF"",""Sigla"":""ECE"",""Major"":2,""Last"":2,""Weight"":5,""File"":""ef2.ini"",""Deploy"":""\/Date(4102444800000)\/""}," &
        "{""Linea"":""99_X"",""Modulo"":""LX"",""Sigla"":""L1"",""Major"":0}]," &
        """ModUser"":[{""Modulo"":""AB"",""Major"":2}]," &
        """ModDepend"":[{""Modulo"":""AB"",""Major"":2,""Need"":""CD"",""NeedMajor"":1},{""Modulo"":""AB"",""Major"":3,""Need"":""CD"",""NeedMajor"":1}," &
        "{""Modulo"":""AB"",""Major"":3,""Need"":""EF"",""NeedMajor"":1,""NeedOption"":true}]," &
        """ModOverWr"":[{""Modulo"":""AB"",""Major"":3,""MajorOld"":2}]," &
        """ModUsFiles"":[{""Modulo"":""AB"",""Major"":2,""File"":""data.dat"",""MustExist"":false},{""Modulo"":""AB"",""Major"":2,""File"":""must.dat"",""Descr"":""Dati""}]}"

    Private mstrHome As String

    ''' <summary>A CfgUser from JSON with the programs, archives and setups in a new temp folder.</summary>
    Private Function NewCfg(ByVal vstrInstalled As String) As CfgUser
        mstrHome = LicenceKit.NewHome()
        CfgUser.IniSetProg(mstrHome & "\prg")
        CfgUser.IniSetArch(mstrHome & "\arc")
        IO.Directory.CreateDirectory(mstrHome & "/prg")
        If vstrInstalled <> "" Then IO.File.WriteAllText(mstrHome & "/prg/ab2.ini", "[Nodes]" & vbCrLf & "Versione=" & vstrInstalled & vbCrLf)
        Dim objSer As Object = Activator.CreateInstance(Type.GetType("System.Web.Script.Serialization.JavaScriptSerializer, System.Web.Extensions, Version=4.0.0.0, Culture=neutral, PublicKeyToken=31bf3856ad364e35"))
        CfgUser.Status = CfgUser.eGlobalState.Start
        Return DirectCast(objSer.Deserialize(JSON, GetType(CfgUser)), CfgUser)
    End Function

    Private Shared Function Keys(ByVal vlstItems As IEnumerable(Of Item)) As String
        Return String.Join(" ", vlstItems.Select(Function(o) If(o.Modulo = "", o.Descr, o.Key)))
    End Function

    <Fact>
    Public Sub ListsPerStateFollowTheOwnedModulesAndTheKey()
        Dim objCfg = NewCfg("2.0.5")
        objCfg.ComputeModules(New String() {""})
        ' Owned AB v2 brings its dependency CD v1; both are the latest bought versions.
        Assert.Equal("AB_02 CD_01", Keys(objCfg.ModulesRefreshed))
        Assert.Equal("AB_02", Keys(objCfg.Items))
        Assert.Equal(Item.eItemVer.Lower, objCfg.ModItem(0).Version)
        CfgUser.Status = CfgUser.eGlobalState.Upgrade
        objCfg.Connesso = True
        Assert.Equal("AB_02 CD_01", Keys(objCfg.Items))
        ' Offline only downloaded setups can be installed.
        objCfg.Connesso = False
        Assert.Equal("", Keys(objCfg.Items))
        CfgUser.Status = CfgUser.eGlobalState.Store
        Assert.Equal("AB_03", Keys(objCfg.Items))
        Assert.False(objCfg.Items(0).Buyed)
        CfgUser.Status = CfgUser.eGlobalState.Trial
        Assert.Equal("Installazioni TRIAL CD_01", Keys(objCfg.Items))
        ' Two digits per key bit: normal "0201" enables AB v2 and CD v1, demo "0300" AB v3.
        objCfg.ComputeKey("0201", "0300", New String() {"K1"})
        CfgUser.Status = CfgUser.eGlobalState.Keys
        Assert.Equal("AB_02 CD_01 Versioni DEMO AB_03", Keys(objCfg.Items))
        Assert.Equal("AB_03 CD_01", Keys(objCfg.LineKeys("L1")))
        ' Owned keyed module AB, highest major 2: "A" + "f".
        Assert.Equal("Af", objCfg.AppsAbil)
        ' An installed file without a version reads as version 0, an older major.
        IO.File.WriteAllText(mstrHome & "/prg/ab2.ini", "[Nodes]" & vbCrLf)
        Assert.Equal(Item.eItemVer.NewerMaj, objCfg.ModItem(0).Version)
        CfgUser.Status = CfgUser.eGlobalState.Start
    End Sub

    <Fact>
    Public Sub InstallAddsNeedsDropsReplacedVersionsAndOptionsNotChosen()
        Dim objCfg = NewCfg("")
        Dim objAB2 = objCfg.ModItem(0), objAB3 = objCfg.ModItem(1)
        objAB2.Checked = True : objAB3.Checked = True
        Assert.Equal("AB_03 CD_01", Keys(objCfg.ComputeToInstall({objAB2, objAB3}, False).ToList))
    End Sub

    <Fact>
    Public Sub UserFilesExportOnlyWholeModulesAndImportUnderTheCurrentPath()
        Dim objCfg = NewCfg("2.1.0")
        objCfg.ComputeModules(New String() {""})
        Dim strUs = mstrHome & "/arc/AB"
        IO.Directory.CreateDirectory(strUs)
        IO.File.WriteAllText(strUs & "/data.dat", "d")
        Dim lstErr As List(Of String) = Nothing
        ' must.dat is missing: nothing of AB v2 goes out, and the error names it.
        Assert.Empty(objCfg.ComputeUsFilesExport(lstErr))
        Assert.Equal({"ECA v.2 - Dati"}, lstErr)
        IO.File.WriteAllText(strUs & "/must.dat", "m")
        Dim lstOut = objCfg.ComputeUsFilesExport(lstErr)
        Assert.Empty(lstErr)
        Assert.Equal({"\AB\data.dat", "\AB\must.dat"}, lstOut.Select(Function(o) o.PathZip))
        Assert.Equal(CfgUser.GetMD5File(strUs & "/data.dat"), lstOut(0).MD5)
        ' Import maps each zip path under the item's current user path.
        Dim lstIn = objCfg.ComputeUsFilesImport(lstOut, lstErr)
        Assert.Equal(mstrHome & "\arc\AB\data.dat", lstIn(0).PathMy)
        Assert.Empty(objCfg.ComputeUsFilesImport(New List(Of TransferFile), lstErr))
        Assert.Equal({"ECA v.2 - Dati"}, lstErr)
    End Sub

    <Fact>
    Public Sub UserPathsFollowTheInstallFolderInTheDotsForm()
        Dim objAB = NewCfg("").ModItem(0)
        Assert.Equal(mstrHome & "\arc", CfgUser.IniGetArch)
        Assert.Equal(mstrHome & "\arc\AB", objAB.IniGetPathUs)
        EcSystem.IniSet("ab.ini", "PERCORSI", "INSTALLAZIONE", mstrHome & "\inst\")
        ' Under the install folder the path is kept as "...\", which reads back through it.
        objAB.IniSetPathUs(mstrHome & "\inst\")
        Assert.Equal("...\AB\", EcSystem.IniGet("ab.ini", "PERCORSI", "ARCHIVIUT"))
        Assert.Equal(mstrHome & "\inst\AB", objAB.IniGetPathUs)
        objAB.IniSetPathUs(mstrHome & "\inst\sub")
        Assert.Equal(mstrHome & "\inst\sub\AB", objAB.IniGetPathUs)
        objAB.IniSetPathUs(mstrHome & "\other")
        Assert.Equal(mstrHome & "\other\AB", objAB.IniGetPathUs)
        ' IniType 2 neither writes nor reads the INI.
        objAB.IniType = 2
        Assert.Equal(mstrHome & "\arc\AB", objAB.IniGetPathUs)
    End Sub

    <Fact>
    Public Sub ProgramAndSetupPathsReadBackAndManualsAreLookedUpThere()
        mstrHome = LicenceKit.NewHome()
        Assert.Equal("", CfgUser.HelpName("AB"))
        CfgUser.IniSetProg(mstrHome & "\prg")
        CfgUser.IniSetInst(mstrHome & "\set")
        Assert.Equal(mstrHome & "\prg", CfgUser.IniGetPathCurr)
        Assert.Equal(mstrHome & "\set", CfgUser.IniGetSetupCurr)
        Dim strMan = mstrHome & "/prg/EcMenu/Manuali/"
        IO.Directory.CreateDirectory(strMan)
        Assert.Equal("", CfgUser.HelpName("AB"))
        IO.File.WriteAllText(strMan & "6AB.pdf", "")
        Assert.Equal(mstrHome & "\prg\EcMenu\Manuali\6AB.pdf", CfgUser.HelpName("AB"))
        IO.File.WriteAllText(strMan & "7AB.pdf", "")
        Assert.Equal(mstrHome & "\prg\EcMenu\Manuali\7AB.pdf", CfgUser.HelpName("AB"))
    End Sub

    <Fact>
    Public Sub ReadUserCfgFailsWithoutTheProductKeyAndDropsTheFile()
        mstrHome = LicenceKit.NewHome()
        Dim strFile = mstrHome & "/Ec.Cfg.ecx"
        IO.File.WriteAllText(strFile, Convert.ToBase64String(New Byte(31) {}))
        Assert.ThrowsAny(Of Security.Cryptography.CryptographicException)(Function() CfgUser.ReadUserCfg(strFile))
        Assert.False(IO.File.Exists(strFile))
        Assert.False(IO.File.Exists(strFile & "_last"))
    End Sub

    <Fact>
    Public Sub VersionLookupsUseTheCatalogue()
        Dim fld = GetType(EcHwk).GetField("mobjUserCfg", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        fld.SetValue(Nothing, NewCfg(""))
        Try
            ' AB v2's last is 3, downloadable: 3 is offered; nothing newer than 3 itself.
            Assert.Equal(3, CheckLastVersion("ECxAB", 2))
            Assert.Equal(0, CheckLastVersion("ECxAB", 3))
            ' EF v2 is not downloadable yet, so EF v1 has nothing to update to.
            Assert.Equal(0, CheckLastVersion("ECxEF", 1))
            Assert.Equal("AB_03", GetLastAvailableVersion("AB").Key)
            Assert.Equal("EF_01", GetLastAvailableVersion("EF").Key)
            Assert.Equal("ECC", GetModuleVersion("CD", 1).Sigla)
            Assert.Null(GetModuleVersion("CD", 2))
        Finally
            fld.SetValue(Nothing, Nothing)
        End Try
    End Sub
End Class
