Imports System.Globalization
Imports Valvano

' INI settings, paths, files and properties by name. The user's application-data folder
' (where bare INI names resolve) points at a temporary folder for each test.
Public Class SystemTests
    Implements IDisposable

    Private ReadOnly mstrOldXdg As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")
    Private ReadOnly mstrTmp As String = Path.Combine(Path.GetTempPath, "sys-" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(mstrTmp)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", mstrTmp)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", mstrOldXdg)
        Directory.Delete(mstrTmp, True)
    End Sub

    <Fact>
    Public Sub IniRoundTripsThroughTheWindowsFolder()
        Assert.Equal(Path.Combine(mstrTmp, "Windows") & "\", WinDir())
        IniSet("Prova.ini", "Uno", "A", "1")
        IniSet("Prova.ini", "Due", "B", "2")
        IniSet("Prova.ini", "uno", "C", " ""tre"" ")
        IniSet("Prova.ini", "Uno", "a", "10")
        Assert.Equal("[Uno]|a=10|C= ""tre"" |[Due]|B=2|",
                     File.ReadAllText(Path.Combine(mstrTmp, "Windows", "Prova.ini")).Replace(vbCrLf, "|"))
        Assert.Equal("tre", IniGet("Prova.ini", "UNO", "c"))
        Assert.Equal("def", IniGet("Prova.ini", "Due", "X", "def"))
        Assert.Equal("def", IniGet("Manca.ini", "Due", "B", "def"))
        IniSet("Prova.ini", "Due", "B", Nothing)
        Assert.Equal("", IniGet("Prova.ini", "Due", "B"))
    End Sub

    <Fact>
    Public Sub IniGetPathExpandsTheInstallFolderOrFallsBackOnTheArchives()
        IniSet("EC700.ini", "PERCORSI", "INSTALLAZIONE", "C:\Ec\")
        IniSet("EC700.ini", "PERCORSI", "ARCHIVIUT", "...\Archivi")
        Assert.Equal("C:\Ec\Archivi\", IniGetPath("EC700.ini", "ARCHIVIUT", "EC700"))
        Directory.CreateDirectory(Path.Combine(mstrTmp, "Windows", "Valvano"))
        IniSet(GetCommonProgramFilesX86Folder() & "\Valvano\Ec-Menu", "PERCORSI", "ARCHIVI", "D:\Dati\")
        Assert.Equal("D:\Dati\EC700\", IniGetPath("EcArch.ini", "ARCHIVIUT", "EC700"))
        Assert.Equal("D:\Dati\", IniGetPath("EcArch.ini", "ARCHDITTEUT", ""))
    End Sub

    <Fact>
    Public Sub RtfPageKeepsAnEmptyHeaderAsChr255()
        Dim objPage As New EcRftPage With {.Head1Left = "", .Foot2Right = "&p / &P", .MarginTop = 25}
        Assert.True(objPage.SaveToIni())
        Assert.Equal(Chr(255), IniGet("Ec-Menu", "RtfPage", "Head1Left"))
        Dim objRead As New EcRftPage
        Assert.True(objRead.LoadFromIni())
        Assert.Equal("", objRead.Head1Left)
        Assert.Equal("&A", objRead.Head2Left)
        Assert.Equal("&p / &P", objRead.Foot2Right)
        Assert.Equal(25, objRead.MarginTop)
    End Sub

    <Fact>
    Public Sub ItemDescriptionFollowsTheInterfaceLanguage()
        Dim objOld As CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
        Dim objItem As New Item(0, "Caldaia", "Boiler")
        Try
            Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo("it-IT")
            Assert.Equal("Caldaia", objItem.DescrLang)
            Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-GB")
            Assert.Equal("Boiler", objItem.DescrLang)
        Finally
            Threading.Thread.CurrentThread.CurrentUICulture = objOld
        End Try
    End Sub

    <Fact>
    Public Sub PathsAndFiles()
        Assert.Equal("C:\a\", AddSlash("C:\a"))
        Assert.Equal("C:\a\", AddSlash("C:\a\"))
        Assert.Equal("", AddSlash(""))
        Assert.Equal("C:\a", RemoveSlash("C:\a\"))
        Assert.Equal(5, LastSlash("C:\a\b.txt"))
        Dim strTemp As String = ""
        Assert.True(OpenTemp(strTemp, "Ec"))
        Assert.True(ExistFile(strTemp))
        Assert.StartsWith("Ec", Path.GetFileName(strTemp))
        File.Delete(strTemp)
        Assert.False(ExistFile(strTemp))
        Assert.Equal(2, OpenApps(strTemp))

        Dim strDir As String = Path.Combine(mstrTmp, "d")
        Directory.CreateDirectory(Path.Combine(strDir, "sub"))
        File.WriteAllText(Path.Combine(strDir, "a.txt"), "a")
        Assert.True(DirKill(strDir, True))
        Assert.Empty(Directory.GetFileSystemEntries(strDir))
        Assert.True(DirKill(strDir, False))
        Assert.False(Directory.Exists(strDir))
        Assert.False(DirKill(strDir, False))

        For Each strFolder As String In {GetSystemX86Folder(), GetCommonProgramFilesX86Folder(), GetECCommonAppDataPath()}
            Assert.Equal(Path.Combine(mstrTmp, "Windows"), strFolder)
        Next
        Assert.Equal("", GetRegistry("HKEY_CURRENT_USER\Software\Valvano\Manca", "Valore"))
    End Sub

    <Fact>
    Public Sub OpenAppsStartsTheAssociatedProgram()
        Dim strScript As String = Path.Combine(mstrTmp, "apri.sh")
        File.WriteAllText(strScript, "#!/bin/sh" & vbLf & "touch """ & mstrTmp & "/aperto""" & vbLf)
        Process.Start("chmod", "+x " & strScript).WaitForExit()
        Assert.True(OpenApps(strScript) > 32)
        Dim dtmEnd As Date = Now.AddSeconds(10)
        Do Until File.Exists(Path.Combine(mstrTmp, "aperto")) OrElse Now > dtmEnd
            Threading.Thread.Sleep(50)
        Loop
        Assert.True(File.Exists(Path.Combine(mstrTmp, "aperto")))
    End Sub

    <Fact>
    Public Sub SaveDlgFileGivesTheChosenNameOrEmptyWhenCancelled()
        Dim bytIndex As Byte = 2
        Using ui = New UiDriver().
            Answer("DialogForm", Sub(f)
                                     f.Controls.OfType(Of ComboBox).First(Function(c) c.Text = "doc.rtf").Text = "nuovo"
                                     CType(f.AcceptButton, Button).PerformClick()
                                 End Sub).
            Answer("DialogForm", Sub(f) CType(f.CancelButton, Button).PerformClick())
            Assert.Equal(Path.Combine(mstrTmp, "nuovo.rtf"), SaveDlgFile(Nothing, "Salva", "rtf", mstrTmp, "Testo|*.txt|Rtf|*.rtf", "doc.rtf", bytIndex))
            Assert.Equal(2, bytIndex)
            Assert.Equal("", SaveDlgFile(Nothing, "Salva", "rtf", mstrTmp, "Testo|*.txt|Rtf|*.rtf", "doc.rtf", bytIndex))
        End Using
    End Sub

    <Fact>
    Public Sub PropertiesByNameSkipReadOnlyOnes()
        Dim objList As New List(Of String) From {"a", "b"}
        Assert.Equal(2, GetObjValue(objList, "Count", Nothing))
        Assert.Equal("b", GetObjValue(objList, "Item", {1}))
        SetObjValue(objList, "Item", "z", {0})
        SetObjValue(objList, "Count", 7, Nothing)
        Assert.Equal({"z", "b"}, objList)
        Dim objLbl As New Label
        SetObjValue(objLbl, "Text", "testo", Nothing)
        Assert.Equal("testo", GetObjValue(objLbl, "Text", Nothing))
    End Sub
End Class
