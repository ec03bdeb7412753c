Imports System.ComponentModel
Imports System.Reflection
Imports Valvano

' Messages, log files, background tasks and messenger, dialogs.
Public Class MessagesTests

    <Fact>
    Public Sub MessageShowsTheTextUnderTheTitleAndBlankShowsNothing()
        Dim objMsg As New EcMsg With {.MsgTitle = "Titolo"}
        Using ui = New UiDriver().AnswerMsgBox(DialogResult.OK).AnswerMsgBox(DialogResult.OK)
            objMsg.Message("   ")
            objMsg.Message("Attenzione", "!")
            objMsg.Message("Fatto", "i", "Altro")
            Assert.Equal({"Titolo|Attenzione", "Altro|Fatto"}, ui.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub ErrNextRetriesIgnoresOrRaisesAsTheUserAnswers()
        Dim objMsg As New EcMsg With {.MsgTitle = "Titolo"}
        Err.Clear()
        Err.Number = 5 : Err.Source = "Modulo" : Err.Description = "Descrizione"
        Using ui = New UiDriver().AnswerMsgBox(DialogResult.Retry).AnswerMsgBox(DialogResult.Ignore).AnswerMsgBox(DialogResult.Abort)
            Assert.False(objMsg.ErrNext(Err, "Calcola"))
            Assert.True(objMsg.ErrNext(Err, "Calcola"))
            Assert.ThrowsAny(Of Exception)(Sub() objMsg.ErrNext(Err, "Calcola"))
            Assert.Equal("Titolo|Si è verificato un errore nella funzione CALCOLA." & vbCr & "Errore: [Modulo] 5" & vbCrLf & vbTab & "Descrizione", ui.Texts(0))
        End Using
        Err.Clear()
    End Sub

    ' Enter and Esc as the form gets them from the keyboard.
    Private Shared Sub Key(ByVal frm As Form, ByVal vintKey As Keys)
        GetType(Form).GetMethod("ProcessDialogKey", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, New Object() {vintKey})
    End Sub

    <Fact>
    Public Sub MessageBoxKeepsTheDontShowAgainBoxAndAnswersEnterAndEscPerTheDefaultButton()
        Dim blnChk As Boolean = False
        Dim objSeen As New List(Of String)
        Using ui = New UiDriver().
            Answer("dlgMessage", Sub(f)
                                     objSeen.Add(f.Text & "|" & Find(Of Label)(f, "lblMessage").Text & "|" & Find(Of CheckBox)(f, "chkRepeat").Text)
                                     Find(Of CheckBox)(f, "chkRepeat").Checked = True
                                     Key(f, Keys.Enter)
                                 End Sub).
            Answer("dlgMessage", Sub(f) Key(f, Keys.Escape)).
            Answer("dlgMessage", Sub(f) Key(f, Keys.Escape)).
            Answer("dlgMessage", Sub(f) Key(f, Keys.Enter))
            Assert.Equal(DialogResult.No, EcMsg.MessageBox("Sovrascrivere?", "Non mostrare più", blnChk, "Titolo", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2))
            Assert.True(blnChk)
            Assert.Equal(DialogResult.Yes, EcMsg.MessageBox("Sovrascrivere?", "Non mostrare più", blnChk, "Titolo", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2))
            Assert.Equal(DialogResult.Cancel, EcMsg.MessageBox("Salvare?", "", blnChk, "Titolo", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning))
            Assert.Equal(DialogResult.Yes, EcMsg.MessageBox("Salvare?", "", blnChk, "Titolo", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning))
        End Using
        Assert.Equal({"Titolo|Sovrascrivere?|Non mostrare più"}, objSeen)
    End Sub

    <Fact>
    Public Sub LogManagerWritesTheDailyFileAndErasesOldOnes()
        Dim strDir As String = Path.Combine(Path.GetTempPath, "log-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(strDir)
        Dim strToday As String = Path.Combine(strDir, "app_" & Now.ToString("yyyyMMdd") & ".log")
        Dim strCurDir As String = Environment.CurrentDirectory
        Try
            ECLogManager.fileName = Path.Combine(strDir, "app.log")
            ECLogManager.addLog("mai", ECLogManager.LOG_LEVEL_VALUES.LOG_ERROR)
            Assert.False(File.Exists(strToday))
            ECLogManager.logLevel = ECLogManager.LOG_LEVEL_VALUES.LOG_TEST
            Assert.Equal(0, ECLogManager.addLog("errore", ECLogManager.LOG_LEVEL_VALUES.LOG_ERROR))
            ECLogManager.addLog("dettaglio", ECLogManager.LOG_LEVEL_VALUES.LOG_DEBUG)
            Assert.Matches("^\S+ \S+ <\d+\.\d+> - errore\r?\n$", File.ReadAllText(strToday))
            File.WriteAllText(Path.Combine(strDir, "altro.log"), "")
            Assert.Equal(0, ECLogManager.eraseOldLogFiles(1))
            Assert.True(File.Exists(strToday))
            Threading.Thread.Sleep(20)
            Assert.Equal(0, ECLogManager.eraseOldLogFiles(0))
            Assert.False(File.Exists(strToday))
            Assert.True(File.Exists(Path.Combine(strDir, "altro.log")))
            Environment.CurrentDirectory = strDir
            ECLogManager.fileName = "app.log"
            Assert.Equal(0, ECLogManager.eraseOldLogFiles(1))
        Finally
            ECLogManager.logLevel = ECLogManager.LOG_LEVEL_VALUES.LOG_NEVER
            ECLogManager.fileName = ""
            Environment.CurrentDirectory = strCurDir
            Directory.Delete(strDir, True)
        End Try
    End Sub

    <Fact>
    Public Sub ParallelTaskGivesTheIdThenTheResult()
        Dim objDone As New List(Of String)
        Using objTasks As New ECParallelTask With {.MaxParallelTasksNr = 1}
            AddHandler objTasks.TaskCompleted, Sub(id, res, st)
                                                   SyncLock objDone : objDone.Add(id & "=" & CStr(res)) : End SyncLock
                                               End Sub
            Dim intId1 As Integer = objTasks.Start(Function(p, w) CInt(p) * 2, 21)
            Dim intId2 As Integer = objTasks.Start(Function(p, w)
                                                       Throw New InvalidOperationException("no")
                                                   End Function, Nothing)
            Assert.Equal(intId1 + 1, intId2)
            Assert.True(objTasks.WaitAll({intId1, intId2}, 10000))
            Assert.Equal(42, objTasks.GetRetValue(intId1))
            Assert.Equal(ECParallelTask.TaskStatus.Completed, objTasks.GetStatus(intId1))
            Assert.Equal(ECParallelTask.TaskStatus.ErrorOccured, objTasks.GetStatus(intId2))
            Assert.Equal("no", objTasks.GetError(intId2).Message)
            Dim dtmEnd As Date = Now.AddSeconds(10)
            Do While objDone.Count < 2 AndAlso Now < dtmEnd : Threading.Thread.Sleep(20) : Loop
            Assert.Equal({intId1 & "=42", intId2 & "="}, objDone)
            objTasks.ShrinkTasksList()
            Assert.Equal(ECParallelTask.TaskStatus.Unknown, objTasks.GetStatus(intId1))
            Assert.False(objTasks.Wait(intId1, 10))
        End Using
    End Sub

    <Fact>
    Public Sub MessengerDeliversByTypeAndContextUntilUnregistered()
        Dim objGot As New List(Of String)
        Dim objMe As New Object
        Messenger.Default.Register(Of String)(objMe, Sub(s) objGot.Add("a:" & s))
        Messenger.Default.Register(Of String)(objMe, Sub(s) objGot.Add("c:" & s), "ctx")
        Messenger.Default.Send("uno")
        Messenger.Default.Send("due", "ctx")
        Messenger.Default.Send(3)
        Messenger.Default.Unregister(Of String)(objMe)
        Messenger.Default.Send("tre")
        Messenger.Default.Unregister(Of String)(objMe, "ctx")
        Messenger.Default.Send("quattro", "ctx")
        Assert.Equal({"a:uno", "c:due"}, objGot)
    End Sub

    <Fact>
    Public Sub SplashShowsProductAndUserThenCloses()
        Dim objSplash As New EcForm
        Assert.Equal(0S, objSplash.SplashOpen("EC 700", "Prodotto", 3, 5))
        objSplash.SplashUser("Studio Rossi", "Via Roma 1", "0123")
        Dim frm As Form = Application.OpenForms.Cast(Of Form).Last(Function(f) f.GetType.Name = "frmUEcSplash")
        Assert.Equal("EC 700|Prodotto|Versione 3.5|Prodotto concesso in licenza a:|Studio Rossi|Via Roma 1|0123",
                     String.Join("|", {"lblProductCode", "lblProductName", "lblVersion", "lblScritta", "lblNome", "lblIndirizzo", "lblNumero"}.Select(Function(n) Find(Of Label)(frm, n).Text)))
        Assert.NotNull(frm.BackgroundImage)
        objSplash.SplashClose(0)
        Assert.True(frm.IsDisposed)
    End Sub

    <Fact>
    Public Sub AboutShowsProductLicenseeAndVersionsAndOpensTheLink()
        Dim strDir As String = Path.Combine(Path.GetTempPath, "web-" & Guid.NewGuid.ToString("N"))
        Dim strWeb As String = Path.Combine(strDir, "web.sh")
        Directory.CreateDirectory(strDir)
        File.WriteAllText(strWeb, "#!/bin/sh" & vbLf & "touch """ & strDir & "/aperto""" & vbLf)
        Process.Start("chmod", "+x " & strWeb).WaitForExit()
        Dim strSeen As String = Nothing
        Using ui = New UiDriver().Answer("frmUEcAbout", Sub(f)
                                                            strSeen = f.Text & "|" & String.Join("|", {"lblProductName", "lblVersion", "lblLibrariesVer", "lblScritta", "lblNome"}.Select(Function(n) f.Controls(n).Text))
                                                            Dim lnk As LinkLabel = Find(Of LinkLabel)(f, "lnkWeb")
                                                            GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lnk, {New LinkLabelLinkClickedEventArgs(lnk.Links(0))})
                                                            Find(Of Button)(f, "cmdOK").PerformClick()
                                                        End Sub)
            AboutEc("EC 700", "Prodotto", 3, 5, 2, "Studio Rossi", "Via Roma 1", "0123", strWeb, vstrEcAppVer:="1.2", vstrEcLibVer:="3.4")
            Assert.True(ui.Done)
        End Using
        Assert.Equal("Informazioni su Prodotto|EC 700 - Prodotto|Versione 3.5.2|(T 1.2, L 3.4)|Prodotto concesso in licenza a:|Studio Rossi", strSeen)
        Dim dtmEnd As Date = Now.AddSeconds(10)
        Do Until File.Exists(Path.Combine(strDir, "aperto")) OrElse Now > dtmEnd : Threading.Thread.Sleep(50) : Loop
        Assert.True(File.Exists(Path.Combine(strDir, "aperto")))
        Directory.Delete(strDir, True)
    End Sub

    <Fact>
    Public Sub DatiStudioAsksForTheMissingNameThenReturnsTheEdits()
        Dim strStudio As String = "Vecchio", strIndir As String = "Via Vecchia"
        Using ui = New UiDriver().
            Answer("frmUEcStudio", Sub(f)
                                       Find(Of TextBox)(f, "txtLavStudio").Text = ""
                                       Find(Of Button)(f, "cmdOK").PerformClick()
                                   End Sub).
            AnswerMsgBox(DialogResult.OK).
            Answer("frmUEcStudio", Sub(f)
                                       Find(Of TextBox)(f, "txtLavStudio").Text = "Studio Nuovo"
                                       Find(Of Button)(f, "cmdOK").PerformClick()
                                   End Sub).
            Answer("frmUEcStudio", Sub(f) Find(Of Button)(f, "cmdAnnulla").PerformClick()).
            Answer("frmUEcStudio", Sub(f)
                                       Find(Of TextBox)(f, "txtLavStudio").Text = "Altro"
                                       f.Close()
                                   End Sub)
            Dim frmCaller As New Form
            frmCaller.Show()
            Assert.True(DatiStudio("Utente", "Via Utente", "0123", True, strStudio, strIndir))
            Assert.True(frmCaller.Enabled)
            Assert.Equal({"|Inserire il nome dello studio." & vbCrLf}, ui.Texts)
            Assert.Equal("Studio Nuovo", strStudio)
            Assert.Equal("Via Vecchia", strIndir)
            Assert.False(DatiStudio("Utente", "Via Utente", "0123", True, strStudio, strIndir))
            Assert.True(frmCaller.Enabled)
            Assert.Equal("Studio Nuovo", strStudio)
            ' Closed by its window, as a window manager closes it: as Annulla.
            Assert.False(DatiStudio("Utente", "Via Utente", "0123", True, strStudio, strIndir))
            Assert.True(frmCaller.Enabled)
            Assert.Equal("Studio Nuovo", strStudio)
            frmCaller.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ComboFormSelectsTheClickedItemAndRaisesClick()
        Using frm As Form = CType(Activator.CreateInstance(GetType(EcMsg).Assembly.GetType("Valvano.frmUEcCombo"), True), Form)
            Dim lvw As ListView = Find(Of ListView)(frm, "lvwCombo")
            lvw.View = View.List
            lvw.Items.AddRange({New ListViewItem("uno"), New ListViewItem("due")})
            Dim intClicks As Integer = 0
            AddHandler frm.Click, Sub() intClicks += 1
            frm.Show()
            Application.DoEvents()
            Dim ptItem As Point = lvw.Items(1).Bounds.Location + New Size(2, 2)
            ' With one-click activation the list activates the item on the same click.
            GetType(ListView).GetMethod("OnItemActivate", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lvw, {EventArgs.Empty})
            GetType(Control).GetMethod("OnMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lvw, {New MouseEventArgs(MouseButtons.Left, 1, ptItem.X, ptItem.Y, 0)})
            Assert.Equal(1, intClicks)
            Assert.Equal("due", lvw.SelectedItems(0).Text)
        End Using
    End Sub
End Class
