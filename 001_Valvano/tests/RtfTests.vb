Imports System.Globalization
Imports System.Threading
Imports Valvano

' Template RTF reports (clsEcRtfSplit / clsRTF) and the page settings of EcRftPage.
Public Class RtfTests

    ' A host report class, as programs derive it, reaching the protected report steps.
    Private Class Fattura
        Inherits clsRTF
        Public Sub Pagina(vblnLandscape As Boolean)
            PageBeforeOrientation(vblnLandscape)
        End Sub
        Public Sub Aggiungi(vstrRpt As String, vobjVal As Object)
            ReportAuto(vstrRpt, vobjVal)
        End Sub
        Public Sub AggiungiRiga(vstrRpt As String, vobjRow As DataRow)
            ReportAutoResDRow(vstrRpt, vobjRow)
        End Sub
    End Class
    Public Class Riga
        Public Property Importo As Double
    End Class
    Public Class Cliente
        Public Property Nome As String
        Public Property Righe As New List(Of Riga)
    End Class

    <Fact>
    Public Sub TemplateReportFillsPlaceholdersAndSavesTheJobRtf()
        Using k As New AppDataKit
            IO.File.WriteAllText(Path.Combine(k.Dir, "Fattura.rpt"),
                "{\rtf1\ansi \'abtx.Nome\'bb: \'abF2.Righe(1).Importo\'bb \'abtx.AD.EcPageUserName\'bb/\'abtx.AD.EcPageOnlyFileName\'bb\par")
            Dim r As New Fattura
            Dim strJob = Path.Combine(k.Dir, "Lavoro.doc")
            Assert.True(r.ReportNewHeadFoot("Studio Rossi", "Via Roma 1", strJob))
            r.ReportPath(k.Dir)
            Dim c As New Cliente With {.Nome = "Rossi {SRL}"}
            c.Righe.Add(New Riga With {.Importo = 1})
            c.Righe.Add(New Riga With {.Importo = 1234.5})
            r.Aggiungi("Fattura", c)
            Dim t As New DataTable
            t.Columns.Add("Descr", GetType(String)) : t.Columns.Add("Importo", GetType(Double))
            t.Rows.Add("Caldaia", DBNull.Value)
            r.AggiungiRiga("\'abtx.Descr\'bb=\'abf2.Importo\'bb}", t.Rows(0))
            Dim s = r.ReportCloseAndGet()
            Assert.Equal("{\*\EcRptName Fattura}" & vbCrLf &
                         "{\rtf1\ansi  Rossi \{SRL\}:  1.234,50  Studio Rossi/ Lavoro\par" & vbCrLf &
                         " Caldaia= 0,00}", s)
            Assert.False(r.ReportEmpty())
            ' No program is associated with .RTF here: OpenApps answers <= 32 and nothing waits.
            Dim ret = k.WithoutOpener(Function() r.RtfSaveAndOpenAuto(strJob, "", "_1", True, Nothing))
            Assert.InRange(ret, 0, 32)
            Assert.Equal(s, IO.File.ReadAllText(Path.Combine(k.Dir, "Lavoro_1.RTF")))
            Assert.Empty(k.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub PageSettingsFromEcMenuGiveMarginsHeaderFooterAndOrientation()
        Using k As New AppDataKit
            IO.Directory.CreateDirectory(Path.Combine(k.AppData, "Valvano"))
            Dim pg As New EcRftPage With {.MarginLeft = 20, .Head1Left = "&N", .Head1Right = "&f",
                .Head2Left = "", .Head2Right = "&I", .Foot1Left = "&d", .Foot1Right = EcRftPage.ConvEnum2Tag(EcRftPage.ePageTag.PageTotal)}
            pg.ImgHead2Right = New Bitmap(40, 10)
            Assert.True(pg.SaveToIni())
            Assert.Equal("20", EcSystem.IniGet("Ec-Menu", "RtfPage", "MarginLeft", ""))
            Assert.Equal(ChrW(255), EcSystem.IniGet("Ec-Menu", "RtfPage", "Head2Left", ""))

            Dim r As New Fattura
            r.ReportNewHeadFoot("Studio Rossi", "Via Roma 1", Path.Combine(k.Dir, "Lavoro.doc"))
            r.Pagina(False)
            r.ReportAdd("Testo", True)
            r.Pagina(False)
            r.Pagina(True)
            Dim s = r.ReportCloseAndGet()
            Assert.Contains("\paperw11907\paperh16839\margl1134\margr850\margt850\margb850", s)
            Assert.Contains("\pard\tqr\tx9923\i\fs16\f1 Studio Rossi\tab Lavoro\i0\par", s)
            Assert.Contains("\tab{\pict\pngblip\picw40\pich10\picscalex100\picscaley100", s)
            Assert.Contains(" " & Now.ToShortDateString & "\tab Pagina {\field{\*\fldinst PAGE}{\fldrslt }} di {\field{\*\fldinst NUMPAGES}{\fldrslt }}\i0\par", s)
            Assert.Contains("Testo\pard\page\par", s)
            Assert.Contains("\sect\sectd\lndscpsxn\pgwsxn16839\pghsxn11907\marglsxn1134", s)
            Assert.Contains("\pard\tqr\tx14855", s)
            r.ReportKill()

            ' Sample writes EcMenu.RTF beside the header images and opens it.
            k.WithoutOpener(Function()
                                pg.Sample(Nothing)
                                Return 0
                            End Function)
            Dim strSample = IO.File.ReadAllText(pg.RptTestName)
            Assert.StartsWith("{\rtf1\ansi", strSample)
            Assert.Contains("\clbgbdiag \cellx9923", strSample)
            Assert.Empty(k.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub ComboItemsAndTagsMatchEnumOrder()
        Dim cbo As New ComboBox
        EcRftPage.LoadComboItems(cbo)
        Assert.Equal(EcRftPage.ePageTag.Custom, CType(cbo.Items.Count, EcRftPage.ePageTag))
        For i = 0 To cbo.Items.Count - 1
            Assert.Equal(CType(i, EcRftPage.ePageTag), EcRftPage.ConvTag2Enum(EcRftPage.ConvEnum2Tag(i)))
        Next
        Assert.Equal(EcRftPage.ePageTag.Custom, EcRftPage.ConvTag2Enum("Pagina &p"))
    End Sub
End Class

' Shared by the RTF and uecText tests: a temp folder as application data (INI files, images),
' the Italian culture of the product, and a watch that answers any message box the code shows
' (Ignore where offered, else closes it) and keeps its text.
Friend Class AppDataKit
    Implements IDisposable
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "appdata-" & Guid.NewGuid.ToString("N").Substring(0, 8))
    Public ReadOnly AppData As String
    Public ReadOnly Dialogs As New List(Of String)
    Private ReadOnly mobjCulture As CultureInfo = Thread.CurrentThread.CurrentCulture
    Private ReadOnly mstrXdg As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")
    Private WithEvents mobjTimer As New Windows.Forms.Timer With {.Interval = 200}

    Public Sub New()
        AppData = Path.Combine(Dir, "config")
        IO.Directory.CreateDirectory(AppData)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", AppData)
        Assert.Equal(AppData, Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData))
        Thread.CurrentThread.CurrentCulture = New CultureInfo("it-IT")
        mobjTimer.Start()
    End Sub

    Private Sub mobjTimer_Tick(sender As Object, e As EventArgs) Handles mobjTimer.Tick
        For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList()
            ' Mono's message box draws its text and keeps it in a private field.
            Dim fld = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            Dialogs.Add(f.Text & ": " & If(fld Is Nothing, "", CStr(fld.GetValue(f))))
            Dim cmd = f.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.DialogResult = DialogResult.Ignore)
            If cmd IsNot Nothing Then cmd.PerformClick() Else f.Close()
        Next
    End Sub

    ' Runs the call with a PATH where no file opener (xdg-open and the like) can be found.
    Public Function WithoutOpener(Of T)(fn As Func(Of T)) As T
        Dim strPath = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", Dir)
        Try
            Return fn()
        Finally
            Environment.SetEnvironmentVariable("PATH", strPath)
        End Try
    End Function

    ' Pumps messages until the condition holds or the time runs out.
    Public Shared Function WaitFor(cond As Func(Of Boolean), Optional intMs As Integer = 3000) As Boolean
        Dim t = Now.AddMilliseconds(intMs)
        Do Until cond() OrElse Now > t
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Return cond()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        mobjTimer.Stop()
        Thread.CurrentThread.CurrentCulture = mobjCulture
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", mstrXdg)
        Try
            IO.Directory.Delete(Dir, True)
        Catch ex As Exception
        End Try
    End Sub
End Class
