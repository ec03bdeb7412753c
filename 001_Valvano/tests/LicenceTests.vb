Imports Valvano

''' <summary>
''' Every EcHwk entry point answers "no key" through the EcCmd stand-in, which always refuses
''' (-1, "Protezione non presente"). Where the code shows the key's error in a message box, the box
''' is closed and its text checked.
''' </summary>
Public Class LicenceTests

    <Fact>
    Public Sub EveryPublicEntryAnswersNoKeySilently()
        Dim strErr As String = "", strUser As String = "x", strInfo As String = "x", strApps As String = "x"
        Dim intType As Integer = 9, strSerial As String = "x", strCode As String = "x", strKeyInfo As String = "x"
        Dim boxes = LicenceKit.Boxes(
            Sub()
                ' Operation 2 gives the DLL's code; the outputs come back empty and the error trimmed.
                Assert.Equal(-1, CmdInfoHwk(2, strUser, strInfo, strApps, strErr))
                Assert.Equal("", strInfo & strUser & strApps)
                Assert.Equal("Protezione non presente", strErr)
                Assert.Equal(-1, CmdInfoHwk(CByte(6), strUser, strInfo, strApps, strErr))
                strErr = ""
                Assert.False(Hwk("U", strErr))
                Assert.Equal("Protezione non presente", strErr)
                Assert.False(Hwk("U", "", strErr))
                Assert.False(Hwk("U", "", "AB", strErr))
                ' With a product code the key manager is looked for in the system folder; it is not
                ' there, so the DLL is not called and the error is left as it was.
                strErr = "prima"
                Assert.False(Hwk("U", "P", "AB", strErr))
                Assert.Equal("prima", strErr)
                Assert.False(Hwk("U", "P", strErr))
                ReadKeyData(intType, strSerial, strCode, strKeyInfo)
                Assert.Equal(-1, intType)
                Assert.Equal("", strSerial & strCode)
                ReadKeyData(intType, strSerial, strCode)
                Assert.Equal(-1, intType)
                Dim aintTypes() As Integer = Nothing, astrSerials() As String = Nothing
                Dim astrCodes() As String = Nothing, astrInfos() As String = Nothing
                ReadKeysData(aintTypes, astrSerials, astrCodes, astrInfos)
                Assert.Null(aintTypes)
                Assert.False(EnableKey(2, "S1"))
                Assert.False(DisableKey(2, "S1"))
            End Sub)
        Assert.Empty(boxes)
    End Sub

    <Fact>
    Public Sub LicenceReadingEntriesRefuseAndShowTheKeysError()
        Dim blnName As Boolean, strN1 As String = "", strN2 As String = "", strN3 As String = ""
        Dim aintV() As Integer = {7}
        Dim boxes = LicenceKit.Boxes(
            Sub()
                ' The licence read fails first, so the result is the "blocking error" status.
                Assert.Equal(EcHwk.eKeyStatus.ecKeyReadWrfErr, Hwk(blnName, strN1, strN2, strN3, "PW", "AB"))
                Assert.False(Hwk(blnName, strN1, strN2, strN3, "PW"))
                Assert.True(blnName)
                ' A failed licence read gives 0 programs and leaves the array alone.
                Assert.Equal(0, Hwk(strN1, strN2, strN3, "PW", "AB", aintV))
                Assert.Equal(0, Hwk(strN1, strN2, strN3, "PW", "AB", "P", aintV))
                Assert.Equal(New Integer() {7}, aintV)
                Assert.False(Hwk(3, "U"))
                Hwk()
            End Sub)
        Assert.Equal(6, boxes.Count)
        Assert.All(boxes, Sub(s) Assert.Equal("Protezione non presente", s))
    End Sub
End Class

''' <summary>Helpers of the licence, catalogue, proxy and archive tests.</summary>
Friend Module LicenceKit

    ''' <summary>
    ''' Runs vobjAction while a timer closes every message box it opens; returns their texts.
    ''' </summary>
    Public Function Boxes(ByVal vobjAction As Action) As List(Of String)
        Dim lstTexts As New List(Of String)
        Using tmr As New Timer With {.Interval = 50}
            AddHandler tmr.Tick,
                Sub()
                    For Each frm In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType.Name = "MessageBoxForm").ToList
                        Dim fld = frm.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                        lstTexts.Add(NullTrim(CStr(fld.GetValue(frm))))
                        frm.Close()
                    Next
                End Sub
            tmr.Start()
            vobjAction()
        End Using
        Return lstTexts
    End Function

    ''' <summary>New empty folder that also serves as the application-data folder (INI files).</summary>
    Public Function NewHome() As String
        Dim strDir = IO.Path.Combine(IO.Path.GetTempPath, "licence-" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(strDir)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", strDir)
        Return strDir
    End Function
End Module
