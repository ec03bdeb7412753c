' Keeps proxy settings (mode, address, port, login, password), loads and saves them as keys of the
' "Options" section of the "Ec-Menu" INI through EcSystem, and builds an IWebProxy from them.
' LoadFromIni fills the properties, GetProxy turns their current values into a proxy object, and
' SaveToIni writes them back. TestProxy builds a proxy through GetProxy, sends one GET and leaves
' a message in LastTestResult. GetProxyIni chains a fresh instance's load and build for callers
' that need only the proxy.
Imports System.ComponentModel
Imports System.Net

Public Class ProxyManager : Implements INotifyPropertyChanged

    ''' <summary>
    ''' Each mode is stored in the INI as one letter: N for no proxy, A for the system proxy and Y
    ''' for a user proxy.
    ''' </summary>
    Public Enum eProxyType
        eNoProxy = 0
        eSystemProxy = 1
        eUserProxy = 2
    End Enum

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    '------------------------------------------------------------------------------------------
    ' COSTANTI
    '------------------------------------------------------------------------------------------
    Public Const INI_FILE As String = "Ec-Menu"
    Public Const INI_OPTS As String = "Options"
    '------------------------------------------------------------------------------------------
    ' PROPRIETA' PUBBLICHE
    '------------------------------------------------------------------------------------------
    Public Property Type As eProxyType = eProxyType.eSystemProxy
    ''' <summary>
    ''' Address and Port defaults also act as the fallbacks in LoadFromIni, which passes the current
    ''' value as the default when a key is missing.
    ''' </summary>
    Public Property Address As String = "203.0.113.1"
    Public Property Port As Integer = 8080
    Public Property NeedCredentials As Boolean = False
    Public Property Login As String = ""
    Public Property Password As String = ""
    '------------------------------------------------------------------------------------------
    Public Property LastTestResult As String = ""
    '------------------------------------------------------------------------------------------
    ' METODI PUBBLICI
    '------------------------------------------------------------------------------------------
    Public Function GetProxy() As IWebProxy
        '-----------------------------------------------------------------
        Dim lobjRet As IWebProxy = Nothing
        '-----------------------------------------------------------------
        Select Case Type
            ' Returning Nothing lets a request that uses this result, as in TestProxy, connect
            ' without a proxy.
            Case eProxyType.eNoProxy : lobjRet = Nothing
            Case eProxyType.eSystemProxy
                lobjRet = WebRequest.GetSystemWebProxy
                ' The current user's network credentials are set first so the system proxy can
                ' authenticate as that user, and an explicit login set below replaces them.
                lobjRet.Credentials = CredentialCache.DefaultNetworkCredentials
                '------------------------------------------------------------------------
                If NeedCredentials Then
                    lobjRet.Credentials = New NetworkCredential(Login, Password)
                End If
                '------------------------------------------------------------------------
            Case Else   'eUserProxy
                ' Any type other than the two above is built as a user proxy from Address and
                ' Port.
                lobjRet = New WebProxy(Address, Port)
                '-------------------------------------------------------------------
                If NeedCredentials Then
                    lobjRet.Credentials = New NetworkCredential(Login, Password)
                End If
                '-------------------------------------------------------------------
        End Select
        '-----------------------------------------------------------------
        Return lobjRet
        '-----------------------------------------------------------------
    End Function
    '------------------------------------------------------------------------------------------
    Public Shared Function GetProxyIni() As IWebProxy
        ' A new instance starts from the property defaults, so keys missing from the INI fall back
        ' to them.
        Dim lPxy As New ProxyManager
        lPxy.LoadFromIni()
        Return lPxy.GetProxy
    End Function
    '------------------------------------------------------------------------------------------
    Public Function LoadFromIni() As Boolean
        Dim lblnRet = True
        Try
            ' An unknown code matches no case and leaves Type unchanged, which on a new instance
            ' is eSystemProxy.
            Dim lstrTyp = EcSystem.IniGet(INI_FILE, INI_OPTS, "UpdProxy", "A")
            Select Case lstrTyp
                Case "N" : Type = eProxyType.eNoProxy
                Case "Y" : Type = eProxyType.eUserProxy
                Case "A" : Type = eProxyType.eSystemProxy
            End Select
            Address = EcSystem.IniGet(INI_FILE, INI_OPTS, "UpdProxyIP", Address)
            ' A non-numeric port such as "abc" makes CInt throw, so the method returns False with
            ' Type and Address already updated while Login, Password and NeedCredentials keep
            ' their old values.
            Port = CInt(EcSystem.IniGet(INI_FILE, INI_OPTS, "UpdProxyPort", Port.ToString))
            Login = EcSystem.IniGet(INI_FILE, INI_OPTS, "UpdProxyLogin", "")
            Password = EcSystem.IniGet(INI_FILE, INI_OPTS, "UpdProxyPW", "")
            ' Credentials are inferred from the login alone, so a login of "  " gives False even
            ' when a password is stored.
            NeedCredentials = Login.Trim.Length > 0
        Catch ex As Exception : lblnRet = False
        End Try
        Return lblnRet
    End Function
    '------------------------------------------------------------------------------------------
    Public Function SaveToIni() As Boolean
        Dim lblnRet = True
        Try
            Select Case Type
                Case eProxyType.eNoProxy : EcSystem.IniSet(INI_FILE, INI_OPTS, "UpdProxy", "N")
                Case eProxyType.eSystemProxy : EcSystem.IniSet(INI_FILE, INI_OPTS, "UpdProxy", "A")
                Case eProxyType.eUserProxy : EcSystem.IniSet(INI_FILE, INI_OPTS, "UpdProxy", "Y")
            End Select
            EcSystem.IniSet(INI_FILE, INI_OPTS, "UpdProxyIP", Address)
            EcSystem.IniSet(INI_FILE, INI_OPTS, "UpdProxyPort", Port.ToString)
            ' Blank values are written when credentials are off, so the next LoadFromIni reads an
            ' empty login and sets NeedCredentials to False.
            If NeedCredentials Then
                EcSystem.IniSet(INI_FILE, INI_OPTS, "UpdProxyLogin", Login)
                EcSystem.IniSet(INI_FILE, INI_OPTS, "UpdProxyPW", Password)
            Else
                EcSystem.IniSet(INI_FILE, INI_OPTS, "UpdProxyLogin", "")
                EcSystem.IniSet(INI_FILE, INI_OPTS, "UpdProxyPW", "")
            End If
        Catch ex As Exception : lblnRet = False
        End Try
        Return lblnRet
    End Function
    '------------------------------------------------------------------------------------------
    Public Function TestProxy() As Boolean
        Dim lblnRet As Boolean = True
        LastTestResult = String.Empty
        Try
            ' The test always requests this fixed URL through whatever proxy the current settings
            ' produce.
            Dim objHW As HttpWebRequest = CType(WebRequest.Create("http://www.google.com"), HttpWebRequest)
            objHW.Method = "GET"
            objHW.Proxy = GetProxy()
            Dim objHR As HttpWebResponse = Nothing
            Try
                objHR = CType(objHW.GetResponse(), HttpWebResponse)
            Catch wex As WebException When TypeOf wex.Response Is HttpWebResponse
                objHR = CType(wex.Response, HttpWebResponse)
            End Try
            ' Only status 200 counts as success, and every other status returns False while the
            ' message is still filled in below.
            If Not objHR.StatusCode = HttpStatusCode.OK Then
                lblnRet = False
            End If
            Select Case objHR.StatusCode
                Case Is = HttpStatusCode.ProxyAuthenticationRequired
                    ' A 407 is reported as invalid credentials only when a user proxy was given a
                    ' login, and any other 407, including a system proxy with credentials, is
                    ' reported as credentials being required.
                    If Type = eProxyType.eUserProxy AndAlso NeedCredentials Then
                        LastTestResult = "Le credenziali di accesso specificate non sono valide!"
                    Else
                        LastTestResult = "Il server proxy richiede le credenziali di accesso."
                    End If
                Case Else
                    LastTestResult = objHR.StatusDescription
            End Select
            objHR.Close()
        Catch ex As Exception
            ' Any other exception, such as a network failure, ends the test with its message and
            ' False.
            LastTestResult = ex.Message
            lblnRet = False
        End Try
        Return lblnRet
    End Function

End Class
