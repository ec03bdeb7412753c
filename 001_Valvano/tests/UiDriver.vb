Imports System.Reflection

''' <summary>
''' Test helper: answers, in order, the windows a test opens modally. A WinForms timer on the test's
''' thread keeps ticking inside the dialog's loop; each step waits until the topmost visible form has
''' the step's type name, then runs (posted, so nested dialogs open outside the tick). Mono's message
''' box is "MessageBoxForm"; Texts collects "title|text" of each one. After 20 s the top form is closed.
''' </summary>
Friend Class UiDriver
    Implements IDisposable

    Private ReadOnly mobjTimer As New Timer With {.Interval = 100}
    Private ReadOnly mobjSteps As New Queue(Of KeyValuePair(Of String, Action(Of Form)))
    Private ReadOnly mdtmStart As Date = Now
    Private mblnBusy As Boolean
    Public ReadOnly Texts As New List(Of String)

    Public Sub New()
        AddHandler mobjTimer.Tick, AddressOf Tick
        mobjTimer.Start()
    End Sub

    Public Function Answer(ByVal vstrFormType As String, ByVal vobjAct As Action(Of Form)) As UiDriver
        mobjSteps.Enqueue(New KeyValuePair(Of String, Action(Of Form))(vstrFormType, vobjAct))
        Return Me
    End Function

    ' A message box: records its text and clicks the button named after vintResult (Mono's buttons
    ' carry no DialogResult).
    Public Function AnswerMsgBox(ByVal vintResult As DialogResult) As UiDriver
        Return Answer("MessageBoxForm", Sub(f)
                                            Texts.Add(f.Text & "|" & CStr(f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                                            Dim aobjBtn() As Button = f.GetType.GetField("buttons", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
                                            aobjBtn.First(Function(b) b IsNot Nothing AndAlso b.Text = vintResult.ToString).PerformClick()
                                        End Sub)
    End Function

    Public ReadOnly Property Done As Boolean
        Get
            Return mobjSteps.Count = 0 AndAlso Not mblnBusy
        End Get
    End Property

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
        Dim frm As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Visible)
        If frm Is Nothing OrElse mblnBusy Then Return
        If (Now - mdtmStart).TotalSeconds > 20 Then frm.Close() : Return
        If mobjSteps.Count = 0 OrElse frm.GetType.Name <> mobjSteps.Peek.Key Then Return
        Dim objAct As Action(Of Form) = mobjSteps.Dequeue.Value
        mblnBusy = True
        frm.BeginInvoke(New MethodInvoker(Sub()
                                              mblnBusy = False
                                              objAct(frm)
                                          End Sub))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mobjTimer.Dispose()
    End Sub
End Class
