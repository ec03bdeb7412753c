''' <summary>
''' Each procedure creates a new dialog and shows it modally, so the caller is blocked until the
''' user closes it.
''' </summary>
Public Module EcFormMod
    
    ''' <summary>
    ''' Mostra finestra di informazione sul prodotto
    ''' </summary>
    ''' <param name="vstrCodice">Codice prodotto</param>
    ''' <param name="vstrDescr">Descrizione dettagliata del prodotto</param>
    ''' <param name="vintMajor">Versione principale</param>
    ''' <param name="vintMinor">Versione secondaria</param>
    ''' <param name="vintRevision">Revisione</param>
    ''' <param name="vstrStudio">Nome studio</param>
    ''' <param name="vstrIndir">Indirizzo studio</param>
    ''' <param name="vstrNumero">Numeri telefonici</param>
    ''' <param name="vstrWeb">Web</param>
    ''' <param name="vstrCaptInf">Caption delle informazioni </param>
    ''' <param name="vstrCaptLic">Caption del destinatario</param>
    ''' <param name="vstrCaptVer">Caption della versione</param>
    ''' <param name="vstrCaptRev">Caption della revisione (SP)</param>
    ''' <param name="vstrPathFileIMG">Percorso dellìimmagine da inserire nell'about</param>
    ''' <param name="vstrEcAppVer">Info su versione della libreria applicativa</param>
    ''' <param name="vstrEcLibVer">Info su versione dslle librerie di base EC</param>
    Public Sub AboutEc(ByVal vstrCodice As String, ByVal vstrDescr As String, ByVal vintMajor As Short, ByVal vintMinor As Short, _
                       ByVal vintRevision As Short, ByVal vstrStudio As String, ByVal vstrIndir As String, _
                       ByVal vstrNumero As String, Optional ByVal vstrWeb As String = "", Optional ByVal vstrCaptInf As String = "", _
                       Optional ByVal vstrCaptLic As String = "", Optional ByVal vstrCaptVer As String = "", _
                       Optional ByVal vstrCaptRev As String = "", Optional ByVal vstrPathFileIMG As String = "", _
                       Optional ByVal vstrEcAppVer As String = "", Optional ByVal vstrEcLibVer As String = "")
        Dim objForm As New frmUEcAbout

        'Setta le informazioni sulla form di about
        objForm.SetCaption(vstrCodice, vstrDescr, vintMajor, vintMinor, vintRevision, vstrStudio, vstrIndir, vstrNumero, _
                           vstrWeb, vstrCaptInf, vstrCaptLic, vstrCaptVer, vstrCaptRev, vstrPathFileIMG, vstrEcAppVer, vstrEcLibVer)

        ' Nothing is read back from the about form after it closes.
        objForm.ShowDialog()
        objForm.Dispose()
    End Sub
        
    ''' <summary>
    ''' Mostra la form di aggiornamento dei dati del clientedello studio
    ''' </summary>
    ''' <param name="vstrStudio">Nome studio</param>
    ''' <param name="vstrIndir">Indirizzo studio</param>
    ''' <param name="vstrNumero">Numeri telefonici</param>
    ''' <param name="vblnLibero">Consente di inserire qualsiasi valore nei tre parametri</param>
    ''' <param name="rstrLavStudio">Nuovo valore del nome studio</param>
    ''' <param name="rstrLavIndir">Nuovo valore dell'indirizzo studio</param>
    ''' <returns>Indica l'aggiornamento</returns>
    Public Function DatiStudio(ByVal vstrStudio As String, ByVal vstrIndir As String, ByVal vstrNumero As String, ByVal vblnLibero As Boolean, _
                              ByRef rstrLavStudio As String, ByRef rstrLavIndir As String) As Boolean

        Dim objForm As New frmUEcStudio
            
        objForm.ShowItem(vstrStudio, vstrIndir, vstrNumero, vblnLibero, rstrLavStudio, rstrLavIndir)
        
        objForm.ShowDialog()

        ' A form shown with ShowDialog is hidden, not disposed, when the user closes it, so its
        ' text boxes can still be read here.
        If objForm.Updated = True Then
            ' The by-reference arguments are overwritten only when the form reports an update;
            ' otherwise the caller keeps its own values.
            rstrLavStudio = objForm.txtLavStudio.Text
            rstrLavIndir = objForm.txtLavIndir.Text
        End If
        ' Only the name and address come back; the phone numbers are never read from the form.
        DatiStudio = objForm.Updated

        objForm.Close()

        objForm = Nothing
    End Function
End Module
