' Describes one installable product module. Its persisted fields give codes, version bytes, paths
' and ini settings, and its runtime properties derive file names, install folders and visibility
' flags from them. Version detection runs PathFile, then PathCurr (placeholder expansion), then
' VersionCurrent, which reads either an ini entry or the executable's file version. Most flags
' read the global CfgUser.Status, so they must be re-read after that status changes. Properties
' marked ScriptIgnore are skipped by JavaScriptSerializer, which leaves only the plain descriptive
' fields in serialized output.
Imports System.ComponentModel
Imports System.IO
Imports System.Web.Script.Serialization

''' <summary> Prodotto (modulo pluri-versione) </summary>
Public Class Item : Implements INotifyPropertyChanged : Implements ICloneable
    ''' <summary>
    ''' Install lifecycle. StateFontBold treats Downloaded, Installing, Installed and InstError as
    ''' bold, while None, Downloading and DownError stay normal.
    ''' </summary>
    Public Enum eItemState As Integer
        None
        Downloading
        Downloaded
        Installing
        Installed
        DownError
        InstError
    End Enum
    ''' <summary>
    ''' Order matters: NotFound=0, NewerMaj=1, Lower=2, SameOrBigger=3. So "Version &gt;= Lower"
    ''' means the file exists and its major is not older than the package's.
    ''' </summary>
    Public Enum eItemVer As Integer
        NotFound
        NewerMaj
        Lower
        SameOrBigger
    End Enum
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private mblnChk As Boolean = False
    Private mstrCurrVer As String = ""
    Private mintState As eItemState = eItemState.None
    ''' <summary>
    ''' Raises the event only when the name matches a public non-indexed property of the runtime
    ''' type. The empty objTypes array restricts GetProperty to parameterless properties, and empty
    ''' or unknown names are ignored silently.
    ''' </summary>
    Public Sub NotifyPropertyChanged(ByVal vstrPropName As String)
        If vstrPropName = "" Then Exit Sub
        Dim typ As Type
        Dim PropInfo As System.Reflection.PropertyInfo
        Dim objTypes(-1) As Type
        typ = Me.GetType()
        PropInfo = typ.GetProperty(vstrPropName, objTypes)
        If PropInfo Is Nothing Then Exit Sub
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(vstrPropName))
    End Sub
    ''' <summary>
    ''' MemberwiseClone is shallow, so the clone shares the same UsFiles list instance with the
    ''' original.
    ''' </summary>
    Public Overridable Function Clone() As Object Implements ICloneable.Clone
        Return MyBase.MemberwiseClone
    End Function
#Region "New"
    Public Sub New() : End Sub
    ''' <summary>
    ''' Sets only the idle state and the two descriptions; every other field keeps its declared
    ''' default.
    ''' </summary>
    Public Sub New(ByVal vintIdle As Integer, ByVal vstrDescr As String, ByVal vstrDescrEN As String)
        IdleState = vintIdle
        Descr = vstrDescr
        DescrEN = vstrDescrEN
    End Sub
#End Region
#Region "Overrides"
    Public Overrides Function ToString() As String
        ' Reading Version here touches the disk and refreshes CurrVer as a side effect, so
        ' ToString and Info do the same.
        Return String.Format("{0} v{1} st:{2} vers:{3} ", Sigla, DownVers, State.ToString, Version.ToString)
    End Function
#End Region
#Region "Proprietà stored in XML"
    Public Property Linea As String = ""
    ''' <summary>
    ''' Remaps a few module codes to different IDs and passes every other code through unchanged.
    ''' SiglaID builds on this value.
    ''' </summary>
    ReadOnly Property ID As String
        Get
            Select Case Modulo
                Case "21" : Return "61"
                Case "04" : Return "62"
                Case "10" : Return "63"   ' L'ID non può iniziare per "10"
                Case "11" : Return "64"   ' L'ID non può iniziare per "11"
                Case "35" : Return "65"   ' L'ID non può iniziare per "35"
                Case Else : Return Modulo
            End Select
        End Get
    End Property
    Public Property Modulo As String = ""
    Public Property Sigla As String = ""
    Public Property Descr As String = ""
    Public Property DescrEN As String = ""
    Public Property Major As Byte = 0
    Public Property Minor As Byte = 0
    Public Property Build As Byte = 0
    Public Property Last As Byte = 0
    Public Property Auxil As Boolean = False
    Public Property Trial As Boolean = False
    Public Property KeyBit As Byte = 0
    ''' <summary>
    ''' Defaults to today. Downloadable and PreSellable compare it with CfgUser.DateNow.
    ''' </summary>
    Public Property Deploy As Date = Today
    Public Property Weight As Double = 0
    Public Property MinOS As Byte = 0
    Public Property Outdated As Boolean = False
    Public Property Ini As String = ""
    Public Property Path As String = ""
    Public Property File As String = ""
    ''' <summary>
    ''' Selects the branches of IniGetPathUs and IniSetPathUs: 2 uses the default path only, and 1
    ''' allows "...\" paths relative to the install folder.
    ''' </summary>
    Public Property IniType As Byte = 1
    Public Property IniUsKey As String = ""
    Public Property PathUs As String = ""
    Public Property UrlToBuy As String = ""
    Public Property DownLink As String = ""
    Public Property Notes As String = ""
    ''' <summary>
    ''' Excluded from serialization and shared, not copied, by Clone.
    ''' </summary>
    <ScriptIgnore()> Public Property UsFiles As New List(Of UsFile)
    ''' <summary>
    ''' Takes the first item in CfgUser.ItemLines whose Sigla equals this item's Linea and returns
    ''' the third character of its Modulo as an integer. For example, Modulo "105" gives 5. It
    ''' returns 0 when no line matches.
    ''' </summary>
    <ScriptIgnore()> ReadOnly Property Index As Integer
        Get
            With CfgUser.ItemLines
                Dim lstrAz As List(Of Item) = .Where(Function(objL) objL.Sigla = Linea).ToList
                If lstrAz Is Nothing Then Return 0
                If lstrAz.Count = 0 Then Return 0
                Return Mid(lstrAz(0).Modulo, 3, 1)
            End With
        End Get
    End Property
    ''' <summary>
    ''' When CheckInstEnabled is false, this reports True and ignores assignments. The stored flag
    ''' survives and is used again once checking becomes enabled.
    ''' </summary>
    <ScriptIgnore()> Public Property Checked As Boolean
        Get
            If CheckInstEnabled = False Then Return True
            Return mblnChk
        End Get
        Set(ByVal vblnValue As Boolean)
            If CheckInstEnabled Then mblnChk = vblnValue
        End Set
    End Property
    <ScriptIgnore()> Public Property Buyed As Boolean = False
    <ScriptIgnore()> Public Property BuyDate As Date = #1/1/2099#
    <ScriptIgnore()> Public Property Upper As Boolean = False
    ''' <summary>
    ''' The setter announces "Value" rather than "State", so bindings on Value, which returns the
    ''' item itself, re-evaluate every state-driven property.
    ''' </summary>
    <ScriptIgnore()> Public Property State As eItemState
        Get
            Return mintState
        End Get
        Set(ByVal vintStato As eItemState)
            mintState = vintStato
            NotifyPropertyChanged("Value")
        End Set
    End Property
    <ScriptIgnore()> Public Property IdleState As Integer = 0
    ''' <summary>
    ''' Uses the English text only for a non-Italian language and a DescrEN that is not blank.
    ''' Otherwise it falls back to Descr.
    ''' </summary>
    <ScriptIgnore()> ReadOnly Property DescrLang() As String
        Get
            Dim lstrDescr As String = Descr
            If IniGetLanguage() <> "it" Then
                If DescrEN.Trim.Length > 0 Then
                    lstrDescr = DescrEN
                End If
            End If
            Return lstrDescr
        End Get
    End Property
#End Region
#Region "Proprietà runtime"
    <ScriptIgnore()> ReadOnly Property Key As String
        Get
            ' Zero-pads Major to two digits. For example, Modulo "21" with Major 3 gives "21_03".
            Return String.Format("{0}_{1:00}", Modulo, Major)
        End Get
    End Property
    <ScriptIgnore()> ReadOnly Property Info As String
        Get
            Return ToString()
        End Get
    End Property
    ''' <summary>
    ''' Same file name as InstFile, but placed in the default setup folder instead of the current
    ''' one.
    ''' </summary>
    <ScriptIgnore()> ReadOnly Property InstFileDef As String
        Get
            Return String.Format("{0}\{1}", CfgUser.IniGetSetupDef, DownFile)
        End Get
    End Property
    <ScriptIgnore()> ReadOnly Property InstFile As String
        Get
            Return String.Format("{0}\{1}", CfgUser.IniGetSetupCurr, DownFile)
        End Get
    End Property
    ''' <summary> Ritorna sigla + L dopo se siglato come accessorio </summary>
    <ScriptIgnore()> ReadOnly Property DownFile As String
        Get
            ' Only Sigla and Major appear in the name. For example, Sigla "ABC", Auxil true, Linea
            ' "05_A" and Major 2 give "ABCL_02.exe"; on line "99_X" the same item gives
            ' "ABC_02.exe".
            Return String.Format("{0}_{1:00}.exe", Sigla & If(Auxil AndAlso Linea <> "99_X", "L", ""), Major, Minor, Build)
        End Get
    End Property
    ''' <summary> Evita l' accessorio virtuale nella versione di download ( v2.21.01.00 invece che v2.21.01.00L) </summary>
    <ScriptIgnore()> ReadOnly Property DownVers As String
        Get
            ' For example, Major 2, Minor 21 and Build 1 give "02.21.01".
            Return String.Format("{0:00}.{1:00}.{2:00}", Major, Minor, Build)
        End Get
    End Property
    <ScriptIgnore()> ReadOnly Property SiglaID As String
        Get
            ' Joins the third character of Sigla with the first two characters of ID. For example,
            ' Sigla "ABC" with ID "12" gives "C12". Some IDs are instead mapped to fixed values
            ' with a leading "6".
            Dim lstrID As String = Mid(Sigla, 3, 1) & Mid(ID, 1, 2)
            Select Case ID
                Case "50", "57" : Return "650"
                Case "44", "55" : Return "644"
                Case "36", "74" : Return "6" & Mid(ID, 1, 2)
                Case Else : Return lstrID
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Filled only by the Version getter. It stays empty until Version has been read at least once.
    ''' </summary>
    <ScriptIgnore()> ReadOnly Property CurrVer As String
        Get
            Return mstrCurrVer
        End Get
    End Property
    ''' <summary>
    ''' Reads the installed version without comparing it, and returns "00.00.00" when the file is
    ''' absent.
    ''' </summary>
    <ScriptIgnore()> ReadOnly Property CurrentVersion As String
        Get
            Dim lstrPath As String = PathFile
            Dim vintMajor, vintMinor, vintBuild As Integer
            If System.IO.File.Exists(lstrPath) Then
                VersionCurrent(lstrPath, vintMajor, vintMinor, vintBuild)
                Return String.Format("{0:00}.{1:00}.{2:00}", vintMajor, vintMinor, vintBuild)
            Else
                Return "00.00.00"
            End If
        End Get
    End Property
    ''' <summary>
    ''' Compares installed and package versions field by field. Against package 2.21.03, installed
    ''' 1.x gives NewerMaj, 2.20.x gives Lower, 2.21.02 gives Lower, and 2.21.05 or 3.x gives
    ''' SameOrBigger. A missing file gives NotFound.
    ''' </summary>
    <ScriptIgnore()> ReadOnly Property Version As eItemVer
        Get
            ' Reset first so a missing file leaves the placeholder text in CurrVer instead of a
            ' stale version.
            mstrCurrVer = " --- "
            Dim lstrPath As String = PathFile
            Dim vintMajor, vintMinor, vintBuild As Integer
            If System.IO.File.Exists(lstrPath) Then
                VersionCurrent(lstrPath, vintMajor, vintMinor, vintBuild)
                mstrCurrVer = My.Resources.Versione & " " & String.Format("{0:00}.{1:00}.{2:00}", vintMajor, vintMinor, vintBuild)
                If vintMajor < Major Then Return eItemVer.NewerMaj
                If vintMajor > Major Then Return eItemVer.SameOrBigger
                If vintMinor < Minor Then Return eItemVer.Lower
                If vintMinor > Minor Then Return eItemVer.SameOrBigger
                If vintBuild < Build Then Return eItemVer.Lower
                Return eItemVer.SameOrBigger
            End If
            Return eItemVer.NotFound
        End Get
    End Property
    ' Gli accessori virtuali sono reinstallati ogni volta e non hanno un file fisico
    <ScriptIgnore()> Public Property VirtualVersMajor As Byte = 0
    ''' <summary>
    ''' True for auxiliary items whose File ends in ".exe", compared case-insensitively.
    ''' </summary>
    <ScriptIgnore()> ReadOnly Property IsVirtual As Boolean
        Get
            Return File.ToLower.EndsWith(".exe") AndAlso Auxil
        End Get
    End Property
    ''' <summary>
    ''' Leaves the ByRef values untouched when the file is missing, so callers keep their zeros.
    ''' Virtual items report VirtualVersMajor.0.0.
    ''' </summary>
    Private Sub VersionCurrent(ByVal vstrPathFile As String, ByRef rintMajor As Integer, ByRef rintMinor As Integer, ByRef rintBuild As Integer)
        If System.IO.File.Exists(vstrPathFile) = False Then Exit Sub
        If IsVirtual Then rintMajor = VirtualVersMajor : rintMinor = 0 : rintBuild = 0 : Exit Sub
        Dim lstrVersions() As String
        If vstrPathFile.ToLower.EndsWith(".ini") Then
            ' Val turns non-numeric parts into 0, and missing parts stay 0. For example, "2.21"
            ' gives 2, 21, 0.
            lstrVersions = Split(IniGet(vstrPathFile, "Nodes", "Versione"), ".")
            If lstrVersions.GetUpperBound(0) > -1 Then rintMajor = CInt(Val(lstrVersions(0)))
            If lstrVersions.GetUpperBound(0) > 0 Then rintMinor = CInt(Val(lstrVersions(1)))
            If lstrVersions.GetUpperBound(0) > 1 Then rintBuild = CInt(Val(lstrVersions(2)))
        Else
            ' When the build part is 0, the private part is used as the third number.
            With System.Diagnostics.FileVersionInfo.GetVersionInfo(vstrPathFile)
                rintMajor = .FileMajorPart
                rintMinor = .FileMinorPart
                ' Caso strano con versione R2.08.04.00 !!!
                If .FileBuildPart > 0 Then
                    rintBuild = .FileBuildPart
                Else
                    rintBuild = .FilePrivatePart
                End If
            End With
            ' Ritorno con dati dell' item
            If rintMajor = 0 Then rintMajor = Major : rintMinor = Minor : rintBuild = Build
        End If
    End Sub
    ''' <summary>
    ''' True in reinstall mode, or for any line other than "99_X".
    ''' </summary>
    <ScriptIgnore()> ReadOnly Property CheckInstEnabled As Boolean
        Get
            Return CfgUser.Status = CfgUser.eGlobalState.Reinstal OrElse Linea <> "99_X"
        End Get
    End Property
    ''' <summary>
    ''' A positive IdleState forces bold whatever the state is.
    ''' </summary>
    <ScriptIgnore()> ReadOnly Property StateFontBold As Boolean
        Get
            Dim blnVal As Boolean = False
            If IdleState > 0 Then
                blnVal = True
            Else
                Select Case State
                    Case eItemState.Downloaded, eItemState.Installing, eItemState.Installed, eItemState.InstError
                        blnVal = True
                End Select
            End If
            Return blnVal
        End Get
    End Property
    ''' <summary>
    ''' Visible in Start, Guide and Keys modes. In Store mode it is visible only for installed
    ''' items.
    ''' </summary>
    <ScriptIgnore()> ReadOnly Property StatusVisible As Boolean
        Get
            Select Case CfgUser.Status
                Case CfgUser.eGlobalState.Start, CfgUser.eGlobalState.Guide, CfgUser.eGlobalState.Keys : Return True
                Case CfgUser.eGlobalState.Store
                    If State = eItemState.Installed Then Return True
            End Select
            Return False
        End Get
    End Property
    ''' <summary>
    ''' In Trial mode, Version reads the file each time and shows the button only for Lower or
    ''' SameOrBigger.
    ''' </summary>
    <ScriptIgnore()> ReadOnly Property StartVisible As Boolean
        Get
            Select Case CfgUser.Status
                Case CfgUser.eGlobalState.Start : Return True
                Case CfgUser.eGlobalState.Store
                    If State = eItemState.Installed Then Return True
                Case CfgUser.eGlobalState.Trial
                    If Version >= eItemVer.Lower Then Return True
            End Select
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Shown only in Store mode for items not yet bought.
    ''' </summary>
    <ScriptIgnore()> ReadOnly Property BuyVisible As Boolean
        Get
            Return CfgUser.Status = CfgUser.eGlobalState.Store AndAlso Buyed = False
        End Get
    End Property
    ''' <summary>
    ''' Hidden when idle. In Trial mode it is hidden once a usable version is installed; Upgrade and
    ''' Reinstal show it, and all other modes hide it.
    ''' </summary>
    <ScriptIgnore()> ReadOnly Property CheckVisible As Boolean
        Get
            If IdleState > 0 Then Return False
            Select Case CfgUser.Status
                Case CfgUser.eGlobalState.Trial
                    If Version >= eItemVer.Lower Then Return False
                ' Empty on purpose: falls through to return True.
                Case CfgUser.eGlobalState.Upgrade, CfgUser.eGlobalState.Reinstal
                Case Else
                    Return False
            End Select
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Hidden when idle and in Start or Trial mode. In other modes it is shown for every line
    ''' except "99_X".
    ''' </summary>
    <ScriptIgnore()> ReadOnly Property InfoVisible As Boolean
        Get
            If IdleState > 0 Then Return False
            Select Case CfgUser.Status
                Case CfgUser.eGlobalState.Start
                Case CfgUser.eGlobalState.Trial
                Case Else
                    If Linea <> "99_X" Then
                        Return True
                    End If
            End Select
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Recognises a placeholder only at the start of Path; anything else is taken relative to the
    ''' default install path. A trailing backslash is always appended so PathFile can simply add
    ''' File.
    ''' </summary>
    <ScriptIgnore()> ReadOnly Property PathCurr As String
        Get
            Dim lstrPath As String = Path
            Select Case True
                Case Path.StartsWith("[WIN]") : lstrPath = Path.Replace("[WIN]", WinDir)
                Case Path.StartsWith("[SYS]") : lstrPath = Path.Replace("[SYS]", GetSystemX86Folder)
                Case Path.StartsWith("[CPF]") : lstrPath = Path.Replace("[CPF]", GetCommonProgramFilesX86Folder)
                Case Path.StartsWith("[CAD]") : lstrPath = Path.Replace("[CAD]", GetECCommonAppDataPath)
                Case Path.StartsWith("[EC]") : lstrPath = IniGetPathStd(Path)
                Case Path.StartsWith("[EA]") : lstrPath = IniGetPathArc(Path)
                Case Else : lstrPath = CfgUser.IniGetPathDef & Path
            End Select
            Return lstrPath & "\"
        End Get
    End Property
    <ScriptIgnore()> ReadOnly Property PathFile As String
        Get
            Return PathCurr & File
        End Get
    End Property
    ''' <summary>
    ''' In Trial mode the trial folder replaces "[EC]". Otherwise the INSTALLAZIONE key of the
    ''' item's ini is used, falling back to the default path when there is no ini, the key is
    ''' missing, or the path is "[EC]\Programmi".
    ''' </summary>
    Private Function IniGetPathStd(ByVal vstrPath As String) As String
        If CfgUser.Status = CfgUser.eGlobalState.Trial Then
            Return vstrPath.Replace("[EC]", GetTrialInstallPath)
        Else
            Dim lstrPathDef As String = vstrPath.Replace("[EC]", CfgUser.IniGetPathDef)
            If vstrPath = "[EC]\Programmi" OrElse Ini = "" Then Return lstrPathDef
            ' The trailing slash is removed because PathCurr adds one back.
            Return RemoveSlash(IniGet(Ini, "PERCORSI", "INSTALLAZIONE", lstrPathDef))
        End If
    End Function
    ''' <summary>
    ''' Same scheme as IniGetPathStd, but uses the archive folder and the ARCHIVIUT key.
    ''' </summary>
    Private Function IniGetPathArc(ByVal vstrPath As String) As String
        If CfgUser.Status = CfgUser.eGlobalState.Trial Then
            Return vstrPath.Replace("[EA]", GetTrialInstallPath)
        Else
            Dim lstrPathDef As String = vstrPath.Replace("[EA]", RemoveSlash(CfgUser.IniGetArch))
            If Ini = "" Then Return lstrPathDef
            Return RemoveSlash(IniGet(Ini, "PERCORSI", "ARCHIVIUT", lstrPathDef))
        End If
    End Function
    ''' <summary>
    ''' Reads the user-data path from the IniUsKey entry, or from ARCHIVIUT when IniUsKey is empty,
    ''' with the expanded PathUs as fallback. For IniType 1, a stored "...\Dati" with INSTALLAZIONE
    ''' "C:\App\" resolves to "C:\App\Dati".
    ''' </summary>
    Public Function IniGetPathUs() As String
        Dim lstrPathUsDef As String = PathUs.Replace("[EA]", RemoveSlash(CfgUser.IniGetArch))
        If IniType = 2 Then Return lstrPathUsDef
        Dim lstrPathUs As String = RemoveSlash(IniGet(Ini, "PERCORSI", If(IniUsKey = "", "ARCHIVIUT", IniUsKey), lstrPathUsDef))
        If IniType = 1 AndAlso lstrPathUs.StartsWith("...\") Then
            lstrPathUs = lstrPathUs.Replace("...\", IniGet(Ini, "PERCORSI", "INSTALLAZIONE", ""))
        End If
        Return lstrPathUs
    End Function
    ''' <summary>
    ''' Does the reverse of IniGetPathUs, and only for IniType 1 with a non-empty PathUs. A new path
    ''' under the install folder is stored relatively, so install "C:\App\" with new path
    ''' "C:\App\Dati" writes "...\Dati\".
    ''' </summary>
    Public Sub IniSetPathUs(ByVal vstrNewPath As String)
        If PathUs.Length > 0 Then
            If IniType = 1 Then
                Dim lstrPathUs As String = PathUs.Replace("[EA]", RemoveSlash(vstrNewPath))
                Dim lstrFileIni As String = WinDir & Ini
                Dim lstrPathInst As String = IniGet(Ini, "PERCORSI", "INSTALLAZIONE", "")
                If lstrPathInst.Length > 0 Then
                    If vstrNewPath.StartsWith(lstrPathInst) Then
                        lstrPathUs = PathUs.Replace("[EA]", RemoveSlash("...\" & vstrNewPath.Substring(lstrPathInst.Length).TrimEnd("\"c)))
                    End If
                End If
                IniSet(lstrFileIni, "PERCORSI", If(IniUsKey = "", "ARCHIVIUT", IniUsKey), AddSlash(lstrPathUs))
            End If
        End If
    End Sub
#End Region
#Region "Proprietà runtime REPEATER"
    ''' <summary>
    ''' Returns the item itself so a repeater bound to Value receives the whole object. Assignments
    ''' are ignored.
    ''' </summary>
    <ScriptIgnore()> Property Value As Item
        Get
            Return Me
        End Get
        Set(ByVal vobjValue As Item)
        End Set
    End Property
    ''' <summary>
    ''' Requires Weight above 1 and a deploy date already reached.
    ''' </summary>
    <ScriptIgnore()> ReadOnly Property Downloadable As Boolean
        Get
            Return Weight > 1 AndAlso Deploy <= CfgUser.DateNow
        End Get
    End Property
    ''' <summary>
    ''' True for zero-weight items deployed on or before CfgUser.DateMin.
    ''' </summary>
    <ScriptIgnore()> ReadOnly Property Obsolete As Boolean
        Get
            Return Weight = 0 AndAlso Deploy <= CfgUser.DateMin
        End Get
    End Property
    ''' <summary>
    ''' True while the deploy date is still in the future relative to CfgUser.DateNow.
    ''' </summary>
    <ScriptIgnore()> ReadOnly Property PreSellable As Boolean
        Get
            Return Deploy > CfgUser.DateNow
        End Get
    End Property
#End Region
End Class
