' Builds the install, upgrade, purchase, trial, key and guide lists for one user configuration,
' loaded by ReadUserCfg from a Base64 file holding JSON. ComputeModules must run first: it
' resolves the owned modules and their transitive dependencies into mlstModules, flags the newest
' deployed version of each module as Upper, and fills mlstTrial. ComputeKey and
' ComputeTrialToInstall fill the key lists and narrow the trial list. The Items getters then
' filter and sort those lists, and many of them call ModulesRefreshState, which sets each Item's
' State by probing setup files on disk. The shared Status picks the list Items returns and applies
' to every instance; some methods switch it briefly and then restore it. Folder paths come from an
' INI file under the common program files folder, section PERCORSI, through the IniGet and IniSet
' helpers.
Imports System.Web.Script.Serialization
Imports System.Security.Cryptography

<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Public Class CfgUser

    ''' <summary>
    ''' Chooses which list the Items property builds. The value is held in the shared Status
    ''' property, so it is common to every CfgUser instance in the process.
    ''' </summary>
    Public Enum eGlobalState
        Start
        Trial
        Upgrade
        Modules
        Store
        Guide
        Keys
        Reinstal
    End Enum
    ''' <summary>
    ''' Line code of the auxiliary line. Lines takes its Major-0 items as the list of lines, and
    ''' many filters below treat items on this line differently from ordinary modules.
    ''' </summary>
    Public Const LINEA_AUX As String = "99_X"
    ''' <summary>
    ''' Module code of the menu module. ItemsTrialToInstall and ComputeToReInstall drop it, and
    ''' ItemsTrialCheckMenu looks it up.
    ''' </summary>
    Public Const MOD_MENU As String = "_1Men"
    ''' <summary>
    ''' JavaScriptSerializer fills only the public instance members without ScriptIgnore, Utente
    ''' through ModFileExt, from the configuration JSON. Everything private, shared or marked
    ''' ScriptIgnore is rebuilt at run time.
    ''' </summary>
    Public Property Utente As String = ""
    Public Property Descr As String = ""
    Public Property Indir As String = ""
    Public Property NumLic As Integer = 0
    Public Property SumLic As Integer = 0
    ''' <summary>
    ''' Expired and AlmostExpired add 30 and 10 days to this date. With the Date.MinValue default,
    ''' both are True.
    ''' </summary>
    Public Property Validita As Date = Date.MinValue

    ''' <summary>
    ''' Ownership rows with Modulo, Major, DeliveryDate and rental data. Modules removes duplicate
    ''' rows and expired rentals from this list in place before anything joins it.
    ''' </summary>
    Public Property ModUser As New List(Of User)
    ''' <summary>
    ''' Catalogue of every module version. All joins in this class match it to User rows on the pair
    ''' Modulo and Major, and catalogue items are mutated (State, Checked, Buyed) by many of the
    ''' getters.
    ''' </summary>
    Public Property ModItem As New List(Of Item)
    ''' <summary>
    ''' Each row says that a module at Major replaces the same module at MajorOld.
    ''' ModuleClearOvewrite and ComputeUsFilesImport read it.
    ''' </summary>
    Public Property ModOverWr As New List(Of OverWr)
    ''' <summary>
    ''' Dependency rows: module Modulo at Major needs Need at NeedMajor, optionally when NeedOption
    ''' is set. ModuleNewDepend expands them.
    ''' </summary>
    Public Property ModDepend As New List(Of Depend)
    ''' <summary>
    ''' Extra dependency rows read only by ModuleDependFromTrial, and only for trial installs.
    ''' </summary>
    Public Property ModDepTrial As New List(Of Depend)
    ''' <summary>
    ''' Per-module data files. An entry ending in a backslash names a folder. The export, import and
    ''' no-uninstall lists read these rows.
    ''' </summary>
    Public Property ModUsFiles As New List(Of UsFile)
    Public Property ModFileExt As New List(Of FileExt)
    <ScriptIgnore()> Public Shared Property Status As eGlobalState = eGlobalState.Start
    ''' <summary>
    ''' Filled from Lines by Modules and ComputeTrialToInstall. ItemsGuide iterates it, so the guide
    ''' list has no line modules until one of those has run.
    ''' </summary>
    <ScriptIgnore()> Public Shared Property ItemLines As New List(Of Item)
    ''' <summary>
    ''' Resolved owned modules produced by ComputeModules. The start, install, reinstall, purchase
    ''' and user-file methods all filter this list.
    ''' </summary>
    Private mlstModules As New List(Of Item)
    ''' <summary>
    ''' Trial candidates built by ComputeModules from ItemsTrialSetup and replaced by
    ''' ComputeTrialToInstall.
    ''' </summary>
    Private mlstTrial As New List(Of Item)
    ''' <summary>
    ''' Key strings stored by ComputeKey and returned as given by HWKeys. The field stays Nothing
    ''' until ComputeKey runs.
    ''' </summary>
    Private mastrKey As String() = Nothing
    ''' <summary>
    ''' Filled by ComputeKey. ItemsKeyNorm and ItemsKeyDemo return these lists themselves, so a
    ''' caller that changes them changes this state.
    ''' </summary>
    Private mlstItemsKeyNorm As New List(Of Item)
    Private mlstItemsKeyDemo As New List(Of Item)
    <ScriptIgnore()> Public Shared Property UserNull As String = ""
    ''' <summary>
    ''' Evaluated once, when the type is first used: the application folder followed by \Setups.
    ''' </summary>
    <ScriptIgnore()> Public Shared Property IniGetSetupDef As String = My.Application.Info.DirectoryPath & "\Setups"
    ''' <summary>
    ''' When False, the install views keep only items whose setup file the last refresh found on
    ''' disk (State Downloaded).
    ''' </summary>
    <ScriptIgnore()> Public Property Connesso As Boolean = False
    ''' <summary>
    ''' Widens ItemsUserInstall to every upgradable item. It also makes ItemsUserReInstallChecked
    ''' close the selection over its dependencies.
    ''' </summary>
    <ScriptIgnore()> Public Property AllSetups As Boolean = False
    ''' <summary>
    ''' Makes the Start view show the previous-versions separator row without the items under it.
    ''' </summary>
    <ScriptIgnore()> Public Property HidePrev As Boolean = False

    ''' <summary>
    ''' Each branch works on a freshly built list, so the separator rows never end up in a cached
    ''' list. The separators are new Item objects carrying a number plus Italian and English
    ''' captions.
    ''' </summary>
    <ScriptIgnore()> Public ReadOnly Property Items() As List(Of Item)
        Get
            Dim lstItems As New List(Of Item)
            Dim lstItemsPrevious As New List(Of Item)
            Select Case Status
                Case eGlobalState.Start
                    ' ItemsToStartLast and ItemsToStartPrevious each call ItemsToStart, so the
                    ' file-state refresh runs twice for this view.
                    lstItems = ItemsToStartLast
                    lstItemsPrevious = ItemsToStartPrevious
                    If lstItemsPrevious.Count > 0 Then
                        ' The separator's first argument is 2 when HidePrev is set and 1
                        ' otherwise. The separator is added only when at least one previous
                        ' version exists.
                        lstItems.Add(New Item(If(HidePrev, 2, 1), "Versioni precedenti", "Previuos versions"))
                        If Not HidePrev Then lstItems.AddRange(lstItemsPrevious)
                    End If
                Case eGlobalState.Upgrade
                    lstItems = ItemsUserInstall
                Case eGlobalState.Reinstal
                    lstItems = ItemsUserReInstall
                Case eGlobalState.Modules
                    lstItems = ItemsUserOrdered
                Case eGlobalState.Store
                    lstItems = ItemsUserToBuy
                Case eGlobalState.Guide
                    lstItems = ItemsGuide
                Case eGlobalState.Keys
                    ' ToList copies the cached key lists. Without it, the separator and the demo
                    ' rows would be appended to mlstItemsKeyNorm itself.
                    lstItems = ItemsKeyNorm.ToList
                    lstItemsPrevious = ItemsKeyDemo.ToList
                    If lstItemsPrevious.Count > 0 Then
                        lstItems.Add(New Item(3, "Versioni DEMO", "DEMO Versions"))
                        lstItems.AddRange(lstItemsPrevious)
                    End If
                Case eGlobalState.Trial
                    ' ItemsTrialInstalled switches Status to Trial while it filters and then
                    ' restores Trial, the value it already has here.
                    lstItems = ItemsTrialInstalled
                    lstItemsPrevious = ItemsTrialInstallable
                    If lstItemsPrevious.Count > 0 Then
                        lstItems.Add(New Item(3, "Installazioni TRIAL", "TRIAL Installations"))
                        lstItems.AddRange(lstItemsPrevious)
                    End If
            End Select

            Return lstItems
        End Get
    End Property
    ''' <summary>
    ''' Refreshes the file states of the resolved modules. It then keeps every version that was
    ''' found and is either module "70" or an ordinary item, meaning one not on the auxiliary line
    ''' and not Auxil.
    ''' </summary>
    <ScriptIgnore()> Public ReadOnly Property ItemsToStart() As List(Of Item)
        Get
            'refresh stato item
            'prendo tutti i check e i bloccanti
            Dim lstItems As IEnumerable(Of Item) = ModulesRefreshState(mlstModules)
            Return lstItems.Where(Function(objItem As Item) _
                   objItem.Version <> Item.eItemVer.NotFound AndAlso _
                  (objItem.Modulo = "70" OrElse (objItem.Linea <> LINEA_AUX AndAlso _
                   Not objItem.Auxil))).ToList
        End Get
    End Property
    ''' <summary>
    ''' Upper is set by ComputeModules on the highest deployed, not outdated version of each module.
    ''' This getter and the next split ItemsToStart into those versions and all the others.
    ''' </summary>
    <ScriptIgnore()> Public ReadOnly Property ItemsToStartLast() As List(Of Item)
        Get
            Dim lstItems As List(Of Item) = ItemsToStart
            Return lstItems.Where(Function(objItem As Item) objItem.Upper).ToList
        End Get
    End Property
    <ScriptIgnore()> Public ReadOnly Property ItemsToStartPrevious() As List(Of Item)
        Get
            Dim lstItems As List(Of Item) = ItemsToStart
            Return lstItems.Where(Function(objItem As Item) Not objItem.Upper).ToList
        End Get
    End Property
    ''' <summary>
    ''' Uses State as it stands, without a refresh. Keeps downloadable items that are below
    ''' SameOrBigger and did not end in a download or install error.
    ''' </summary>
    <ScriptIgnore()> Public ReadOnly Property ItemsAtEndDownInstall() As List(Of Item)
        Get

            Return mlstModules.Where(Function(objItem As Item) _
                    objItem.State <> Item.eItemState.DownError AndAlso _
                    objItem.State <> Item.eItemState.InstError AndAlso _
                    objItem.Version < Item.eItemVer.SameOrBigger AndAlso _
                    objItem.Downloadable).ToList
        End Get
    End Property
    ''' <summary>
    ''' Upgrade candidates: refreshed items with State below Installed, Version below SameOrBigger
    ''' and Downloadable set. ItemsUserInstall and ItemsUserInstallChecked start from this list.
    ''' </summary>
    <ScriptIgnore()> Public ReadOnly Property ItemsUserToUpd() As List(Of Item)
        Get
            'refresh stato item
            'solo i check e i bloccanti
            Dim lstModulesRefreshed As IEnumerable(Of Item) = ModulesRefreshState(mlstModules)
            Return lstModulesRefreshed.Where(Function(objItem As Item) _
                  objItem.State < Item.eItemState.Installed AndAlso _
                  objItem.Version < Item.eItemVer.SameOrBigger AndAlso _
                  objItem.Downloadable).ToList
        End Get
    End Property
    <ScriptIgnore()> Public ReadOnly Property ItemsUserToBuy() As List(Of Item)
        Get
            'refresh stato item

            Dim lstModulesRefreshed As IEnumerable(Of Item) = ModulesRefreshState(mlstModules)
            ' The identity Select only hands the refreshed sequence on. ItemsUserToBuyFx picks its
            ' offers mostly from ModItem and ModUser.
            Return ItemsUserToBuyFx(lstModulesRefreshed.Select(Function(objItem) objItem))
        End Get
    End Property
    <ScriptIgnore()> Public ReadOnly Property ItemsUserInstall() As List(Of Item)
        Get
            'mi prendo solo i moduli in update
            Dim lstItems As IEnumerable(Of Item) = _
                ItemsUserToUpd.OrderByDescending(Function(objItem As Item) objItem.Buyed) _
                .ThenBy(Function(objItem As Item) objItem.Linea) _
                .ThenBy(Function(objItem As Item) objItem.Modulo) _
                .ThenByDescending(Function(objItem As Item) objItem.Major)

            ' Online without AllSetups, the list offers latest versions, items whose Version is
            ' Lower, and auxiliary-line items at NewerMaj. Offline, it offers only items whose
            ' setup file is already on disk.
            If Connesso Then
                If AllSetups Then
                    Return lstItems.ToList
                Else
                    Return lstItems.Where(Function(o) o.Upper OrElse _
                                                      o.Version = Item.eItemVer.Lower OrElse _
                                                      (o.Version = Item.eItemVer.NewerMaj AndAlso o.Linea = LINEA_AUX)).ToList
                End If
            Else
                Return lstItems.Where(Function(o) o.State = Item.eItemState.Downloaded).ToList
            End If
        End Get
    End Property
    <ScriptIgnore()> Public ReadOnly Property ItemsUserReInstall() As List(Of Item)
        Get
            'refresh stato item
            'prendo solo i moduli installati o da aggiornare 
            Dim lstModulesRefreshed As IEnumerable(Of Item) = ModulesRefreshState(mlstModules, True)
            For Each objItem In lstModulesRefreshed
                objItem.Checked = False
            Next

            Return lstModulesRefreshed.Where(Function(objItem As Item) _
                  objItem.Version = Item.eItemVer.SameOrBigger AndAlso objItem.Downloadable).ToList
        End Get
    End Property
    ''' <summary>
    ''' Reads the Checked flags set after ItemsUserReInstall cleared them. Without AllSetups, the
    ''' selection is returned as is, with no dependencies added.
    ''' </summary>
    <ScriptIgnore()> Public ReadOnly Property ItemsUserReInstallChecked() As List(Of Item)
        Get
            'prendo solo i moduli installati o da aggiornare checkati
            Dim lstItems As IEnumerable(Of Item) = mlstModules.Where(Function(objItem As Item) _
                 objItem.Version = Item.eItemVer.SameOrBigger AndAlso _
                objItem.Downloadable AndAlso objItem.Checked)
            If AllSetups Then
                Return ComputeToReInstall(lstItems).ToList
            Else
                Return lstItems.ToList
            End If
        End Get
    End Property
    <ScriptIgnore()> Public ReadOnly Property ItemsUserInstallChecked() As List(Of Item)
        Get
            'mi prendo solo i moduli in update
            Dim lstItems As IEnumerable(Of Item) = ItemsUserToUpd.Where(Function(objI) _
                                               (objI.Checked AndAlso objI.Linea <> LINEA_AUX) OrElse _
                                               (objI.Version > Item.eItemVer.NotFound AndAlso objI.Version < Item.eItemVer.SameOrBigger AndAlso objI.Linea = LINEA_AUX))

            ' ComputeToInstall reads Checked into a list before ModuleWithoutInst clears Checked
            ' on all of ModItem. It then sets Checked on the items it returns, so afterwards
            ' Checked reflects the expanded set.
            lstItems = ComputeToInstall(lstItems, False)
            'punto su solo i moduli scaricati o scaricabili
            lstItems = lstItems.Where(Function(objI) objI.Version < Item.eItemVer.SameOrBigger AndAlso _
                                                   objI.Downloadable)
            If Connesso Then
                Return lstItems.ToList
            Else
                Return lstItems.Where(Function(o) o.State = Item.eItemState.Downloaded).ToList
            End If
        End Get
    End Property
    ''' <summary>
    ''' Like ItemsUserInstallChecked, but it starts from every downloadable resolved module, current
    ''' ones included. The expanded result is not filtered by Version, State or Connesso.
    ''' </summary>
    <ScriptIgnore()> Public ReadOnly Property ItemsUserForCD() As List(Of Item)
        Get
            'prendo tutti gli item acquistati o scaricati(attenzione pincibailità se all Setups
            Dim lstModulesRefreshed As IEnumerable(Of Item) = ModulesRefreshState(mlstModules)
            lstModulesRefreshed = lstModulesRefreshed.Where(Function(objItem) _
                (objItem.Downloadable)).ToList
            lstModulesRefreshed = lstModulesRefreshed.Where(Function(objI) _
                                               (objI.Checked AndAlso objI.Linea <> LINEA_AUX) OrElse _
                                               (objI.Linea = LINEA_AUX))
            Return ComputeToInstall(lstModulesRefreshed, False).ToList
        End Get
    End Property
    <ScriptIgnore()> Public ReadOnly Property ItemsUserAll() As List(Of Item)
        Get
            'refresh stato item
            'mostro solo gi item scarichiabili
            Dim lstModulesRefreshed As IEnumerable(Of Item) = ModulesRefreshState(mlstModules)
            ' Sorted by line, module and newest Major. Downloadable ordinary items are always
            ' kept; auxiliary-line items are kept only while their State is None or Downloaded.
            Dim lstItems = lstModulesRefreshed.OrderBy(Function(objItem) objItem.Linea) _
                                       .ThenBy(Function(objItem) objItem.Modulo) _
                                       .ThenByDescending(Function(objItem) objItem.Major)
            Return lstItems.Where(Function(objItem) objItem.Downloadable AndAlso _
                                  (objItem.State = Item.eItemState.None OrElse _
                                   objItem.State = Item.eItemState.Downloaded OrElse _
                                   objItem.Linea <> LINEA_AUX)).ToList
        End Get
    End Property
    ''' <summary>
    ''' The Modules view: ItemsUserAll without any auxiliary-line item.
    ''' </summary>
    <ScriptIgnore()> Public ReadOnly Property ItemsUserOrdered() As List(Of Item)
        Get
            Dim lstItems = ItemsUserAll
            Return lstItems.Where(Function(objItem) objItem.Linea <> LINEA_AUX).ToList
        End Get
    End Property
    ''' <summary>
    ''' Latest catalogue versions of modules the user has no resolved entry for, with refreshed file
    ''' states. Building the exclusion set also refreshes mlstModules through ItemsUserAll.
    ''' </summary>
    <ScriptIgnore()> Public ReadOnly Property ItemsNew() As List(Of Item)
        Get
            Dim lstModx = ModulesToInstal()

            Return ModulesRefreshState(lstModx).ToList
        End Get
    End Property
    ''' <summary>
    ''' The list of lines: the Major-0 items on the auxiliary line, ordered by Modulo. Modules and
    ''' ComputeTrialToInstall copy it into the shared ItemLines.
    ''' </summary>
    <ScriptIgnore()> Public ReadOnly Property Lines() As List(Of Item)
        Get
            Return ModItem.Where(Function(objItem As Item) _
                                 objItem.Major = 0 AndAlso _
                                 objItem.Linea = LINEA_AUX) _
                                 .OrderBy(Function(objItem As Item) objItem.Modulo).ToList
        End Get
    End Property
    ''' <summary>
    ''' Default property, so cfg(strLine) returns that line's items at their Last major, ordered by
    ''' Modulo. The ThenByDescending only orders rows that share a Modulo.
    ''' </summary>
    <ScriptIgnore()> Default Public ReadOnly Property LineModules(vstrLine As String) As List(Of Item)
        Get
            Return ModItem.Where(Function(objItem As Item) _
                                 objItem.Linea = vstrLine AndAlso _
                                          objItem.Major = objItem.Last) _
                                 .OrderBy(Function(objItem As Item) objItem.Modulo) _
                                 .ThenByDescending(Function(objItem As Item) objItem.Major).ToList
        End Get
    End Property
    ''' <summary>
    ''' Same filter as LineModules, restricted to items with a KeyBit. These are the items that have
    ''' a slot in the strings read by ComputeKey and AppsAbilAny.
    ''' </summary>
    Public ReadOnly Property LineKeys(vstrLine As String) As List(Of Item)
        Get
            Return ModItem.Where(Function(objItem As Item) _
                                                             objItem.Linea = vstrLine AndAlso _
                                                             objItem.KeyBit > 0 AndAlso _
                                                          objItem.Major = objItem.Last) _
                                                             .OrderBy(Function(objItem As Item) objItem.Modulo).ToList
        End Get
    End Property
    ''' <summary>
    ''' Collects the latest items of every line in ItemLines that have a help PDF. It then adds two
    ''' fixed entries, module 4Arc and module _P, each only when HelpName finds its file.
    ''' </summary>
    <ScriptIgnore()> Public ReadOnly Property ItemsGuide() As List(Of Item)
        Get
            Dim lstItems As New List(Of Item)

            For Each objLine In ItemLines
                ' The line item's Sigla is the line code passed to the default LineModules
                ' property.
                For Each objModule In LineModules(objLine.Sigla)
                    If HelpName(objModule.Modulo) <> "" Then
                        lstItems.Add(objModule)
                    End If
                Next
            Next
            Dim objItem As New Item
            objItem.Modulo = "4Arc"
            objItem.Sigla = "EC Aux"
            objItem.Descr = My.Resources.strCfgDesc00
            If HelpName(objItem.Modulo) <> "" Then
                lstItems.Add(objItem)
            End If
            objItem = New Item
            objItem.Modulo = "_P"
            objItem.Sigla = "EC Utl"
            objItem.Descr = My.Resources.strCfgDesc01
            If HelpName(objItem.Modulo) <> "" Then
                lstItems.Add(objItem)
            End If
            Return lstItems
        End Get
    End Property
    ''' <summary>
    ''' Trial items off the auxiliary line, sorted by line and module. They are returned as Clone
    ''' results with Buyed and Checked set to False.
    ''' </summary>
    <ScriptIgnore()> Public ReadOnly Property ItemsTrialSetup() As List(Of Item)
        Get
            Dim lstBC As New List(Of Item)
            For Each objI As Item In ModItem.Where(Function(o) o.Trial AndAlso o.Linea <> LINEA_AUX) _
            .OrderBy(Function(o) o.Linea) _
            .ThenBy(Function(o) o.Modulo)
                Dim obj As Item = objI.Clone
                obj.Buyed = False
                obj.Checked = False
                lstBC.Add(obj)
            Next
            Return lstBC
        End Get
    End Property
    <ScriptIgnore()> Public ReadOnly Property ItemsTrialInstalled() As List(Of Item)
        Get
            Dim lstBC As New List(Of Item)
            Dim eStatus As eGlobalState

            eStatus = Status()
            ' The filter runs with Status set to Trial and the caller's Status is put back
            ' afterwards. ToList forces the Where to run before the restore; a deferred query
            ' would run later under the old Status.
            Status = eGlobalState.Trial
            lstBC = mlstTrial.Where(Function(o) o.Version >= Item.eItemVer.Lower).ToList
            Status = eStatus
            Return lstBC
        End Get
    End Property
    <ScriptIgnore()> Public ReadOnly Property ItemsTrialInstallable() As List(Of Item)
        Get
            ' Downloadable trial items below Lower, evaluated under the current Status, unlike
            ' ItemsTrialInstalled.
            Return mlstTrial.Where(Function(o) o.Version < Item.eItemVer.Lower AndAlso _
                                   o.Downloadable).ToList
        End Get
    End Property
    <ScriptIgnore()> Public ReadOnly Property ItemsTrialToInstall() As List(Of Item)
        Get
            ' Auxiliary trial items stay until SameOrBigger, other items only below Lower.
            ' The menu module is always excluded.
            Return mlstTrial.Where(Function(o) ((o.Auxil AndAlso o.Version < Item.eItemVer.SameOrBigger) OrElse _
                                               (Not o.Auxil AndAlso o.Version < Item.eItemVer.Lower)) AndAlso _
                                               o.Modulo <> MOD_MENU).ToList
        End Get
    End Property
    <ScriptIgnore()> Public ReadOnly Property ItemsKeyNorm() As List(Of Item)
        Get
            ' Returns the cached list itself, not a copy. ItemsKeyDemo does the same.
            Return mlstItemsKeyNorm
        End Get
    End Property
    <ScriptIgnore()> Public ReadOnly Property ItemsKeyDemo() As List(Of Item)
        Get
            Return mlstItemsKeyDemo
        End Get
    End Property
    <ScriptIgnore()> Public ReadOnly Property HWKeys() As String()
        Get
            Return mastrKey
        End Get
    End Property
    <ScriptIgnore()> Public ReadOnly Property Expired() As Boolean
        Get
            ' Validita plus 30 days is compared with DateNow, which is today at 23:00. A Validita
            ' of exactly 30 days ago at midnight gives today 00:00, which is before 23:00, so
            ' Expired is already True.
            Return DateAdd(DateInterval.Day, 30, Validita) < DateNow
        End Get
    End Property
    <ScriptIgnore()> Public ReadOnly Property AlmostExpired() As Boolean
        Get
            ' Same test with 10 days, so every expired configuration is also almost expired.
            Return DateAdd(DateInterval.Day, 10, Validita) < DateNow
        End Get
    End Property
    <ScriptIgnore()> Public ReadOnly Property AppsAbil() As String
        Get
            ' Two-letter codes for the owned non-rental modules; AppsAbilRental does the same for
            ' rental rows. See AppsAbilAny.
            Return AppsAbilAny(False)
        End Get
    End Property
    <ScriptIgnore()> Public ReadOnly Property AppsAbilRental() As String
        Get
            Return AppsAbilAny(True)
        End Get
    End Property
    <ScriptIgnore()> Public ReadOnly Property IsNotUser() As Boolean
        Get
            ' True when no ownership rows were loaded, or all of them were removed by Modules.
            Return ModUser.Count = 0
        End Get
    End Property
    <ScriptIgnore()> Public Shared ReadOnly Property DateMin() As Date
        Get
            ' Floor date: ModuleOrdered and ModuleClearDouble only consider ownership rows whose
            ' DeliveryDate is later than this.
            Return New Date(1984, 12, 31)
        End Get
    End Property
    <ScriptIgnore()> Public Shared ReadOnly Property DateNow() As Date
        Get
            ' Stands in for the current moment in expiry and deployment checks. Anything dated
            ' earlier today, including a Deploy date at midnight today, already counts as reached.
            Return New Date(Today.Year, Today.Month, Today.Day, 23, 0, 0)
        End Get
    End Property
    ''' <summary>
    ''' Looks up the menu module in ModItem with Status set to Upgrade and reports whether its
    ''' Version is below SameOrBigger. If there is no menu item, it returns False; the previous
    ''' Status is restored in both cases.
    ''' </summary>
    Public Function ItemsTrialCheckMenu() As Boolean
        Dim eStatus As eGlobalState
        Dim bln As Boolean

        eStatus = Status()
        Status = eGlobalState.Upgrade
        bln = False
        Dim objItem = ModItem.Where(Function(o) o.Modulo = MOD_MENU).FirstOrDefault
        If objItem IsNot Nothing Then
            bln = objItem.Version < Item.eItemVer.SameOrBigger
        End If
        Status = eStatus
        Return bln
    End Function
    ''' <summary>
    ''' Returns an empty string when Utente is blank. Otherwise it returns two characters per owned
    ''' module that has a key slot, in the key order of the grouped ownership dictionary.
    ''' </summary>
    Private Function AppsAbilAny(vblnRental As Boolean) As String
        If Utente.Trim.Length = 0 Then
            Return ""
        Else
            Dim strApps As String = ""
            Try
                ' ToDictionary throws if two keyed items at their Last major share a Modulo. The
                ' Catch then returns the empty string built so far.
                Dim lstKeys As Dictionary(Of String, Byte) = ModItem.Where(Function(objItem) objItem.KeyBit > 0 AndAlso _
                                                                               objItem.Major = objItem.Last) _
                                                                    .ToDictionary(Function(objI) objI.Modulo, _
                                                                                  Function(objI) objI.KeyBit)
                ' Takes the user's rows of the requested rental kind, groups them by module and
                ' keeps the highest Major owned for each.
                Dim lstUserGroups = ModUser.Where(Function(objU As User) objU.Rental = vblnRental) _
                               .GroupBy(Function(objU As User) objU.Modulo, _
                                        Function(Modulo As String, objGrp As IEnumerable(Of User)) New With _
                                            {.Modulo = Modulo, _
                                             .objGrp = objGrp}) _
                                              .ToDictionary(Function(o) o.Modulo, _
                                                         Function(o) o.objGrp.Max(Function(u) u.Major))
                ' Each owned module with a key slot adds a letter pair. KeyBit 2 gives Chr(2 + 65
                ' - 1) = "B" and a Major of 3 gives Chr(3 + 101 - 1) = "g", so the pair is "Bg".
                For Each kvCurr As KeyValuePair(Of String, Byte) In lstUserGroups
                    If lstKeys.Keys.Contains(kvCurr.Key) Then
                        strApps += Chr(lstKeys(kvCurr.Key) + Asc("A") - 1)
                        strApps += Chr(kvCurr.Value + Asc("e") - 1)
                    End If
                Next
            Catch ex As Exception

            End Try
            Return strApps
        End If
    End Function
    ''' <summary>
    ''' Stores the key strings and rebuilds both key lists. An item goes into the normal list when
    ''' vstrVersN holds its Major in its KeyBit slot, and into the demo list when vstrVersD does;
    ''' one item can be in both.
    ''' </summary>
    Public Sub ComputeKey(ByVal vstrVersN As String, ByVal vstrVersD As String, ByVal vastrKey As String())
        Dim lstItem As Item

        mastrKey = vastrKey


        mlstItemsKeyNorm.Clear()
        mlstItemsKeyDemo.Clear()
        For Each objI As Item In ModItem.OrderBy(Function(o) o.Linea) _
                                       .ThenBy(Function(o) o.Modulo)
            lstItem = objI
            If lstItem.KeyBit > 0 Then
                If AppVers(lstItem.KeyBit, vstrVersN) = lstItem.Major Then
                    mlstItemsKeyNorm.Add(lstItem)
                End If
                If AppVers(lstItem.KeyBit, vstrVersD) = lstItem.Major Then
                    mlstItemsKeyDemo.Add(lstItem)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Reads the two-digit number in slot vbytPrg. For vbytPrg 3, Mid takes characters 5 and 6, so
    ''' "010203" yields "03" and returns 3. A string shorter than 6 characters gives 0, and CByte
    ''' throws if the pair is not a number.
    ''' </summary>
    Private Function AppVers(ByVal vbytPrg As Byte, ByVal vstrApps As String) As Byte
        If vstrApps.Length >= vbytPrg * 2 Then
            Return CByte(Mid(vstrApps, vbytPrg * 2 - 1, 2))
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Resolves the owned modules, marks all of them Buyed, and flags the newest deployed version
    ''' of each module as Upper and, unless skipped, as Checked. It then rebuilds the trial list.
    ''' The argument lists module versions the caller does not want installed.
    ''' </summary>
    Public Sub ComputeModules(ByVal vastrModNoInstal As String())
        Dim lstModulesUser As List(Of User)

        mlstModules = Modules(vastrModNoInstal)
        lstModulesUser = New List(Of User)
        ' An empty array, or one whose first entry is empty, skips nothing. Each entry is module,
        ' "v", major, so "ABv2" becomes a User for module AB at Major 2.
        If vastrModNoInstal.Length > 0 AndAlso vastrModNoInstal(0).Length > 0 Then
            For bytI As Integer = 0 To UBound(vastrModNoInstal)
                If vastrModNoInstal(bytI).Length > 0 Then
                    Dim lstI() As String = vastrModNoInstal(bytI).Split("v"c)
                    lstModulesUser.Add(New User(lstI(0), CByte(lstI(1))))
                End If
            Next
        End If
        ' Keeps, per module, the deployed item with the highest Major. Auxiliary-line items and
        ' items whose Deploy date is after DateNow never qualify.
        Dim dctItemLast As Dictionary(Of String, Item) = New Dictionary(Of String, Item)

        For Each objItem In mlstModules
            objItem.Buyed = True
            If objItem.Linea <> LINEA_AUX AndAlso
               objItem.Deploy <= DateNow Then
                If dctItemLast.ContainsKey(objItem.Modulo) Then
                    'è già nel dizionario (più versioni stesso modulo):
                    If dctItemLast(objItem.Modulo).Major < objItem.Major Then
                        'se la versione in dizionario è minore sostituisco 
                        dctItemLast(objItem.Modulo) = objItem
                    End If
                Else
                    'se non è nel dizionario 
                    dctItemLast.Add(objItem.Modulo, objItem)
                End If
            End If
        Next

        For Each objItemLast In dctItemLast.Values
            ' An outdated latest version gets neither Upper nor the pre-selection.
            If Not objItemLast.Outdated Then
                objItemLast.Upper = True

                ' Copies the loop variable into a local so the lambda below captures this
                ' iteration's item.
                Dim iXXX = objItemLast
                'questa versione è già stata eliminta?
                If lstModulesUser.Where(Function(objN) _
                                        iXXX.Modulo = objN.Modulo AndAlso _
                                        iXXX.Major = objN.Major).Count = 0 Then
                    objItemLast.Checked = True
                End If
            End If
        Next
        Dim eStatus As eGlobalState

        eStatus = Status()
        Status = eGlobalState.Trial
        ' The trial list is refreshed and copied with Status set to Trial, then the caller's
        ' Status returns. ToList makes both steps run before the restore.
        mlstTrial = ModulesRefreshState(ItemsTrialSetup).ToList
        Status = eStatus
    End Sub
    ''' <summary>
    ''' Refreshes the shared line list, then replaces mlstTrial with its Checked items closed over
    ''' their dependencies. ItemsTrialSetup clears Checked, so only items checked after
    ''' ComputeModules are included, plus whatever ModuleWithoutInst adds.
    ''' </summary>
    Public Sub ComputeTrialToInstall()
        ItemLines = Lines
        mlstTrial = ComputeToInstall(mlstTrial, True).ToList

    End Sub
    ''' <summary>
    ''' Turns the Checked items of vlstItem into User rows, adds obsolete unowned modules, and
    ''' expands dependencies until nothing new appears. It then removes overwritten versions and
    ''' joins back to ModItem, marking the result Buyed and Checked with fresh file states.
    ''' </summary>
    Public Function ComputeToInstall(ByVal vlstItem As IEnumerable(Of Item), ByVal vblnTrial As Boolean) As IEnumerable(Of Item)
        Dim lstNew As List(Of User) = (From objItem As Item In vlstItem.Where(Function(objItem) objItem.Checked) _
                        Select New User With _
                           {.Modulo = objItem.Modulo, _
                            .Major = objItem.Major}).ToList

        'prendo dei moduli senza informazioni 
        lstNew.AddRange(ModuleWithoutInst())
        ' Trial mode first adds the ModDepTrial needs of the selection, one level only. The loop
        ' below then expands those rows like any other.
        If vblnTrial Then
            lstNew.AddRange(ModuleDependFromTrial(lstNew))
        End If
        Dim lstTempDepends = lstNew
        ' Each pass expands only the rows added by the previous pass, and a row is added only if
        ' it is not already in lstNew. The loop therefore ends once every reachable
        ' module-and-Major pair is present.
        Do
            lstTempDepends = ModuleNewDepend(lstTempDepends, lstNew, vblnTrial, True)
            lstNew.AddRange(lstTempDepends)
        Loop Until lstTempDepends.Count = 0
        ModuleClearOvewrite(lstNew)
        Dim lstOut As IEnumerable(Of Item)
        ' The trial order puts Auxil items first within each line, because Descending on a Boolean
        ' places True first. The normal order puts them last.
        If vblnTrial Then
            lstOut = From objItem As Item In ModItem _
                     Join objUser As User In lstNew _
                     On objItem.Modulo Equals objUser.Modulo And _
                        objItem.Major Equals objUser.Major _
                     Order By objItem.Linea, objItem.Auxil Descending, objItem.Modulo, objItem.Major _
                     Select objItem
        Else
            lstOut = From objItem As Item In ModItem _
                     Join objUser As User In lstNew _
                     On objItem.Modulo Equals objUser.Modulo And _
                        objItem.Major Equals objUser.Major _
                     Order By objItem.Linea, objItem.Auxil, objItem.Modulo, objItem.Major _
                     Select objItem
        End If

        ' lstOut is a deferred join over ModItem, so these flags land on the catalogue items
        ' themselves. Enumerating the returned sequence again yields the same objects.
        For Each objI In lstOut
            objI.Buyed = True
            objI.Checked = True
        Next

        Return ModulesRefreshState(lstOut)
    End Function
    ''' <summary>
    ''' Closes the given items over their dependencies, drops the menu module and overwritten
    ''' versions, and marks the matching catalogue items Checked. Unlike ComputeToInstall, it adds
    ''' no obsolete modules, sets no Buyed flag and does not refresh file states.
    ''' </summary>
    Public Function ComputeToReInstall(ByVal vlstItem As IEnumerable(Of Item)) As IEnumerable(Of Item)
        Dim lstNew As List(Of User)
        Dim lstModulesTemp As List(Of User)

        lstNew = (From objItem As Item In vlstItem _
                     Select New User With _
                          {.Modulo = objItem.Modulo, _
                           .Major = objItem.Major}).ToList
        lstModulesTemp = lstNew
        Do
            ' Same fixed-point loop as in ComputeToInstall. It stops when a pass finds no
            ' module-and-Major pair that is not already listed.
            lstModulesTemp = ModuleNewDepend(lstModulesTemp, lstNew, False, True)
            lstNew.AddRange(lstModulesTemp)
        Loop Until lstModulesTemp.Count = 0

        'rimozione menu individuazione lla lista per configurazione
        Dim lstUserMenu As List(Of User) = lstNew.Where(Function(o) o.Modulo = MOD_MENU).ToList
        For Each objU In lstUserMenu
            lstNew.Remove(objU)
        Next

        ModuleClearOvewrite(lstNew)
        Dim lstOut As IEnumerable(Of Item) = From objItem As Item In ModItem _
                                             Join objUser As User In lstNew _
                                             On objItem.Modulo Equals objUser.Modulo And _
                                                objItem.Major Equals objUser.Major _
                                             Order By objItem.Linea, objItem.Auxil, objItem.Modulo, objItem.Major _
                                             Select objItem
        For Each objI In lstOut
            objI.Checked = True
        Next

        Return lstOut
    End Function
    ''' <summary>
    ''' Works out the full set of module versions the user ends up with: owned and deployed rows,
    ''' the dependencies of owned rows not yet deployed, and obsolete modules. Overwritten versions
    ''' are removed and the set is expanded until closed. Matching catalogue items get BuyDate and
    ''' are returned sorted.
    ''' </summary>
    Private Function Modules(ByVal vastrModNoInstal As String()) As List(Of Item)
        Dim lstModUserDep As List(Of User)
        Dim lstModUserTemp As List(Of User)

        'tolgo gli eventuali utenti doppi
        ModuleClearDouble(ModUser)
        'calcolo le ultime versioni dei moduli
        For Each objItem In ModItem.Where(Function(o) o.IsVirtual)
            Dim lstUsersVirtual = ModUser.Where(Function(objU) objU.Modulo = objItem.Modulo)
            If lstUsersVirtual.Count > 0 Then
                'il modulo è acquistato in uno o più parti della tessera
                Dim bytCurr As Byte = lstUsersVirtual.Max(Function(o) o.Major)
                ' A virtual item records the highest Major owned for its module, or 0 when no row
                ' matches.
                objItem.VirtualVersMajor = bytCurr
            Else
                objItem.VirtualVersMajor = 0
            End If
        Next
        Dim lstModUser = ModuleOrdered()

        ' Rows whose catalogue item is already deployed count as owned. For rows not yet deployed,
        ' only their dependencies are brought in, not the rows themselves.
        lstModUserDep = (From objItem In lstModUser.Where(Function(objItem) objItem.Key.Deploy <= DateNow) _
                        Select objItem.Value).ToList
        lstModUserTemp = (From objItem In lstModUser.Where(Function(objItem) objItem.Key.Deploy > DateNow) _
                         Select objItem.Value).ToList
        lstModUserDep.AddRange(ModuleNewDepend(lstModUserTemp, lstModUserDep, False, False))
        lstModUserDep.AddRange(ModuleWithoutInst())
        ' Overwritten versions are dropped before the expansion so they contribute no needs. They
        ' are dropped again afterwards because the expansion can bring them back.
        ModuleClearOvewrite(lstModUserDep)

        'aggiungere tutte le dipendenze dei moduli per capire se sono aggiornabili
        Dim lstModTemp = lstModUserDep
        Do
            lstModTemp = ModuleNewDepend(lstModTemp, lstModUserDep, False, False)
            lstModUserDep.AddRange(lstModTemp)
        Loop Until lstModTemp.Count = 0

        ModuleClearOvewrite(lstModUserDep)

        ItemLines = Lines
        ' Each resolved catalogue item gets the DeliveryDate of its matching row as BuyDate; when
        ' several rows match, the last one joined wins.
        For Each objKV In From objItem In ModItem _
                          Join objUser In lstModUserDep _
                          On objItem.Modulo Equals objUser.Modulo And _
                             objItem.Major Equals objUser.Major _
                          Select New KeyValuePair(Of Item, User)(objItem, objUser)
            objKV.Key.BuyDate = objKV.Value.DeliveryDate
        Next
        ' Sorted by line, ordinary before Auxil items, module, and newest Major first.
        Return (From objItem In ModItem _
                Join objUser In lstModUserDep _
                On objItem.Modulo Equals objUser.Modulo And _
                   objItem.Major Equals objUser.Major _
                Order By objItem.Linea, objItem.Auxil, objItem.Modulo, objItem.Major Descending _
                Select objItem).ToList


    End Function
    ''' <summary>
    ''' Pairs each ownership row with its catalogue item. Rows with no matching item, or with a
    ''' DeliveryDate not after DateMin, are left out.
    ''' </summary>
    Private Function ModuleOrdered() As IEnumerable(Of KeyValuePair(Of Item, User))
        Return From objItem As Item In ModItem _
               Join objUser As User In ModUser _
               On objItem.Modulo Equals objUser.Modulo And _
                  objItem.Major Equals objUser.Major _
               Where objUser.DeliveryDate > DateMin _
               Select New KeyValuePair(Of Item, User)(objItem, objUser)
    End Function
    ''' <summary>
    ''' For each dated row, all earlier rows with the same module and Major are queued for removal.
    ''' With three rows for AB at Major 2, the first two go and the last one in list order stays.
    ''' </summary>
    Private Sub ModuleClearDouble(ByRef rlstMod As List(Of User))
        Dim lstRemove As New List(Of User)
        For Each objU In rlstMod.Where(Function(o) o.DeliveryDate > DateMin)
            Dim lstMatch As List(Of User) = rlstMod.Where(Function(objI) _
                                                          objI.Modulo = objU.Modulo And _
                                                          objI.Major = objU.Major).ToList
            '0 nessuno o uno
            If lstMatch.Count > 1 Then
                For bytI As Integer = 0 To lstMatch.Count - 2
                    If Not lstRemove.Contains(lstMatch(bytI)) Then
                        lstRemove.Add(lstMatch(bytI))
                    End If
                Next
            End If
            'gestione dei modili in trial
            If objU.Rental AndAlso objU.RentalExpire < Now AndAlso Not lstRemove.Contains(objU) Then
                lstRemove.Add(objU)
            End If
        Next

        For Each objU In lstRemove
            rlstMod.Remove(objU)
        Next
    End Sub

    ''' <summary>
    ''' Removes each row that another row in the list overwrites. If the list holds AB at Major 3
    ''' and AB at Major 2, and ModOverWr has AB, 3 with MajorOld 2, the Major 2 row is removed; a
    ''' row queued twice is simply removed once.
    ''' </summary>
    Private Sub ModuleClearOvewrite(ByRef rlstMod As List(Of User))
        Dim lstRemove As New List(Of User)
        lstRemove.Clear()
        For Each objU As User In rlstMod
            For Each objI In ModOverWr.Where(Function(o) o.Modulo = objU.Modulo And _
                                                         o.Major = objU.Major) _
                                                         .Select(Function(objItem) New User() With {.Modulo = objItem.Modulo, .Major = objItem.MajorOld}).ToList
                For Each objR In rlstMod.Where(Function(objD) objD.Modulo = objI.Modulo And _
                                                              objD.Major = objI.Major).ToList
                    lstRemove.Add(objR)
                Next
            Next
        Next
        For Each objU In lstRemove
            rlstMod.Remove(objU)
        Next
    End Sub
    ''' <summary>
    ''' Returns the needs of the rows in vlstModNew that are neither in vlstModAll nor already
    ''' returned. It only reads both lists, so the caller decides when to append the result.
    ''' </summary>
    Private Function ModuleNewDepend(ByVal vlstModNew As List(Of User), _
                                     ByVal vlstModAll As List(Of User), _
                                     ByVal vblnTrial As Boolean, vblnInst As Boolean) As List(Of User)
        Dim lstNew As New List(Of User)
        Dim lstModTemp As IEnumerable(Of Depend)
        Dim lstModUserTemp As IEnumerable(Of User) = Nothing
        For Each objU As User In vlstModNew
            'prendo le dipendenze
            If vblnTrial Then
                ' In trial mode a row that names its own module as the need is ignored.
                lstModTemp = ModDepend.Where(Function(objItem) _
                                                            objItem.Modulo = objU.Modulo AndAlso _
                                                            objItem.Major = objU.Major AndAlso _
                                                            objItem.Modulo <> objItem.Need)
            Else
                lstModTemp = ModDepend.Where(Function(objItem) _
                                         objItem.Modulo = objU.Modulo AndAlso _
                                         objItem.Major = objU.Major)
            End If
            'gestione delle dipendenze non a opzione
            lstModUserTemp = (From objItem In lstModTemp.Where(Function(objItem) _
                                                               Not objItem.NeedOption) Select New User With _
                                        {.Modulo = objItem.Need, _
                                         .Major = objItem.NeedMajor})
            'aggiungere solo le dipendenze non già presenti e non già presenti 
            For Each objD In lstModUserTemp
                Dim objD1 = objD
                ' Skipped when already queued in this call or already present in vlstModAll, which
                ' keeps duplicates out of the result.
                If lstNew.Where(Function(objI) objI.Modulo = objD1.Modulo And _
                                               objI.Major = objD1.Major).ToList.Count = 0 AndAlso _
                                               vlstModAll.Where(Function(objI) objI.Modulo = objD1.Modulo And _
                                                                                objI.Major = objD1.Major).ToList.Count = 0 Then
                    lstNew.Add(objD)
                End If
            Next
            'gestione delle dipendenze a opzione
            lstModUserTemp = (From objItem In lstModTemp.Where(Function(objItem) _
                                                               objItem.NeedOption) Select New User With _
                                        {.Modulo = objItem.Need, _
                                         .Major = objItem.NeedMajor})

            ' With vblnInst, optional needs are considered only when vlstModAll already holds that
            ' exact module and Major. Without it, they go through the same check as mandatory
            ' needs.
            If vblnInst Then
                lstModUserTemp = From objUd As User In lstModUserTemp _
                                 Join objUm As User In vlstModAll _
                                 On objUd.Modulo Equals objUm.Modulo And _
                                    objUd.Major Equals objUm.Major _
                                 Select objUd
            End If
            For Each objD In lstModUserTemp
                Dim objD1 = objD
                If lstNew.Where(Function(objI) objI.Modulo = objD1.Modulo And _
                               objI.Major = objD1.Major).ToList.Count = 0 AndAlso _
                               vlstModAll.Where(Function(objI) objI.Modulo = objD1.Modulo And _
                                                                objI.Major = objD1.Major).ToList.Count = 0 Then
                    lstNew.Add(objD)
                End If
            Next
        Next
        Return lstNew
    End Function

    ''' <summary>
    ''' One-level lookup of the ModDepTrial needs for each selected row. Duplicates are removed
    ''' within the result only, so rows already in the selection may be returned again.
    ''' </summary>
    Private Function ModuleDependFromTrial(ByVal vlstModMain As List(Of User)) As List(Of User)
        Dim lstNew As New List(Of User)
        Dim lstModUserTemp As IEnumerable(Of User) = Nothing
        For Each objU As User In vlstModMain
            'prendo le dipendenze
            lstModUserTemp = (From objItem In ModDepTrial.Where(Function(objItem) _
                                                            objItem.Modulo = objU.Modulo AndAlso _
                                                            objItem.Major = objU.Major) Select New User With _
                                        {.Modulo = objItem.Need, _
                                         .Major = objItem.NeedMajor})
            'aggiungere solo le dipendenze non già presenti e non già presenti 
            For Each objD In lstModUserTemp
                Dim objD1 = objD
                If lstNew.Where(Function(objI) objI.Modulo = objD1.Modulo And _
                                               objI.Major = objD1.Major).ToList.Count = 0 Then
                    lstNew.Add(objD)
                End If
            Next

        Next
        Return lstNew
    End Function


    ''' <summary>
    ''' Each returned row is a new User built from an obsolete catalogue item that is found and
    ''' owned at no matching Major.
    ''' </summary>
    Private Function ModuleWithoutInst() As List(Of User)
        Dim lstModNoInst As New List(Of User)

        Dim objComparer As New UserComparer

        'gestione moduli obsoleti
        For Each objItem In ModItem
            objItem.Checked = False
            ' Obsolete items with Major above 0 and Version above NotFound that the user does not own
            ' are added to the install set. The loop also clears Checked on every ModItem as a
            ' side effect.
            If objItem.Obsolete AndAlso objItem.Major > 0 AndAlso objItem.Version > Item.eItemVer.NotFound Then
                Dim objTemp = New User(objItem.Modulo, objItem.Major)
                If Not ModUser.Contains(objTemp, objComparer) Then
                    lstModNoInst.Add(objTemp)
                End If
            End If
        Next
        Return lstModNoInst
    End Function
    ''' <summary>
    ''' Only items with Version at or below Lower are probed on disk; the others, or all of them
    ''' when vblnReinst is set, follow the other branch. A probed item starts at None and becomes
    ''' Downloaded when a suitable setup file is found; every other item is set to Installed.
    ''' </summary>
    Private Function ModulesRefreshState(ByVal vlstItems As IEnumerable(Of Item), Optional ByVal vblnReinst As Boolean = False) As IEnumerable(Of Item)
        For Each objDB As Item In vlstItems
            'solo gli upgradabili vengono controllati
            If objDB.Version <= Item.eItemVer.Lower OrElse vblnReinst Then
                objDB.State = Item.eItemState.None
                ' InstFile must match the item's Major, Minor and Build. The fallback InstFileDef
                ' only has to match Major. A file that exists but fails its check leaves State at
                ' None.
                If IO.File.Exists(objDB.InstFile) Then
                    Dim objFileInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(objDB.InstFile)
                    If objFileInfo.FileMajorPart = objDB.Major AndAlso _
                        objFileInfo.FileMinorPart = objDB.Minor AndAlso _
                        objFileInfo.FileBuildPart = objDB.Build Then
                        objDB.State = Item.eItemState.Downloaded
                    Else
                        'il file scaricato è corrotto
                    End If
                    objFileInfo = Nothing
                ElseIf IO.File.Exists(objDB.InstFileDef) Then
                    Dim objFileInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(objDB.InstFileDef)
                    If objFileInfo.FileMajorPart = objDB.Major Then
                        objDB.State = Item.eItemState.Downloaded
                    Else
                        'il file scaricato è corrotto
                    End If
                End If
            Else
                objDB.State = Item.eItemState.Installed
            End If
        Next

        ' Returns the sequence it was given. The state lives on the Item objects, so a deferred
        ' query the caller enumerates again sees the new values.
        Return vlstItems
    End Function
    Private Function ModulesToInstal() As List(Of Item)
        ' Keys of the user's visible downloadable items. Computing them refreshes mlstModules as a
        ' side effect.
        Dim lstUserPrec = From objU As Item In ItemsUserAll Select objU.Key
        Return ModItem.Where(Function(objI) objI.Major = objI.Last AndAlso _
                                    objI.Linea <> LINEA_AUX AndAlso _
                                    Not lstUserPrec.Contains(objI.Key)).OrderBy(Function(objI) objI.Linea) _
                                    .ThenBy(Function(objI) objI.Modulo) _
                                    .ThenByDescending(Function(objI) objI.Major).ToList
    End Function
    Public Function ModulesRefreshed() As IEnumerable(Of Item)
        Return ModulesRefreshState(mlstModules)
    End Function
    ''' <summary>
    ''' Same rule as ItemsToStart, applied to a caller-supplied list without a refresh and without
    ''' the module-70 exception.
    ''' </summary>
    Public Function ItemsToStartFx(ByVal vlstMod As IEnumerable(Of Item)) As List(Of Item)

        Return vlstMod.Where(Function(objItem As Item) objItem.Version <> Item.eItemVer.NotFound AndAlso _
                        objItem.Linea <> LINEA_AUX AndAlso _
                       Not objItem.Auxil).ToList
    End Function
    ''' <summary>
    ''' Combines the filters of ItemsUserToUpd and ItemsUserInstall on a caller-supplied list
    ''' without a refresh. Online without AllSetups, it lacks the auxiliary NewerMaj case.
    ''' </summary>
    Public Function ItemsUserInstallFx(ByVal vlstMod As IEnumerable(Of Item)) As List(Of Item)
        'mi prendo solo i moduli in update
        Dim lstItems As IEnumerable(Of Item) = vlstMod.Where(Function(objItem As Item) _
                  objItem.State < Item.eItemState.Installed AndAlso _
                  objItem.Version < Item.eItemVer.SameOrBigger AndAlso _
                  objItem.Downloadable).OrderByDescending(Function(objItem As Item) objItem.Buyed) _
                .ThenBy(Function(objItem As Item) objItem.Linea) _
                .ThenBy(Function(objItem As Item) objItem.Modulo) _
                .ThenByDescending(Function(objItem As Item) objItem.Major)

        If Connesso Then
            If AllSetups Then
                Return lstItems.ToList
            Else
                Return lstItems.Where(Function(o) o.Upper OrElse o.Version = Item.eItemVer.Lower).ToList
            End If
        Else
            Return lstItems.Where(Function(o) o.State = Item.eItemState.Downloaded).ToList
        End If
    End Function

    ''' <summary>
    ''' Offers the latest version of every module that either has a newer release than its Upper
    ''' version, or is owned at any Major and has a PreSellable latest version. Offers already
    ''' current or obsolete are dropped, and Buyed marks those owned at that exact Major.
    ''' </summary>
    Public Function ItemsUserToBuyFx(ByVal vlstMod As IEnumerable(Of Item)) As List(Of Item)
        Dim lstT As List(Of String) = vlstMod.Where(Function(objItem As Item) _
                                                    objItem.Upper AndAlso _
                                                          objItem.Major < objItem.Last).Select(Function(objItem) objItem.Modulo).ToList
        ' The join is on Modulo only, so owning any Major of a module qualifies it. The Contains
        ' check below keeps each module code once.
        Dim lstNewUpgradable As List(Of String) = (From objItem In ModItem _
                                                   Join objUser In ModUser _
                                                   On objItem.Modulo Equals objUser.Modulo _
                                                   Where objItem.Major = objItem.Last AndAlso _
                                                         objItem.PreSellable _
                                                   Select objUser.Modulo) _
                            .ToList
        For Each strMod In lstNewUpgradable
            If Not lstT.Contains(strMod) Then
                lstT.Add(strMod)
            End If
        Next
        Dim lstItemTemp As List(Of Item) = ModItem.Where(Function(objItem As Item) objItem.Major = objItem.Last AndAlso _
                                                                             objItem.Version <> Item.eItemVer.SameOrBigger AndAlso _
                                                                             Not objItem.Obsolete AndAlso _
                                                                             lstT.Contains(objItem.Modulo)).OrderBy(Function(objItem As Item) objItem.Linea) _
                .ThenBy(Function(objItem As Item) objItem.Modulo) _
                .ThenBy(Function(objItem As Item) objItem.Major).ToList

        Dim lstUserTemp As New List(Of User)

        For Each objI In lstItemTemp
            lstUserTemp = ModUser.Where(Function(objU) objU.Modulo = objI.Modulo AndAlso objU.Major = objI.Major).ToList
            If lstUserTemp.Count > 0 Then
                objI.Buyed = True
            End If
        Next
        Return lstItemTemp
    End Function
    ''' <summary>
    ''' Lists the data files of installed items that have a PathUs, with source path, destination
    ''' inside the transfer root and MD5. An item missing any MustExist file contributes no files
    ''' and adds one "Sigla v.Major - Descr" line to rlstErrors.
    ''' </summary>
    Public Function ComputeUsFilesExport(ByRef rlstErrors As List(Of String)) As List(Of TransferFile)
        Dim lstTransferError As List(Of TransferFile) = New List(Of TransferFile)
        rlstErrors = New List(Of String)

        Dim lstItems As List(Of Item) = ModulesRefreshState(mlstModules).Where(Function(o) o.State = Item.eItemState.Installed AndAlso
                                                                                    o.PathUs.Length > 0).ToList
        For Each objI In lstItems
            objI.UsFiles = ModUsFiles.Where(Function(objN) objI.Modulo = objN.Modulo AndAlso objI.Major = objN.Major).ToList
            Dim strPathUs As String = EcSystem.AddSlash(objI.IniGetPathUs())
            ' The destination root is PathUs with the "[EA]" marker removed.
            Dim strRoot As String = EcSystem.AddSlash(objI.PathUs.Replace("[EA]", ""))
            Dim blnFullItemOk As Boolean = True
            Dim lstTransferCurrent As List(Of TransferFile) = New List(Of TransferFile)
            Dim strErr As String = ""
            For Each objUS In objI.UsFiles
                If objUS.File.EndsWith("\") Then
                    If IO.Directory.Exists(strPathUs & objUS.File) Then
                        ' A folder entry takes every file below it, recursively. A missing folder
                        ' is skipped without an error, even when it is marked MustExist.
                        Dim lstDir As IO.FileInfo() = New IO.DirectoryInfo(strPathUs & objUS.File).GetFiles("*.*", IO.SearchOption.AllDirectories)
                        For Each objD As String In lstDir.Select(Function(o) o.FullName)
                            ' The destination keeps the path below strPathUs. With strPathUs
                            ' "D:\Arc\" (7 characters), "D:\Arc\sub\a.dat" gives Mid from 8,
                            ' "sub\a.dat", appended to strRoot.
                            lstTransferCurrent.Add(New TransferFile(objI.Modulo, objI.Major, objD, strRoot & Mid(objD, strPathUs.Length + 1), GetMD5File(objD)))
                        Next
                    End If
                Else
                    If IO.File.Exists(strPathUs & objUS.File) Then
                        lstTransferCurrent.Add(New TransferFile(objI.Modulo, objI.Major, strPathUs & objUS.File, strRoot & objUS.File, GetMD5File(strPathUs & objUS.File)))
                    ElseIf objUS.MustExist Then
                        blnFullItemOk = False
                        strErr = objI.Sigla & " v." & objI.Major & " - " & objUS.Descr
                        If Not rlstErrors.Contains(strErr) Then
                            rlstErrors.Add(strErr)
                        End If
                    End If
                End If
            Next
            ' All or nothing per item: its files are kept only if every mandatory file was found.
            ' Contains avoids adding an equal TransferFile twice.
            If blnFullItemOk Then
                For Each objF In lstTransferCurrent
                    If Not lstTransferError.Contains(objF) Then
                        lstTransferError.Add(objF)
                    End If
                Next
            End If
        Next
        Return lstTransferError
    End Function
    ''' <summary>
    ''' Lists the lowercased full paths of existing data files. For every catalogue item, each
    ''' ModUsFiles entry is resolved against that item's IniGetPathUs folder, so the same path can
    ''' appear more than once.
    ''' </summary>
    Public Function ComputeUsFilesNoUninstall() As List(Of String)
        Dim lstAll As New List(Of String)
        For Each objI In ModItem
            objI.UsFiles = ModUsFiles.Where(Function(objN) objI.Modulo = objN.Modulo AndAlso objI.Major = objN.Major).ToList
            Dim strPathUs As String = EcSystem.AddSlash(objI.IniGetPathUs())
            For Each objUS In ModUsFiles
                If Not objUS.File.EndsWith("\") Then
                    If IO.File.Exists(strPathUs & objUS.File) Then
                        lstAll.Add((strPathUs & objUS.File).ToLower)
                    End If
                End If
            Next
        Next
        Return lstAll
    End Function
    ''' <summary>
    ''' Same walk as ComputeUsFilesNoUninstall, for folder entries, with the case left as is.
    ''' </summary>
    Public Function ComputeUsFolderNoUninstall() As List(Of String)
        Dim lstAll As New List(Of String)
        For Each objI In ModItem
            objI.UsFiles = ModUsFiles.Where(Function(objN) objI.Modulo = objN.Modulo AndAlso objI.Major = objN.Major).ToList
            Dim strPathUs As String = EcSystem.AddSlash(objI.IniGetPathUs())
            For Each objUS In ModUsFiles
                If objUS.File.EndsWith("\") Then
                    If IO.Directory.Exists(strPathUs & objUS.File) Then
                        lstAll.Add((strPathUs & objUS.File))
                    End If
                End If
            Next
        Next
        Return lstAll
    End Function
    ''' <summary>
    ''' Points every installed INI-type-1 item that has a PathUs at the new data path, then stores
    ''' the path as ARCHIVI. Always returns True.
    ''' </summary>
    Public Function ComputeUsFilesINI(ByVal vstrNewPath As String) As Boolean
        Dim lstItems As List(Of Item) = ModulesRefreshState(mlstModules).Where(Function(o) o.State = Item.eItemState.Installed AndAlso
                                                                                    o.PathUs.Length > 0 AndAlso
                                                                                   o.IniType = 1).ToList
        For Each objI In lstItems
            '[EA] fisso!
            objI.IniSetPathUs(vstrNewPath)
        Next
        IniSetArch(vstrNewPath)
        Return True
    End Function
    ''' <summary>
    ''' Matches incoming files to installed items by module and Major, falling back to replaced
    ''' versions, and sets each file's PathMy under the item's current data folder. An item with no
    ''' files and at least one mandatory entry is reported per entry and skipped.
    ''' </summary>
    Public Function ComputeUsFilesImport(ByVal vlstFiles As List(Of TransferFile), ByRef rlstErrors As List(Of String)) As List(Of TransferFile)
        Dim lstTransferError As List(Of TransferFile) = New List(Of TransferFile)
        rlstErrors = New List(Of String)

        Dim lstItems As List(Of Item) = ModulesRefreshState(mlstModules).Where(Function(o) o.State = Item.eItemState.Installed AndAlso
                                                                                    o.PathUs.Length > 0).ToList

        For Each objI In lstItems
            objI.UsFiles = ModUsFiles.Where(Function(objN) objI.Modulo = objN.Modulo AndAlso objI.Major = objN.Major AndAlso objN.MustExist).ToList
            Dim blnFullItemOk As Boolean = True
            Dim lstFilesModuloCorrent As List(Of TransferFile) = vlstFiles.Where(Function(objF) objI.Modulo = objF.Modulo AndAlso
                                                                                     objI.Major = objF.Major).ToList

            'se non lo trovo cerco un modulo sostituto
            If lstFilesModuloCorrent.Count = 0 Then
                ' If nothing matches, the versions this item overwrites are tried, newest MajorOld
                ' first, and the first version that has files is used.
                Dim lstVers As IEnumerable(Of OverWr) = ModOverWr.Where(Function(objO) objI.Modulo = objO.Modulo AndAlso objI.Major = objO.Major).
                                                           OrderByDescending(Function(objO) objO.MajorOld)
                For Each objO In lstVers
                    lstFilesModuloCorrent = vlstFiles.Where(Function(objF) objI.Modulo = objF.Modulo AndAlso
                                                                           objO.MajorOld = objF.Major).ToList
                    If lstFilesModuloCorrent.Count > 0 Then
                        Exit For
                    End If
                Next
            End If

            ' An item with no mandatory files keeps blnFullItemOk True and adds its empty list, so
            ' it produces no error.
            If lstFilesModuloCorrent.Count = 0 Then
                For Each objUS In objI.UsFiles
                    blnFullItemOk = False
                    rlstErrors.Add(objI.Sigla & " v." & objI.Major & " - " & objUS.Descr)
                Next
            End If
            If blnFullItemOk Then
                For Each objF In lstFilesModuloCorrent
                    Dim strRoot As String = objI.PathUs.Replace("[EA]", "")
                    ' The +2 skips the root and the separator after it. With strRoot "Arc" (3
                    ' characters), the PathZip "Arc\sub\a.dat" gives "sub\a.dat", which is
                    ' appended to the item's current folder.
                    Dim strDir As String = Mid(objF.PathZip, Len(strRoot) + 2)
                    Dim strNewPath As String = EcSystem.AddSlash(objI.IniGetPathUs()) & strDir
                    objF.PathMy = strNewPath
                Next
                lstTransferError.AddRange(lstFilesModuloCorrent)

            End If
        Next
        Return lstTransferError
    End Function

    Public Shared Function IniGetPathDef() As String
        ' The program folder from the INI file, defaulting to the application folder.
        ' IniGetPathCurr reads the same key with no default.
        Return IniGetParam("PROGRAMMI", My.Application.Info.DirectoryPath)
    End Function
    Public Shared Function IniGetPathCurr() As String
        Return IniGetParam("PROGRAMMI")
    End Function
    ''' <summary>
    ''' Creates the settings folder if needed, then reads ARCHIVI. Unlike IniGetParam, it does not
    ''' pass the value through RemoveSlash.
    ''' </summary>
    Public Shared Function IniGetArch() As String
        Dim strPathCfg As String = ""
        strPathCfg = EcSystem.GetCommonProgramFilesX86Folder & "\Valvano\"
        Dim strC As String = strPathCfg & "Ec-Menu"

        If Not IO.Directory.Exists(strPathCfg) Then
            IO.Directory.CreateDirectory(strPathCfg)
        End If

        Return EcSystem.IniGet(strC, "PERCORSI", "ARCHIVI", "")
    End Function
    Public Shared Function IniGetSetupCurr() As String
        ' The Download folder under the program folder is created only when a program path is
        ' configured. It serves as the default when SETUPS is not set.
        Dim strPathSetups As String = IniGetPathCurr() & "\Download"
        If IniGetPathCurr() <> "" AndAlso Not IO.Directory.Exists(strPathSetups) Then
            IO.Directory.CreateDirectory(strPathSetups)
        End If
        Return IniGetParam("SETUPS", strPathSetups)

    End Function
    Private Shared Function IniGetParam(ByVal vstrItem As String, Optional ByVal vstrDefault As String = "") As String

        ' Every path setting lives in section PERCORSI of the same INI file, and the value read is
        ' passed through RemoveSlash.
        Return EcSystem.RemoveSlash(EcSystem.IniGet(EcSystem.GetCommonProgramFilesX86Folder & "\Valvano\Ec-Menu", "PERCORSI", vstrItem, vstrDefault))

    End Function

    ''' <summary>
    ''' The configuration file lives in the setup folder, or in the user's temp folder when vblnTemp
    ''' is set.
    ''' </summary>
    Public Shared Function GetCfgPathFileName(Optional ByVal vblnTemp As Boolean = False) As String
        If vblnTemp Then
            Return My.Computer.FileSystem.SpecialDirectories.Temp & "\Ec.Cfg.ecx"
        Else
            Return IniGetSetupCurr() & "\Ec.Cfg.ecx"
        End If

    End Function
    ''' <summary>
    ''' Reads a configuration file by moving it to a "_last" copy and decoding that copy. If
    ''' strFileCfg no longer exists, the previous "_last" copy is read again. Without any such file,
    ''' it returns an empty CfgUser.
    ''' </summary>
    Public Shared Function ReadUserCfg(ByVal strFileCfg As String) As CfgUser
        ' A file from elsewhere is first copied to the standard location. File.Copy without
        ' overwrite throws if that file already exists, and the exception reaches the caller.
        If strFileCfg.ToLower <> GetCfgPathFileName().ToLower AndAlso _
           IniGetPathCurr() <> "" Then
            IO.File.Copy(strFileCfg, GetCfgPathFileName())
        End If
        Dim objCfgUser = New CfgUser()
        ' An empty or missing source is left alone. Otherwise the file is copied over "_last" and
        ' deleted, so the next call falls back to "_last".
        If IO.File.Exists(strFileCfg) AndAlso _
            New IO.FileInfo(strFileCfg).Length > 0 Then
            IO.File.Copy(strFileCfg, strFileCfg & "_last", True)
            IO.File.Delete(strFileCfg)
        End If


        If IO.File.Exists(strFileCfg & "_last") Then
            Dim strDeser As String = IO.File.ReadAllText(strFileCfg & "_last", System.Text.Encoding.UTF8)


            Dim serializer As New JavaScriptSerializer()
            Try
                ' The Base64 text is decoded and passed to EcSystem.EcDy, with EcSystem.KeyCrypt()
                ' for both middle arguments and PKCS7 padding. The resulting string is then parsed
                ' as JSON into a CfgUser.
                Dim strRes = EcSystem.EcDy(Convert.FromBase64String(strDeser), EcSystem.KeyCrypt(), EcSystem.KeyCrypt(), PaddingMode.PKCS7)
                objCfgUser = serializer.Deserialize(Of CfgUser)(strRes)
            Catch ex As Exception
                ' A file that fails to decode or parse is deleted before the exception is thrown
                ' again, so a later call does not read it a second time.
                IO.File.Delete(strFileCfg & "_last")
                Throw ex
            End Try
            If objCfgUser Is Nothing Then
                IO.File.Delete(strFileCfg & "_last")
                Throw New Exception("Error reading configuration file!")
            End If
            ' A blank user code is replaced by UserNull and the "_last" copy is deleted. The code
            ' is then normalized: "12" is padded to "0012" and then prefixed to "A0012", while
            ' codes of five or more characters stay as they are.
            If objCfgUser.Utente.Length = 0 Then
                objCfgUser.Utente = UserNull
                IO.File.Delete(strFileCfg & "_last")
            End If
            If objCfgUser.Utente.Length < 4 Then
                objCfgUser.Utente = objCfgUser.Utente.PadLeft(4, "0"c)
            End If
            If objCfgUser.Utente.Length < 5 Then
                objCfgUser.Utente = "A" & objCfgUser.Utente
            End If
        End If
        Return objCfgUser
    End Function
    ''' <summary>
    ''' Reads from the temp folder when no program path is configured, otherwise from the setup
    ''' folder. Exceptions are passed on to the caller.
    ''' </summary>
    Public Shared Function ReadUserCfg() As CfgUser
        Try


            If IniGetPathCurr() = "" Then
                Return ReadUserCfg(GetCfgPathFileName(True))
            Else
                Return ReadUserCfg(GetCfgPathFileName())
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Creates the settings folder if needed and writes the value, passed through RemoveSlash,
    ''' under PERCORSI. IniSetProg, IniSetArch and IniSetInst pick the key.
    ''' </summary>
    Private Shared Sub IniSetParam(ByVal vstrItem As String, ByVal vstrPrg As String)

        Dim strPathCfg As String = ""
        strPathCfg = EcSystem.GetCommonProgramFilesX86Folder & "\Valvano\"
        Dim strC As String = strPathCfg & "Ec-Menu"

        If Not IO.Directory.Exists(strPathCfg) Then
            IO.Directory.CreateDirectory(strPathCfg)
        End If

        EcSystem.IniSet(strC, "PERCORSI", vstrItem, EcSystem.RemoveSlash(vstrPrg))

    End Sub
    Public Shared Sub IniSetProg(ByVal vstrPrg As String)
        IniSetParam("PROGRAMMI", vstrPrg)
    End Sub
    Public Shared Sub IniSetArch(ByVal vstrArc As String)
        IniSetParam("ARCHIVI", vstrArc)
    End Sub
    Public Shared Sub IniSetInst(ByVal vstrSetup As String)
        IniSetParam("SETUPS", vstrSetup)
    End Sub
    ''' <summary>
    ''' Returns the help PDF path for a module, or an empty string when the manuals folder or the
    ''' file is missing. Module "4Arc" maps to a fixed file under the common application data
    ''' folder. Any other module "AB" tries "7AB.pdf" and then "6AB.pdf" in the manuals folder.
    ''' </summary>
    Public Shared Function HelpName(ByVal vstrModule As String) As String
        Dim strDir = IniGetPathDef() & "\EcMenu\Manuali\"
        Dim strRet As String = ""

        If IO.Directory.Exists(strDir) Then
            Select Case vstrModule
                Case "4Arc"
                    strRet = EcSystem.GetECCommonAppDataPath() & "\EcArchDitte\ECArch.pdf"
                Case Else
                    strRet = strDir & "7" & vstrModule & ".pdf"
                    If Not IO.File.Exists(strRet) Then
                        strRet = strDir & "6" & vstrModule & ".pdf"
                    End If
            End Select
            If Not IO.File.Exists(strRet) Then
                strRet = ""
            End If
        End If
        Return strRet
    End Function
    ''' <summary>
    ''' Hashes the file, opened read-only with shared read access, and returns the 16-byte MD5 as 32
    ''' uppercase hex characters, because BitConverter's dashes are removed. A missing file throws
    ''' from the FileStream constructor.
    ''' </summary>
    Public Shared Function GetMD5File(ByVal vstrFile As String) As String
        Dim fs As System.IO.FileStream
        fs = New System.IO.FileStream(vstrFile, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
        Dim strRet As String = BitConverter.ToString(MD5.Create().ComputeHash(fs)).Replace("-", "")
        fs.Close()
        fs.Dispose()
        fs = Nothing
        Return strRet
    End Function
End Class
