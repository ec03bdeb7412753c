''' <summary>
''' Funzioni di sistema: file INI (regole Win32), percorsi, file, programmi associati, registro,
''' proprietà per nome, immagini e decodifica. Le cartelle di Windows che Mono restituisce vuote
''' (o che su Linux non esistono) puntano tutte a un'unica cartella: &lt;ApplicationData&gt;/Windows.
''' </summary>
Public Module EcSystem

    '------------------------------------------------------------------------------------------
    ' Impostati dal programma ospite; qui nessuno li scrive.
    '------------------------------------------------------------------------------------------
    Public IsTrial As Boolean
    Public KeyProduct As Integer
    Public mstrExpDate As String

#Region " INI "

    ' Un nome senza cartella sta in WinDir, come per GetPrivateProfileString; il nome è usato
    ' così com'è (senza aggiungere estensioni).
    Private Function IniFile(ByVal vstrFile As String) As String
        If InStr(vstrFile, "\") = 0 AndAlso InStr(vstrFile, "/") = 0 Then Return WinDir() & vstrFile
        Return vstrFile
    End Function

    Private Function IniLines(ByVal vstrFile As String) As List(Of String)
        If Not ExistFile(vstrFile) Then Return New List(Of String)
        Return New List(Of String)(IO.File.ReadAllLines(vstrFile, System.Text.Encoding.Default))
    End Function

    ' Indice della riga "[sezione]" (-1 se manca) e della riga della chiave (-1 se manca);
    ' rintEnd = indice dopo l'ultima riga non vuota della sezione.
    Private Function IniFind(ByVal vobjLines As List(Of String), ByVal vstrSection As String, ByVal vstrKey As String, ByRef rintKey As Integer, ByRef rintEnd As Integer) As Integer
        Dim lintSec As Integer = -1, lintI As Integer, lstrLine As String, lintEq As Integer
        rintKey = -1 : rintEnd = -1
        For lintI = 0 To vobjLines.Count - 1
            lstrLine = vobjLines(lintI).Trim
            If lstrLine.StartsWith("[") AndAlso lstrLine.EndsWith("]") Then
                If lintSec > -1 Then Exit For
                If String.Equals(lstrLine.Substring(1, lstrLine.Length - 2).Trim, vstrSection, StringComparison.OrdinalIgnoreCase) Then lintSec = lintI : rintEnd = lintI + 1
            ElseIf lintSec > -1 AndAlso lstrLine.Length > 0 Then
                rintEnd = lintI + 1
                lintEq = lstrLine.IndexOf("="c)
                If rintKey = -1 AndAlso lintEq > 0 AndAlso Not lstrLine.StartsWith(";") AndAlso
                   String.Equals(lstrLine.Substring(0, lintEq).Trim, vstrKey, StringComparison.OrdinalIgnoreCase) Then rintKey = lintI
            End If
        Next
        Return lintSec
    End Function

    ' Chiave mancante (o file/sezione mancanti) -> vstrDefault. Spazi ai lati e una coppia di
    ' virgolette attorno al valore vengono tolti, come fa Win32.
    Public Function IniGet(ByVal vstrFile As String, ByVal vstrSection As String, ByVal vstrKey As String, Optional ByVal vstrDefault As String = "") As String
        Dim lobjLines As List(Of String) = IniLines(IniFile(vstrFile))
        Dim lintKey As Integer, lintEnd As Integer
        IniFind(lobjLines, vstrSection, vstrKey, lintKey, lintEnd)
        If lintKey = -1 Then Return vstrDefault
        Dim lstrVal As String = lobjLines(lintKey).Substring(lobjLines(lintKey).IndexOf("="c) + 1).Trim
        If lstrVal.Length > 1 AndAlso (lstrVal.StartsWith("""") AndAlso lstrVal.EndsWith("""") OrElse lstrVal.StartsWith("'") AndAlso lstrVal.EndsWith("'")) Then
            lstrVal = lstrVal.Substring(1, lstrVal.Length - 2)
        End If
        Return lstrVal
    End Function

    ' Crea file e sezione se mancano; la chiave nuova va dopo l'ultima riga della sezione.
    ' vstrValue = Nothing cancella la chiave (come WritePrivateProfileString).
    Public Sub IniSet(ByVal vstrFile As String, ByVal vstrSection As String, ByVal vstrKey As String, ByVal vstrValue As String)
        Dim lstrFile As String = IniFile(vstrFile)
        Dim lobjLines As List(Of String) = IniLines(lstrFile)
        Dim lintKey As Integer, lintEnd As Integer
        Dim lintSec As Integer = IniFind(lobjLines, vstrSection, vstrKey, lintKey, lintEnd)
        Dim lstrLine As String = vstrKey & "=" & vstrValue
        If vstrValue Is Nothing Then
            If lintKey = -1 Then Exit Sub
            lobjLines.RemoveAt(lintKey)
        ElseIf lintKey > -1 Then
            lobjLines(lintKey) = lstrLine
        ElseIf lintSec > -1 Then
            lobjLines.Insert(lintEnd, lstrLine)
        Else
            lobjLines.Add("[" & vstrSection & "]")
            lobjLines.Add(lstrLine)
        End If
        IO.File.WriteAllText(lstrFile, String.Join(vbCrLf, lobjLines) & vbCrLf, System.Text.Encoding.Default)
    End Sub

    ' Legge [PERCORSI] vstrKey; se manca: cartella programmi (INSTALLAZIONE) o archivi (altre
    ' chiavi) di Ec-Menu più vstrSubFolder. "...\" iniziale = INSTALLAZIONE dello stesso file,
    ' come Item.IniGetPathUs. Termina con "\".
    Public Function IniGetPath(ByVal vstrFile As String, ByVal vstrKey As String, ByVal vstrSubFolder As String) As String
        Dim lstrDef As String = RemoveSlash(If(vstrKey = "INSTALLAZIONE", CfgUser.IniGetPathDef, CfgUser.IniGetArch))
        If vstrSubFolder <> "" Then lstrDef = lstrDef & "\" & vstrSubFolder
        Dim lstrPath As String = RemoveSlash(IniGet(vstrFile, "PERCORSI", vstrKey, lstrDef))
        If lstrPath.StartsWith("...\") Then
            lstrPath = lstrPath.Replace("...\", IniGet(vstrFile, "PERCORSI", "INSTALLAZIONE", ""))
        End If
        Return AddSlash(lstrPath)
    End Function

    ' Codice di due lettere minuscole ("it", "en"...) della lingua dell'interfaccia.
    Public Function IniGetLanguage() As String
        Return Globalization.CultureInfo.CurrentUICulture.TwoLetterISOLanguageName
    End Function

#End Region

#Region " Percorsi e file "

    Public Function AddSlash(ByVal vstrPath As String) As String
        If vstrPath = "" OrElse vstrPath.EndsWith("\") Then Return vstrPath
        Return vstrPath & "\"
    End Function

    Public Function RemoveSlash(ByVal vstrPath As String) As String
        If vstrPath IsNot Nothing AndAlso vstrPath.EndsWith("\") Then Return vstrPath.Substring(0, vstrPath.Length - 1)
        Return vstrPath
    End Function

    ' Posizione (base 1) dell'ultimo "\", 0 se non c'è.
    Public Function LastSlash(ByVal vstrPath As String) As Integer
        Return InStrRev(vstrPath, "\")
    End Function

    Public Function ExistFile(ByVal vstrFile As String) As Boolean
        Try
            Return IO.File.Exists(vstrFile)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' vblnOnlyContent = True svuota la cartella e la lascia; False la cancella con il contenuto.
    Public Function DirKill(ByVal vstrPath As String, ByVal vblnOnlyContent As Boolean) As Boolean
        Try
            If vblnOnlyContent Then
                For Each lstrFile As String In IO.Directory.GetFiles(vstrPath) : IO.File.Delete(lstrFile) : Next
                For Each lstrDir As String In IO.Directory.GetDirectories(vstrPath) : IO.Directory.Delete(lstrDir, True) : Next
            Else
                IO.Directory.Delete(vstrPath, True)
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' Crea un file vuoto e unico nella cartella temporanea: <temp>\<prefisso><esadecimale>.tmp
    Public Function OpenTemp(ByRef rstrFile As String, ByVal vstrPrefix As String) As Boolean
        Try
            rstrFile = IO.Path.Combine(IO.Path.GetTempPath, vstrPrefix & Guid.NewGuid.ToString("N").Substring(0, 8).ToUpper & ".tmp")
            IO.File.Open(rstrFile, IO.FileMode.CreateNew).Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' Apre file o indirizzo con il programma associato. Come ShellExecute: > 32 = aperto,
    ' 2 = file non trovato, 31 = nessuna associazione.
    Public Function OpenApps(ByVal vstrFile As String) As Integer
        Try
            Process.Start(New ProcessStartInfo(vstrFile) With {.UseShellExecute = True})
            Return 33
        Catch ex As Exception
            Return If(ExistFile(vstrFile), 31, 2)
        End Try
    End Function

    ' "" se l'utente annulla; rbytFilterIndex torna con il filtro scelto.
    Public Function SaveDlgFile(ByVal vobjOwner As IWin32Window, ByVal vstrTitle As String, ByVal vstrDefExt As String, ByVal vstrInitDir As String,
                                ByVal vstrFilter As String, ByVal vstrFileName As String, ByRef rbytFilterIndex As Byte) As String
        Using lobjDlg As New SaveFileDialog
            lobjDlg.Title = vstrTitle
            lobjDlg.DefaultExt = vstrDefExt
            lobjDlg.InitialDirectory = vstrInitDir
            lobjDlg.Filter = vstrFilter
            lobjDlg.FileName = vstrFileName
            If rbytFilterIndex > 0 Then lobjDlg.FilterIndex = rbytFilterIndex
            If lobjDlg.ShowDialog(vobjOwner) <> DialogResult.OK Then Return ""
            rbytFilterIndex = CByte(lobjDlg.FilterIndex)
            Return lobjDlg.FileName
        End Using
    End Function

    ' vstrKey completa di radice ("HKEY_CURRENT_USER\..."); "" se chiave o valore mancano.
    Public Function GetRegistry(ByVal vstrKey As String, ByVal vstrValue As String) As String
        Try
            Dim lobjVal As Object = Microsoft.Win32.Registry.GetValue(vstrKey, vstrValue, Nothing)
            Return If(lobjVal Is Nothing, "", lobjVal.ToString)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ' Cartella di sistema di Windows; fuori da Windows (o se vuota) la cartella unica
    ' <ApplicationData>/Windows, creata se manca.
    Private Function WinFolder(ByVal venuFolder As Environment.SpecialFolder) As String
        Dim lstrPath As String = Environment.GetFolderPath(venuFolder)
        If lstrPath = "" OrElse IO.Path.DirectorySeparatorChar <> "\"c Then
            lstrPath = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Windows")
            IO.Directory.CreateDirectory(lstrPath)
        End If
        Return lstrPath
    End Function

    Public Function WinDir() As String
        Return AddSlash(WinFolder(Environment.SpecialFolder.Windows))
    End Function

    Public Function GetSystemX86Folder() As String
        Return WinFolder(Environment.SpecialFolder.SystemX86)
    End Function

    Public Function GetCommonProgramFilesX86Folder() As String
        Return WinFolder(Environment.SpecialFolder.CommonProgramFilesX86)
    End Function

    Public Function GetECCommonAppDataPath() As String
        Return WinFolder(Environment.SpecialFolder.CommonApplicationData)
    End Function

    ' Versione di prova: i programmi stanno nella cartella del programma avviato.
    Public Function GetTrialInstallPath() As String
        Return RemoveSlash(Application.StartupPath)
    End Function

#End Region

#Region " Proprietà per nome "

    ' Proprietà (o campo) per nome; vobjIndex per le proprietà con indice, es. "Item" con {i}.
    Public Function GetObjValue(ByVal vobjObj As Object, ByVal vstrName As String, ByVal vobjIndex() As Object) As Object
        Return CallByName(vobjObj, vstrName, CallType.Get, If(vobjIndex, New Object() {}))
    End Function

    ' Le proprietà senza Set pubblico (sola lettura) vengono saltate.
    Public Sub SetObjValue(ByVal vobjObj As Object, ByVal vstrName As String, ByVal vobjValue As Object, ByVal vobjIndex() As Object)
        Dim lobjProps = vobjObj.GetType.GetProperties.Where(Function(p) String.Equals(p.Name, vstrName, StringComparison.OrdinalIgnoreCase)).ToArray
        If lobjProps.Length > 0 AndAlso Not lobjProps.Any(Function(p) p.GetSetMethod() IsNot Nothing) Then Exit Sub
        Dim lobjArgs As New List(Of Object)
        If vobjIndex IsNot Nothing Then lobjArgs.AddRange(vobjIndex)
        lobjArgs.Add(vobjValue)
        CallByName(vobjObj, vstrName, CallType.Let, lobjArgs.ToArray)
    End Sub

#End Region

#Region " Immagini e decodifica "

    ' Nuova bitmap delle dimensioni di vrecDest con l'immagine disegnata dentro; con
    ' vblnKeepRatio l'immagine mantiene le proporzioni ed è centrata.
    Public Function ScaleImage(ByVal vobjImg As Image, ByVal vrecDest As Rectangle, ByVal vblnHighQuality As Boolean, ByVal vblnKeepRatio As Boolean) As Bitmap
        Dim lobjBmp As New Bitmap(vrecDest.Width, vrecDest.Height)
        Dim lrecDraw As New Rectangle(0, 0, vrecDest.Width, vrecDest.Height)
        If vblnKeepRatio Then
            Dim ldblScale As Double = Math.Min(vrecDest.Width / vobjImg.Width, vrecDest.Height / vobjImg.Height)
            lrecDraw.Width = CInt(vobjImg.Width * ldblScale) : lrecDraw.Height = CInt(vobjImg.Height * ldblScale)
            lrecDraw.X = (vrecDest.Width - lrecDraw.Width) \ 2 : lrecDraw.Y = (vrecDest.Height - lrecDraw.Height) \ 2
        End If
        Using g As Graphics = Graphics.FromImage(lobjBmp)
            If vblnHighQuality Then g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            g.DrawImage(vobjImg, lrecDraw)
        End Using
        Return lobjBmp
    End Function

    ' Decodifica Rijndael (AES) CBC; il risultato è testo UTF-8. Chiave o dati non validi
    ' sollevano CryptographicException.
    Public Function EcDy(ByVal vbytData() As Byte, ByVal vbytKey() As Byte, ByVal vbytIV() As Byte, ByVal venuPadding As System.Security.Cryptography.PaddingMode) As String
        Using lobjAlg As New System.Security.Cryptography.RijndaelManaged
            lobjAlg.Mode = System.Security.Cryptography.CipherMode.CBC
            lobjAlg.Padding = venuPadding
            lobjAlg.Key = vbytKey
            lobjAlg.IV = vbytIV
            Using lobjDec As System.Security.Cryptography.ICryptoTransform = lobjAlg.CreateDecryptor()
                Return System.Text.Encoding.UTF8.GetString(lobjDec.TransformFinalBlock(vbytData, 0, vbytData.Length))
            End Using
        End Using
    End Function

    ' La chiave del prodotto non c'è: nessuna chiave utilizzabile, quindi EcDy fallisce.
    Public Function KeyCrypt() As Byte()
        Return New Byte() {}
    End Function

#End Region

End Module
