''' <summary>
''' Classe per gestire una form di splash con incluse le info sul cliente
''' </summary>
Public Class EcForm

    ''' <summary>
    ''' One splash form per instance; SplashClose closes it and clears this field.
    ''' </summary>
    Private frmEcSplash As New frmUEcSplash 'form di splash
    ''' <summary>
    ''' Set when the splash is shown; SplashClose measures its delay from this moment.
    ''' </summary>
    Private dtmSplash As Date 'Splash Start
    
    ''' <summary>
    ''' Attiva lo splash con l'immagine, le informazioni  sulla codifica del prodotto, 
    ''' il tipolo di licenza (DEMO/TOTAL/OEM) e il riferimento al nome del file dell'immagine
    ''' </summary>
    ''' <param name="vstrCodice">Codice prodotto</param>
    ''' <param name="vstrDescr">Descrizione prodotto (quella che appare in splash)</param>
    ''' <param name="vintMajor">Versione principale</param>
    ''' <param name="vintMinor">Versione minore</param>
    ''' <param name="vstrPathFileIMG">Percorso dell'immagine da utilizzare</param>
    ''' <param name="vstrCaptLic">Caption infomazioni sulla licenza</param>
    ''' <param name="vstrCaptVer">Caption Versione</param>
    ''' <returns>Codice errore. 0=Ok</returns>
    Public Function SplashOpen(ByVal vstrCodice As String, ByVal vstrDescr As String, _
                                    ByVal vintMajor As Short, ByVal vintMinor As Short, _
                                    Optional ByVal vstrPathFileIMG As String = "", _
                                    Optional ByVal vstrCaptLic As String = "", Optional ByVal vstrCaptVer As String = "") As Short

        SplashOpen = 0

        On Error Resume Next

        'Assegna informazioni da visualizzare in Splash
        frmEcSplash.SetCaption(vstrCodice, vstrDescr, vintMajor, vintMinor, vstrPathFileIMG, vstrCaptLic, vstrCaptVer)

        'Visualizza la splashscreen che senza bordo e dimensionabile
        frmEcSplash.Show()

        dtmSplash = Now

        '***************************************************************************
        '******* Routine da eseguire durante la visualizzazione della form *********

        SplashOpen = Err.Number

    End Function

    ''' <summary>
    ''' Assegna le informazioni sull'utente alla form di Splas
    ''' </summary>
    ''' <param name="vstrStudio">Nome studio</param>
    ''' <param name="vstrIndir">Indirizzo studio</param>
    ''' <param name="vstrNumero">Numeri telefonici</param>
    Public Sub SplashUser(ByVal vstrStudio As String, ByVal vstrIndir As String, ByVal vstrNumero As String)
        frmEcSplash.SetCliente(vstrStudio, vstrIndir, vstrNumero)
    End Sub

    ''' <summary>
    ''' Chiude lo Splash
    ''' </summary>
    ''' <param name="vintDelay">Delay in secondi</param>
    Public Sub SplashClose(Optional ByVal vintDelay As Short = 2)

        'Visualizza se stesso in modo da resertare il contatore del TimeOut
        frmEcSplash.Activate()
        ' Refresh paints the form at once, so it is drawn before the wait loop below keeps the
        ' thread busy.
        frmEcSplash.Refresh()

        'sospende il programma per X sec
        Do
        Loop While DateDiff(DateInterval.Second, dtmSplash, Now) < vintDelay

        ' The wait counts from SplashOpen, not from this call. With the default 2 and a splash
        ' opened 5 seconds earlier it ends at once. If SplashOpen never ran, dtmSplash is the
        ' minimum date and there is no wait.
        frmEcSplash.Close()
        ' From here the field is Nothing, so SplashUser and SplashClose need a new EcForm
        ' instance.
        frmEcSplash = Nothing
    End Sub

End Class
