Public Class EcMsg

#Region " Costruttore "
    Public Sub New()

        mstrTitle = ""

    End Sub
#End Region

#Region " Proprietà "


    Private mstrTitle As String
    Public Property MsgTitle() As String

        Get

            MsgTitle = mstrTitle

        End Get

        Set(ByVal Value As String)

            mstrTitle = Value

        End Set

    End Property

#End Region

#Region " Metodi "
    ''' <summary>
    ''' Gestione di un enore nei programmi
    ''' </summary>
    ''' <param name="objErr">Oggetto ErrObject relativo all'errore</param>
    ''' <param name="vstrProc">Nome della procedura che ha generato l'errore</param>
    ''' <returns>TRUE = Continue FALSE=Resume</returns>
    Public Function ErrNext(ByRef objErr As ErrObject, ByVal vstrProc As String) As Boolean
        ErrNext = True
        '*** Valore di Default: Continua ***
        Dim x As Integer = objErr.Number

        Select Case MessErr(objErr.Description, objErr.Source, objErr.Number, vstrProc)
            'Esce dalla procedura
            Case MsgBoxResult.Abort
                objErr.Raise(x)

                'Torna al punto di partenza senza proseguire
            Case MsgBoxResult.Retry
                ErrNext = False

                'Continua senza tornare al punto di partenza 
            Case MsgBoxResult.Ignore
        End Select

    End Function

    ''' <summary>
    ''' Apre un messaggio di testo con icona informativa
    ''' </summary>
    ''' <param name="vstrMess">Messaggio da visualizzare</param>
    ''' <param name="vstrStile">Stili disponibili x=Critical ?=Question !=Exclamation i=Information Diverso=Nessuno</param>
    ''' <param name="vvntTitle">Titolo del messaggio di test</param>
    Public Overloads Sub Message(ByVal vstrMess As String, Optional ByVal vstrStile As String = "x", Optional ByVal vvntTitle As String = "")
        '*************************************************************************
        '********************* Visualizza il messaggio *******************
        Dim objCurs As Cursor
        Dim vintStile As MsgBoxStyle


        If vvntTitle = "" Then
            vvntTitle = MsgTitle
        End If

        If RTrim(vstrMess) <> "" Then

            'Recupera il puntatore del mouse
            objCurs = Cursor.Current

            'Setta il puntatore in freccia
            Cursor.Current = Cursors.Default


            '********* Visualizza un Messaggio ************
            'Seleziona lo stile in base alle richieste 
            vintStile = MsgBoxStyle.OkOnly
            Select Case vstrStile
                Case "x"
                    vintStile = vintStile Or MsgBoxStyle.Critical
                Case "?"
                    vintStile = vintStile Or MsgBoxStyle.Question
                Case "!"
                    vintStile = vintStile Or MsgBoxStyle.Exclamation
                Case "i"
                    vintStile = vintStile Or MsgBoxStyle.Information
            End Select

            MsgBox(vstrMess, vintStile, vvntTitle)


            'Ripristica il puntatore precedente
            Cursor.Current = objCurs
        End If
    End Sub

    ''' <summary>
    ''' Visualizza la classica box di errore di VB6
    ''' </summary>
    ''' <param name="vstrDescr">Descrizione dell'errore</param>
    ''' <param name="vstrSource">Sorgente dell'errore</param>
    ''' <param name="vlngNumber">Numero dell'errore</param>
    ''' <param name="vstrFunction">Nome della funzione in cui si è verificato l'errore</param>
    ''' <returns>MsgBoxResult</returns>
    Public Function MessErr(ByVal vstrDescr As String, ByVal vstrSource As String, ByVal vlngNumber As Integer, Optional ByVal vstrFunction As String = "") As MsgBoxResult
        '******************************************************************************
        '*
        '* Routine: Visualizza le informazioni dell'errore
        '*
        '* Argomento: vstrDescr.........: Descrizione dell'errore 
        '*            vstrSource........: Sorgente di provenienza dell'errore
        '*            vlngNumber........: Numero dell'errore
        '*            vstrFunction......: Nome della funzione/sub in cui si è verifiacto l'errore
        '*
        '******************************************************************************
        On Error Resume Next

        Dim vstrMess As String


        '*************************************************************************************
        '******************** Comone del messaggio di errore *********************

        '*** Prepara Comune del messaggio di errore
        If vstrFunction = "" Then
            vstrMess = My.Resources.strEcMsg01
        Else
            vstrMess = String.Format(My.Resources.strEcMsg02, UCase(vstrFunction))
        End If

        '*** Prepara il messaggio di errore
        vstrMess = vstrMess & Chr(13) & My.Resources.strError & ": [" & vstrSource & "] " & vlngNumber & _
                   Chr(13) & Chr(10) & Chr(9) & vstrDescr

        '******************** Prepara i pulsanti sulla MsgBox *********************
        MessErr = MsgBoxResult.Abort
        MessErr = MsgBox(vstrMess, MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Critical Or MsgBoxStyle.DefaultButton2, MsgTitle)
    End Function

    ''' <summary>
    ''' Visualizza un messaggio
    ''' </summary>
    ''' <param name="vstrMsg">Messaggio da visualizzare</param>
    ''' <param name="vstrCheck">Intestazione della Please don't show this warning again! Setting</param>
    ''' <param name="rblnChkStatus">Valore in input e output dello stato del check</param>
    ''' <param name="vstrTitle">Titolo nella messagebox</param>
    Public Shared Function MessageBox(ByVal vstrMsg As String, ByVal vstrCheck As String, _
                                    ByRef rblnChkStatus As Boolean, Optional ByVal vstrTitle As String = Nothing, _
                                    Optional ByVal vintButtons As MessageBoxButtons = MessageBoxButtons.OK, _
                                    Optional ByVal vintIcon As MessageBoxIcon = MessageBoxIcon.None, _
                                    Optional ByVal vintDefaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1) As DialogResult

        Dim objMsg As New dlgMessage(), intCurrHgt As Integer

        objMsg.Font = SystemFonts.MessageBoxFont
        objMsg.lblMessage.Font = SystemFonts.MessageBoxFont
        objMsg.lblMessage.Text = vstrMsg
        intCurrHgt = objMsg.Height - objMsg.ClientSize.Height
        objMsg.Height = objMsg.lblMessage.Top + objMsg.lblMessage.Height + objMsg.lblMessage.Padding.Top + _
                         objMsg.lblMessage.Padding.Bottom + objMsg.chkRepeat.Height + objMsg.chkRepeat.Margin.Top + _
                         objMsg.chkRepeat.Margin.Bottom + objMsg.pnlCommand.Height + intCurrHgt
        objMsg.chkRepeat.Text = vstrCheck
        objMsg.chkRepeat.Checked = rblnChkStatus

        If vstrTitle Is Nothing Then
            objMsg.Text = My.Application.Info.Title
        Else
            objMsg.Text = vstrTitle
        End If

        Select Case vintButtons
            Case MessageBoxButtons.OK
                objMsg.cmdUno.Visible = False
                objMsg.cmdDue.Visible = False
                objMsg.cmdTre.Text = My.Resources.strMsgOK
                objMsg.cmdTre.DialogResult = DialogResult.OK
            Case MessageBoxButtons.OKCancel
                objMsg.cmdUno.Visible = False
                objMsg.cmdDue.Text = My.Resources.strMsgOK
                objMsg.cmdTre.Text = My.Resources.strMsgCancel
                objMsg.cmdDue.DialogResult = DialogResult.OK
                objMsg.cmdTre.DialogResult = DialogResult.Cancel
            Case MessageBoxButtons.RetryCancel
                objMsg.cmdUno.Visible = False
                objMsg.cmdDue.Text = My.Resources.strMsgRetry
                objMsg.cmdTre.Text = My.Resources.strMsgCancel
                objMsg.cmdDue.DialogResult = DialogResult.Retry
                objMsg.cmdTre.DialogResult = DialogResult.Cancel
            Case MessageBoxButtons.YesNo
                objMsg.cmdUno.Visible = False
                objMsg.cmdDue.Text = My.Resources.strMsgYes
                objMsg.cmdTre.Text = My.Resources.strMsgNo
                objMsg.cmdDue.DialogResult = DialogResult.Yes
                objMsg.cmdTre.DialogResult = DialogResult.No
            Case MessageBoxButtons.YesNoCancel
                objMsg.cmdUno.Text = My.Resources.strMsgYes
                objMsg.cmdDue.Text = My.Resources.strMsgNo
                objMsg.cmdTre.Text = My.Resources.strMsgCancel
                objMsg.cmdUno.DialogResult = DialogResult.Yes
                objMsg.cmdDue.DialogResult = DialogResult.No
                objMsg.cmdTre.DialogResult = DialogResult.Cancel
            Case MessageBoxButtons.AbortRetryIgnore
                objMsg.cmdUno.Text = My.Resources.strMsgAbort
                objMsg.cmdDue.Text = My.Resources.strMsgRetry
                objMsg.cmdTre.Text = My.Resources.strMsgIgnore
                objMsg.cmdUno.DialogResult = DialogResult.Abort
                objMsg.cmdDue.DialogResult = DialogResult.Retry
                objMsg.cmdTre.DialogResult = DialogResult.Ignore
        End Select

        Select Case vintIcon
            Case MessageBoxIcon.None
                objMsg.pnlIcon.Visible = False
            Case MessageBoxIcon.Error
                objMsg.picIcon.Image = My.Resources._109_AllAnnotations_Error_32x32_72
            Case MessageBoxIcon.Question
                objMsg.picIcon.Image = My.Resources._109_AllAnnotations_Help_32x32_72
            Case MessageBoxIcon.Warning
                objMsg.picIcon.Image = My.Resources._109_AllAnnotations_Warning_32x32_72
            Case MessageBoxIcon.Information
                objMsg.picIcon.Image = My.Resources._109_AllAnnotations_Info_32x32_72
        End Select

        objMsg.AcceptButton = objMsg.cmdTre
        objMsg.CancelButton = objMsg.cmdTre

        Select Case vintDefaultButton
            Case MessageBoxDefaultButton.Button1
                Select Case vintButtons
                    Case MessageBoxButtons.OKCancel, MessageBoxButtons.YesNo, MessageBoxButtons.RetryCancel
                        objMsg.AcceptButton = objMsg.cmdDue
                    Case MessageBoxButtons.YesNoCancel, MessageBoxButtons.AbortRetryIgnore
                        objMsg.AcceptButton = objMsg.cmdUno
                End Select
            Case MessageBoxDefaultButton.Button2
                Select Case vintButtons
                    Case MessageBoxButtons.OKCancel, MessageBoxButtons.YesNo, MessageBoxButtons.RetryCancel
                        objMsg.AcceptButton = objMsg.cmdTre
                        objMsg.CancelButton = objMsg.cmdDue
                    Case MessageBoxButtons.YesNoCancel, MessageBoxButtons.AbortRetryIgnore
                        objMsg.AcceptButton = objMsg.cmdDue
                        objMsg.CancelButton = objMsg.cmdTre
                End Select
            Case MessageBoxDefaultButton.Button3
                Select Case vintButtons
                    Case MessageBoxButtons.YesNoCancel, MessageBoxButtons.AbortRetryIgnore
                        objMsg.AcceptButton = objMsg.cmdTre
                        objMsg.CancelButton = objMsg.cmdUno
                End Select
        End Select

        objMsg.ShowDialog()

        rblnChkStatus = objMsg.chkRepeat.Checked
        MessageBox = objMsg.DialogResult

        objMsg.Close()
        objMsg = Nothing
    End Function
#End Region
End Class
