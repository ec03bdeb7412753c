Imports System.Net
Imports Valvano

''' <summary>ProxyManager's [Options] keys of Ec-Menu and the proxy GetProxy builds.</summary>
Public Class ProxyTests

    <Fact>
    Public Sub SettingsRoundTripThroughEcMenuAndGiveTheUsersProxy()
        LicenceKit.NewHome()
        Dim objSaved As New ProxyManager With {.Type = ProxyManager.eProxyType.eUserProxy, .Address = "127.0.0.1",
                                               .Port = 3128, .NeedCredentials = True, .Login = "mario", .Password = "pw"}
        Assert.True(objSaved.SaveToIni())
        Assert.Equal("Y", EcSystem.IniGet("Ec-Menu", "Options", "UpdProxy"))
        Dim objRead As New ProxyManager
        Assert.True(objRead.LoadFromIni())
        Assert.Equal({"eUserProxy", "127.0.0.1", "3128", "True", "mario", "pw"},
                     {objRead.Type.ToString, objRead.Address, CStr(objRead.Port), CStr(objRead.NeedCredentials), objRead.Login, objRead.Password})
        Dim objProxy = DirectCast(ProxyManager.GetProxyIni(), WebProxy)
        Assert.Equal(New Uri("http://127.0.0.1:3128/"), objProxy.Address)
        Assert.Equal("mario", DirectCast(objProxy.Credentials, NetworkCredential).UserName)
    End Sub

    <Fact>
    Public Sub LoadKeepsDefaultsForMissingKeysAndStopsAtABadPort()
        LicenceKit.NewHome()
        Dim objPm As New ProxyManager With {.Type = ProxyManager.eProxyType.eNoProxy, .Login = "old"}
        ' No file: the type falls back to the system proxy, the others to the current values.
        Assert.True(objPm.LoadFromIni())
        Assert.Equal(ProxyManager.eProxyType.eSystemProxy, objPm.Type)
        Assert.Equal(8080, objPm.Port)
        Assert.Equal("", objPm.Login)
        ' Saved without credentials, the login is written empty.
        objPm.Login = "mario"
        objPm.Type = ProxyManager.eProxyType.eNoProxy
        objPm.SaveToIni()
        Assert.Equal("", EcSystem.IniGet("Ec-Menu", "Options", "UpdProxyLogin", "?"))
        EcSystem.IniSet("Ec-Menu", "Options", "UpdProxyIP", "127.0.0.1")
        EcSystem.IniSet("Ec-Menu", "Options", "UpdProxyPort", "x")
        EcSystem.IniSet("Ec-Menu", "Options", "UpdProxyLogin", "ugo")
        Dim objBad As New ProxyManager With {.Type = ProxyManager.eProxyType.eUserProxy, .Login = "keep"}
        Assert.False(objBad.LoadFromIni())
        Assert.Equal({"eNoProxy", "127.0.0.1", "8080", "keep"}, {objBad.Type.ToString, objBad.Address, CStr(objBad.Port), objBad.Login})
        ' An unknown letter leaves the type as it was.
        EcSystem.IniSet("Ec-Menu", "Options", "UpdProxy", "Q")
        objBad.LoadFromIni()
        Assert.Equal(ProxyManager.eProxyType.eNoProxy, objBad.Type)
    End Sub

    <Fact>
    Public Sub GetProxyGivesNoneTheSystemsOrTheUsers()
        Dim objPm As New ProxyManager With {.Type = ProxyManager.eProxyType.eNoProxy}
        Assert.Null(objPm.GetProxy())
        objPm.Type = ProxyManager.eProxyType.eSystemProxy
        Assert.Same(CredentialCache.DefaultNetworkCredentials, objPm.GetProxy().Credentials)
        objPm.NeedCredentials = True : objPm.Login = "u" : objPm.Password = "p"
        Assert.Equal("u", DirectCast(objPm.GetProxy().Credentials, NetworkCredential).UserName)
        objPm.Type = ProxyManager.eProxyType.eUserProxy : objPm.NeedCredentials = False : objPm.Address = "127.0.0.1"
        Dim objUser = DirectCast(objPm.GetProxy(), WebProxy)
        Assert.Equal(New Uri("http://127.0.0.1:8080/"), objUser.Address)
        Assert.Null(objUser.Credentials)
    End Sub
End Class
