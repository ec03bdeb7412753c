' The namespace holds a layer material record, a layer that owns one material, and two adapters
' that present a list of layers for binding. clsStratigrafiaAdapter stores one heat-flow direction
' and one element type. It wraps each Strato in a StratoAdapter that keeps a reference back to it,
' so every layer's computed values use those shared settings when passed to CalcoliStratigrafia
' routines. The adapter's text properties format those results and show "-" for negative values,
' with -1 marking a value that does not apply. Layer numbers are rewritten in list order each time
' the parent's Stratigrafia is read, and the calculations that compare NumStrato rely on that read
' happening first.
Namespace Stratigrafia

    Partial Public Class MaterialeStrato
        Inherits ElementoGenerico

        ''' <summary>
        ''' Material fields are written only through the properties below, and most of those setters
        ''' call SetModified; the fields the constructor does not set keep the language defaults of
        ''' Nothing or zero.
        ''' </summary>
        Private mstrCod As String
        Private meFam As CalcoliStratigrafia.eMatFamiglie
        Private mstrDescrizione As String = ""
        Private msngSpess As Single
        Private msngCond As Single
        Private mintPercMaggCond As Integer
        Private msngPerm50 As Single
        Private msngPerm95 As Single
        Private msngCapTerm As Single
        Private msngMassaVol As Single
        Private mstrCodDisegno As String = ""
        ''' <summary>
        ''' Read and written only while Famiglia is eIntercapedine; the stored value is kept but
        ''' hidden when the family changes.
        ''' </summary>
        Private meTipoInter As CalcoliStratigrafia.eTipoInterc
        ''' <summary>
        ''' These panel fields are exposed only while Famiglia is ePannelloTubo or eIsolanti; under
        ''' any other family the getters return "" or -1.
        ''' </summary>
        Private mstrCodPannello As String
        Private mintPassoMin As Integer
        Private mintPassoMax As Integer
        Private mintPassoStep As Integer
        Private mintHBugna As Integer

        Private mstrNormaRif As String
        Private msngResistenza As Single
        Private msngMassaSup As Single
        Private msngTrasmittanza As Single
        Private mstrIMGPath As String
        Private mintCodiceStruttura As Integer

        Private mstrTipol As String
        Private mobjStrato As Strato

        Private mdblE As Double = 0.0 'Modulo di elasticità
        Private mdblNu As Double = 0.0 'Coefficiente di Poisson
        Private mdblEta As Double = 0.0 'n = Rh

        ''' <summary>
        ''' The parent is passed to the base class, and the main fields are reset to empty, zero or
        ''' None. Fields not listed here, such as mstrNormaRif, mstrTipol and msngResistenza, keep
        ''' Nothing or zero.
        ''' </summary>
        Public Sub New(Optional ByVal vobjParent As ElementoGenerico = Nothing)

            MyBase.New(vobjParent)

            mstrCod = ""
            meFam = CalcoliStratigrafia.eMatFamiglie.eNone
            mstrDescrizione = ""
            msngSpess = 0
            msngCond = 0
            mintPercMaggCond = 0
            msngPerm50 = 0
            msngPerm95 = 0
            msngCapTerm = 0
            msngMassaVol = 0
            mstrCodDisegno = ""
            meTipoInter = CalcoliStratigrafia.eTipoInterc.None
            mstrCodPannello = ""
            mintPassoMin = 0
            mintPassoMax = 0
            mintPassoStep = 0

        End Sub

        Public Property Codice() As String
            Get
                Codice = mstrCod
            End Get
            Set(ByVal Value As String)
                mstrCod = Value
                ' SetModified runs on every assignment, including one that stores the value
                ' already held.
                SetModified()
            End Set
        End Property

        Public Property Famiglia() As CalcoliStratigrafia.eMatFamiglie
            Get
                Famiglia = meFam
            End Get
            Set(ByVal Value As Valvano.Stratigrafia.CalcoliStratigrafia.eMatFamiglie)
                meFam = Value
                SetModified()
            End Set
        End Property

        Public Property Descrizione() As String
            Get
                Descrizione = mstrDescrizione
            End Get
            Set(ByVal Value As String)
                mstrDescrizione = Value
                SetModified()
            End Set
        End Property

        ''' <summary>
        ''' Strato copies this value once in its constructor, so a later change here does not reach
        ''' an existing layer's own Spessore.
        ''' </summary>
        Public Property Spessore() As Single
            Get
                Spessore = msngSpess
            End Get
            Set(ByVal Value As Single)
                msngSpess = Value
                SetModified()
            End Set
        End Property

        Public Property Conduttivita() As Single
            Get
                Conduttivita = msngCond
            End Get
            Set(ByVal Value As Single)
                msngCond = Value
                SetModified()
            End Set
        End Property

        Public Property PercMaggCond() As Integer
            Get
                PercMaggCond = mintPercMaggCond
            End Get
            Set(ByVal Value As Integer)
                mintPercMaggCond = Value
                SetModified()
            End Set
        End Property

        Public Property Perm50() As Single
            Get
                Perm50 = msngPerm50
            End Get
            Set(ByVal Value As Single)
                msngPerm50 = Value
                SetModified()
            End Set
        End Property

        Public Property Perm95() As Single
            Get
                Perm95 = msngPerm95
            End Get
            Set(ByVal Value As Single)
                msngPerm95 = Value
                SetModified()
            End Set
        End Property

        Public Property CapacitaTermica() As Single
            Get
                CapacitaTermica = msngCapTerm
            End Get
            Set(ByVal Value As Single)
                msngCapTerm = Value
                SetModified()
            End Set
        End Property

        Public Property MassaVol() As Single
            Get
                MassaVol = msngMassaVol
            End Get
            Set(ByVal Value As Single)
                msngMassaVol = Value
                SetModified()
            End Set
        End Property

        Public Property CodDisegno() As String
            Get
                CodDisegno = mstrCodDisegno
            End Get
            Set(ByVal Value As String)
                mstrCodDisegno = Value
                SetModified()
            End Set
        End Property

        Public Property NormaRif() As String
            Get
                Return mstrNormaRif
            End Get
            Set(value As String)
                mstrNormaRif = value
                SetModified()
            End Set
        End Property


        Public Property TipoIntercapedine() As CalcoliStratigrafia.eTipoInterc
            Get
                ' The stored value is not cleared when the family changes. If Famiglia moves away
                ' from eIntercapedine and back, the earlier type shows again.
                If Famiglia = CalcoliStratigrafia.eMatFamiglie.eIntercapedine Then
                    TipoIntercapedine = meTipoInter
                Else
                    TipoIntercapedine = CalcoliStratigrafia.eTipoInterc.None
                End If
            End Get
            Set(ByVal Value As Valvano.Stratigrafia.CalcoliStratigrafia.eTipoInterc)
                ' Assignments made while Famiglia is anything else are dropped without error, so
                ' Famiglia has to be set before TipoIntercapedine.
                If Famiglia = CalcoliStratigrafia.eMatFamiglie.eIntercapedine Then
                    meTipoInter = Value
                    SetModified()
                End If
            End Set
        End Property

        Public Property CodPannello() As String
            Get
                ' The getter exposes the code only for ePannelloTubo or eIsolanti and returns ""
                ' otherwise.
                If Famiglia = CalcoliStratigrafia.eMatFamiglie.ePannelloTubo _
                    OrElse Famiglia = CalcoliStratigrafia.eMatFamiglie.eIsolanti Then
                    CodPannello = mstrCodPannello
                Else
                    CodPannello = ""
                End If
            End Get
            Set(ByVal Value As String)
                ' Unlike the getter and the other panel setters, this setter stores the code
                ' whatever the family. A value set before Famiglia is therefore kept and appears
                ' once the family qualifies.
                mstrCodPannello = Value
                SetModified()
            End Set
        End Property

        ''' <summary>
        ''' The getter returns -1 for families other than ePannelloTubo and eIsolanti, and the
        ''' setter ignores values under those families. PassoMax, PassoStep and HBugna below follow
        ''' the same rule, so Famiglia must be set before any of them.
        ''' </summary>
        Public Property PassoMin() As Integer
            Get
                If Famiglia = CalcoliStratigrafia.eMatFamiglie.ePannelloTubo _
                    OrElse Famiglia = CalcoliStratigrafia.eMatFamiglie.eIsolanti Then
                    PassoMin = mintPassoMin
                Else
                    PassoMin = -1
                End If
            End Get
            Set(ByVal Value As Integer)
                If Famiglia = CalcoliStratigrafia.eMatFamiglie.ePannelloTubo _
                    OrElse Famiglia = CalcoliStratigrafia.eMatFamiglie.eIsolanti Then
                    mintPassoMin = Value
                    SetModified()
                End If
            End Set
        End Property

        Public Property PassoMax() As Integer
            Get
                If Famiglia = CalcoliStratigrafia.eMatFamiglie.ePannelloTubo _
                    OrElse Famiglia = CalcoliStratigrafia.eMatFamiglie.eIsolanti Then
                    PassoMax = mintPassoMax
                Else
                    PassoMax = -1
                End If
            End Get
            Set(ByVal Value As Integer)
                If Famiglia = CalcoliStratigrafia.eMatFamiglie.ePannelloTubo _
                    OrElse Famiglia = CalcoliStratigrafia.eMatFamiglie.eIsolanti Then
                    mintPassoMax = Value
                    SetModified()
                End If
            End Set
        End Property

        Public Property PassoStep() As Integer
            Get
                If Famiglia = CalcoliStratigrafia.eMatFamiglie.ePannelloTubo _
                    OrElse Famiglia = CalcoliStratigrafia.eMatFamiglie.eIsolanti Then
                    PassoStep = mintPassoStep
                Else
                    PassoStep = -1
                End If
            End Get
            Set(ByVal Value As Integer)
                If Famiglia = CalcoliStratigrafia.eMatFamiglie.ePannelloTubo _
                    OrElse Famiglia = CalcoliStratigrafia.eMatFamiglie.eIsolanti Then
                    mintPassoStep = Value
                    SetModified()
                End If
            End Set
        End Property

        Public Property HBugna() As Integer
            Get
                If Famiglia = CalcoliStratigrafia.eMatFamiglie.ePannelloTubo _
                    OrElse Famiglia = CalcoliStratigrafia.eMatFamiglie.eIsolanti Then
                    HBugna = mintHBugna
                Else
                    HBugna = -1
                End If
            End Get
            Set(ByVal Value As Integer)
                If Famiglia = CalcoliStratigrafia.eMatFamiglie.ePannelloTubo _
                    OrElse Famiglia = CalcoliStratigrafia.eMatFamiglie.eIsolanti Then
                    mintHBugna = Value
                    SetModified()
                End If
            End Set
        End Property

        Public Property Resistenza() As Single
            Get
                Return msngResistenza
            End Get
            Set(ByVal value As Single)
                msngResistenza = value
                SetModified()
            End Set
        End Property

        Public Property Tipologia() As String
            Get
                Return (mstrTipol)
            End Get
            Set(ByVal Value As String)
                mstrTipol = Value
                SetModified()
            End Set

        End Property

        Public Property MassaSuperficiale() As Single
            Get
                Return (msngMassaSup)
            End Get
            Set(ByVal Value As Single)
                msngMassaSup = Value
                SetModified()
            End Set
        End Property

        Public Property Trasmittanza() As Single
            Get
                Return (msngTrasmittanza)
            End Get
            Set(ByVal Value As Single)
                msngTrasmittanza = Value
                SetModified()
            End Set
        End Property

        Public Property IMGPath() As String
            Get
                Return (mstrIMGPath)
            End Get
            Set(ByVal value As String)
                mstrIMGPath = value
                SetModified()
            End Set
        End Property

        ''' <summary>
        ''' This is a separate reference from Parent. Strato's constructor and Clone set the
        ''' material's Parent, not this property, so it stays Nothing until something assigns it.
        ''' </summary>
        Public Property Strato() As Strato
            Get
                Return (mobjStrato)
            End Get
            Set(ByVal value As Strato)
                mobjStrato = value
                SetModified()
            End Set
        End Property

        Public Property CodiceStruttura() As Integer
            Get
                Return (mintCodiceStruttura)
            End Get
            Set(ByVal Value As Integer)
                mintCodiceStruttura = Value
                SetModified()
            End Set
        End Property

        Public Property E() As Double
            Get
                Return mdblE
            End Get
            Set(ByVal value As Double)
                mdblE = value
                SetModified()
            End Set
        End Property

        Public Property Nu() As Double
            Get
                Return mdblNu
            End Get
            Set(ByVal value As Double)
                mdblNu = value
                SetModified()
            End Set
        End Property

        Public Property Eta() As Double
            Get
                Return mdblEta
            End Get
            Set(ByVal value As Double)
                mdblEta = value
                SetModified()
            End Set
        End Property

        ''' <summary>
        ''' Parses a material code into a number and two flags, writing the results to the ByRef
        ''' arguments.
        ''' </summary>
        Public Shared Sub Caratteristiche(ByVal vstrCode As String, ByRef rintCodice As Integer, ByRef rblnValvano As Boolean, ByRef rblnPann As Boolean)

            Dim lstrCode As String

            ' An empty code, or Nothing, which VB compares equal to "", leaves all three outputs
            ' exactly as the caller passed them.
            If vstrCode <> "" Then

                lstrCode = Trim(vstrCode)

                ' Every non-empty code starts with rblnValvano True, and only a "u" prefix clears
                ' it. rblnPann is never set False here, so the caller must initialise it.
                rblnValvano = True
                ' A "p" in second place, in either case, sets rblnPann and is cut out before the
                ' prefix is read. For example, "eP12" becomes "e12", giving 12 with both flags
                ' True.
                If LCase(Mid(lstrCode, 2, 1)) = "p" Then
                    rblnPann = True
                    lstrCode = Left(lstrCode, 1) & Mid(lstrCode, 3)
                End If

                ' "e" and "p" leave rblnValvano True, while "u" clears it, so "u7" gives 7 with
                ' rblnValvano False. Without a known letter the whole code is taken as the
                ' number, as in "42". The text is converted to Integer implicitly, so a
                ' non-numeric remainder throws.
                Select Case LCase(Left(lstrCode, 1))
                Case "e"
                    rintCodice = Mid(lstrCode, 2)
                Case "u"
                    rintCodice = Mid(lstrCode, 2)
                    rblnValvano = False
                Case "p"
                    rintCodice = Mid(lstrCode, 2)
                    rblnPann = True
                Case Else
                    ' The second-place cut applies here too: "1p5" becomes "15" and gives 15 with
                    ' rblnPann True.
                    rintCodice = lstrCode
                End Select

            End If

        End Sub

    End Class

    ''' <summary>
    ''' Wraps one layer for display and editing. Its bd properties return raw numbers, and its ST_
    ''' and MT_ properties return formatted text, both using the heat flow, element type and layer
    ''' list of the parent adapter.
    ''' </summary>
    Public Class StratoAdapter

        Private mobjStrato As Strato

        ''' <summary>
        ''' Holds the owning list adapter, so changing its HeatFlow or TipoElem changes the values
        ''' every layer adapter computes on its next read.
        ''' </summary>
        Private mobjParent As clsStratigrafiaAdapter

        Public Sub New(ByVal vobjStrato As Strato, ByVal vobjParent As clsStratigrafiaAdapter)

            mobjStrato = vobjStrato
            mobjParent = vobjParent

        End Sub

        Public ReadOnly Property Strato() As Strato
            Get
                Return (mobjStrato)
            End Get
        End Property

        ''' <summary>
        ''' Reads and writes the layer's own thickness, not the material's Spessore, which keeps the
        ''' value it had when the layer was built.
        ''' </summary>
        Public Property Spessore() As Single
            Get
                Return mobjStrato.Spessore
            End Get
            Set(ByVal Value As Single)
                mobjStrato.Spessore = Value
            End Set
        End Property

        Public ReadOnly Property NumStrato() As Integer
            Get
                Return mobjStrato.NumStrato
            End Get
        End Property

        Public ReadOnly Property bdMatCod() As String
            Get
                Return mobjStrato.Materiale.Codice
            End Get
        End Property

        Public ReadOnly Property bdSpessore() As Single
            Get
                Return mobjStrato.Spessore
            End Get
        End Property

        Public ReadOnly Property bdMatDescr() As String
            Get
                Return mobjStrato.Materiale.Descrizione
            End Get
        End Property

        Public ReadOnly Property bdMatCond() As Single
            Get
                ' The conductivity depends on the parent's current heat flow as well as on the
                ' layer.
                Return CalcoliStratigrafia.CalcolaConduttivitaMateriale(mobjStrato, mobjParent.HeatFlow)
            End Get
        End Property

        Public ReadOnly Property bdMatR() As Single
            Get
                ' Reading the parent's Stratigrafia here renumbers every layer before the
                ' resistance routine runs.
                Return CalcoliStratigrafia.CalcolaResTermicaMateriale(mobjParent.Stratigrafia, mobjStrato, mobjParent.TipoElem, mobjParent.HeatFlow)
            End Get
        End Property

        Public Property bdCoeffCorrCond() As Single
            Get
                Return mobjStrato.CoeffCorrCond
            End Get
            Set(value As Single)
                mobjStrato.CoeffCorrCond = value
            End Set
        End Property

        ''' <summary>
        ''' -1 marks a value that does not apply: a cavity that is not NonVent, or a pipe panel. For
        ''' a NonVent cavity, the equivalent conductivity is the thickness divided by 1000, then
        ''' divided by the cavity resistance; for example, 50 and 0.18 give about 0.278. Any other
        ''' family multiplies the material conductivity by the layer's correction factor; for
        ''' example, 1.1 times 0.04 gives 0.044.
        ''' </summary>
        Public ReadOnly Property bdMatCondCorr() As Single
            Get
                Dim lsngRet As Single = 0
                Dim lobjMat As MaterialeStrato = mobjStrato.Materiale
                Select Case lobjMat.Famiglia
                    Case CalcoliStratigrafia.eMatFamiglie.eIntercapedine
                        Select Case lobjMat.TipoIntercapedine
                            Case CalcoliStratigrafia.eTipoInterc.NonVent
                                Dim ldblRes As Double = CalcoliStratigrafia.ResIntercNonV(mobjStrato.Spessore, mobjParent.HeatFlow)
                                ' The division is done only when the resistance is nonzero; a zero
                                ' resistance leaves the result at 0 rather than -1.
                                If ldblRes <> 0 Then lsngRet = EcBase.Sng2Dbl(mobjStrato.Spessore / 1000) / ldblRes
                            Case CalcoliStratigrafia.eTipoInterc.None
                                lsngRet = -1
                            Case Else
                                lsngRet = -1
                        End Select
                    Case CalcoliStratigrafia.eMatFamiglie.ePannelloTubo
                        lsngRet = -1
                    Case Else
                        lsngRet = mobjStrato.CoeffCorrCond * lobjMat.Conduttivita
                End Select
                ' Only the local reference is cleared; the material stays attached to the layer.
                lobjMat = Nothing
                Return (lsngRet)
            End Get
        End Property

        ''' <summary>
        ''' First decides whether the layer is excluded, giving -1, based on what IntercDVpresenti
        ''' reports for the whole layer list. It then computes the resistance: from ResIntercNonV
        ''' for a NonVent cavity, or as thickness divided by 1000, then divided by the corrected
        ''' conductivity, for other non-panel families. For example, 100 with a conductivity of 0.5
        ''' and a factor of 1 gives 0.2.
        ''' </summary>
        Public ReadOnly Property bdMatRCorr() As Single
            Get
                Dim lsngRet As Single = 0
                Dim lintPos1stDV As Integer = 0
                Dim lintCntDV As Integer = 0
                ' Left at its default of 0 when the call returns True, so no position cut applies
                ' in that case.
                Dim lintPos2ndDV As Integer
                ' On a False return, the count variable's value is moved to lintPos2ndDV and the
                ' count is zeroed, so only the position test below can exclude the layer.
                If Not CalcoliStratigrafia.IntercDVpresenti(mobjParent.Stratigrafia, mobjParent.TipoElem, lintPos1stDV, lintCntDV) Then
                    lintPos2ndDV = lintCntDV
                    lintCntDV = 0
                End If
                ' The implicit Integer-to-Boolean conversion treats any nonzero count as True, and
                ' then every layer gets -1.
                If lintCntDV Then
                    lsngRet = -1
                Else
                    If lintPos2ndDV Then
                        ' For eSof, layers numbered up to and including the position are excluded;
                        ' for every other element type, layers from the position onward are
                        ' excluded. NumStrato is current because the Stratigrafia read above
                        ' renumbered the layers.
                        Select Case mobjParent.TipoElem
                            Case CalcoliStratigrafia.eTipoElem.eSof
                                If CShort(mobjStrato.NumStrato) <= lintPos2ndDV Then lsngRet = -1
                            Case Else
                                If CShort(mobjStrato.NumStrato) >= lintPos2ndDV Then lsngRet = -1
                        End Select

                    End If
                End If
                ' -1 also serves as the skip marker here, which is why the exclusion tests must
                ' run before the material is examined.
                If lsngRet <> -1 Then
                    Dim lobjMat As MaterialeStrato = mobjStrato.Materiale
                    Select Case lobjMat.Famiglia
                        Case CalcoliStratigrafia.eMatFamiglie.eIntercapedine
                            Select Case lobjMat.TipoIntercapedine
                                Case CalcoliStratigrafia.eTipoInterc.NonVent
                                    lsngRet = CalcoliStratigrafia.ResIntercNonV(mobjStrato.Spessore, mobjParent.HeatFlow)
                                Case CalcoliStratigrafia.eTipoInterc.None
                                    lsngRet = -1
                                Case Else
                                    lsngRet = -1
                            End Select
                        Case CalcoliStratigrafia.eMatFamiglie.ePannelloTubo
                            lsngRet = -1
                        Case Else
                            Dim ldblRig As Double = EcBase.Sng2Dbl(mobjStrato.Spessore / 1000)
                            Dim ldblCond As Double = EcBase.Sng2Dbl(mobjStrato.CoeffCorrCond * lobjMat.Conduttivita)
                            ' A zero corrected conductivity, from a zero factor or a zero material
                            ' value, leaves the result at 0 instead of dividing.
                            If ldblCond <> 0 Then lsngRet = ldblRig / ldblCond
                    End Select
                    lobjMat = Nothing
                End If
                Return (lsngRet)
            End Get
        End Property

        Public ReadOnly Property bdMatMassaVol() As Single
            Get
                Return CalcoliStratigrafia.CalcolaMassaVolMateriale(mobjStrato)
            End Get
        End Property

        Public ReadOnly Property bdCapTerm() As Single
            Get
                Return CalcoliStratigrafia.CalcolaCapTermMateriale(mobjStrato)
            End Get
        End Property

        Public ReadOnly Property bdMatPerm50() As Single
            Get
                ' Returns the result of CalcolaResVaporeCampoAsciutto for this layer within the
                ' parent's list, not the material's stored Perm50.
                Return CalcoliStratigrafia.CalcolaResVaporeCampoAsciutto(mobjParent.Stratigrafia, mobjStrato, mobjParent.TipoElem)
            End Get
        End Property

        ''' <summary>
        ''' E, Nu and Eta write through to the layer's material, so each assignment marks that
        ''' material modified.
        ''' </summary>
        Public Property E() As Double
            Get
                Return mobjStrato.Materiale.E
            End Get
            Set(ByVal value As Double)
                mobjStrato.Materiale.E = value
            End Set
        End Property

        Public Property Nu() As Double
            Get
                Return mobjStrato.Materiale.Nu
            End Get
            Set(ByVal value As Double)
                mobjStrato.Materiale.Nu = value
            End Set
        End Property

        Public Property Eta() As Double
            Get
                Return mobjStrato.Materiale.Eta
            End Get
            Set(ByVal value As Double)
                mobjStrato.Materiale.Eta = value
            End Set
        End Property

        Public ReadOnly Property ST_MatCond() As String
            Get

                Dim lsngCond As Single

                lsngCond = bdMatCond
                ' Negative values, including the -1 marker, show as "-". Others get three decimals
                ' using the current culture's separator, so 0.04 shows as "0.040".
                Return (IIf(lsngCond >= 0, String.Format("{0:0.000}", lsngCond), "-"))

            End Get
        End Property

        Public ReadOnly Property ST_MatCondCorr() As String
            Get

                Dim lsngCondCorr As Single

                lsngCondCorr = bdMatCondCorr
                Return (IIf(lsngCondCorr >= 0, String.Format("{0:0.000}", lsngCondCorr), "-"))

            End Get
        End Property

        Public ReadOnly Property ST_MatMassaVol() As String
            Get

                Dim lsngMassaVol As Single

                lsngMassaVol = bdMatMassaVol
                ' The "0" format rounds to a whole number, so 1800.4 shows as "1800".
                Return (IIf(lsngMassaVol >= 0, String.Format("{0:0}", lsngMassaVol), "-"))

            End Get
        End Property

        Public ReadOnly Property ST_CapTerm() As String
            Get

                Dim lsngCapTerm As Single

                lsngCapTerm = bdCapTerm
                Return (IIf(lsngCapTerm >= 0, String.Format("{0:0.00}", lsngCapTerm), "-"))

            End Get
        End Property

        Public ReadOnly Property ST_ResTerm() As String
            Get

                Dim lsngResTerm As Single

                lsngResTerm = bdMatR
                Return (IIf(lsngResTerm >= 0, String.Format("{0:0.000}", lsngResTerm), "-"))

            End Get
        End Property

        Public ReadOnly Property MT_Perm50() As String
            Get

                Dim lsngPerm50 As Single

                lsngPerm50 = bdMatPerm50
                Return (IIf(lsngPerm50 >= 0, String.Format("{0:0}", lsngPerm50), "-"))

            End Get
        End Property


    End Class

    ''' <summary>
    ''' Keeps the heat-flow direction and element type that every layer adapter reads, together with
    ''' the ordered list of those adapters.
    ''' </summary>
    Public Class clsStratigrafiaAdapter

        Private meHeatFlow As CalcoliStratigrafia.eHeatFlow = CalcoliStratigrafia.eHeatFlow.None
        Private meTipoElem As CalcoliStratigrafia.eTipoElem = CalcoliStratigrafia.eTipoElem.eNone
        Private mlstStratiAdapt As New EcBindingList(Of StratoAdapter)

        ''' <summary>
        ''' Wraps the given layers in their list order, and each adapter receives Me as its parent.
        ''' </summary>
        Public Sub New(ByVal vlstStrati As EcBindingList(Of [Strato]), ByVal veHeatFlow As CalcoliStratigrafia.eHeatFlow, ByVal veTipoElem As CalcoliStratigrafia.eTipoElem)

            meHeatFlow = veHeatFlow
            meTipoElem = veTipoElem


            For Each lobjStr As Strato In vlstStrati
                mlstStratiAdapt.Add(New StratoAdapter(lobjStr, Me))
            Next

        End Sub

        ''' <summary>
        ''' Starts with an empty list; layers are added through BuildStratigrafia.
        ''' </summary>
        Public Sub New()

            meHeatFlow = CalcoliStratigrafia.eHeatFlow.None
            meTipoElem = CalcoliStratigrafia.eTipoElem.eNone

        End Sub

        Public Property HeatFlow() As CalcoliStratigrafia.eHeatFlow
            Get
                Return meHeatFlow
            End Get
            Set(ByVal value As CalcoliStratigrafia.eHeatFlow)
                meHeatFlow = value
            End Set
        End Property

        Public Property TipoElem() As CalcoliStratigrafia.eTipoElem
            Get
                Return meTipoElem
            End Get
            Set(ByVal value As CalcoliStratigrafia.eTipoElem)
                meTipoElem = value
            End Set
        End Property

        ''' <summary>
        ''' Builds a new list on every read and numbers each layer from 1 in adapter order, writing
        ''' that number into the Strato and so marking it modified. The list is new, but it holds
        ''' the same Strato objects: edits to a layer are shared, while adding to or removing from
        ''' the returned list does not change the adapters.
        ''' </summary>
        Public ReadOnly Property Stratigrafia() As EcBindingList(Of [Strato])
            Get

                Dim llstStrati As New EcBindingList(Of [Strato])
                Dim lintCnt As Integer = 0

                For Each lobjStratoAdapt As StratoAdapter In mlstStratiAdapt
                    lintCnt = lintCnt + 1
                    lobjStratoAdapt.Strato.NumStrato = lintCnt
                    llstStrati.Add(lobjStratoAdapt.Strato)
                Next

                Return llstStrati

            End Get
        End Property

        ''' <summary>
        ''' Returns the live list, so reordering it changes the numbers assigned on the next
        ''' Stratigrafia read.
        ''' </summary>
        Public ReadOnly Property StratigrafiaAdapter() As EcBindingList(Of StratoAdapter)
            Get
                Return (mlstStratiAdapt)
            End Get
        End Property

        ''' <summary>
        ''' Sums the layers' own thicknesses; for example, layers of 20, 100 and 15 give 135. An
        ''' empty list gives 0. Reading Stratigrafia here also renumbers the layers.
        ''' </summary>
        Public ReadOnly Property SpessoreStruttura() As Single
            Get

                Dim lsngSpessore As Single = 0
                Dim llstStrati As EcBindingList(Of [Strato]) = Stratigrafia

                If llstStrati.Count > 0 Then
                    For lintIndice As Integer = 0 To llstStrati.Count - 1
                        lsngSpessore = lsngSpessore + llstStrati(lintIndice).Spessore
                    Next lintIndice
                End If

                Return (lsngSpessore)

            End Get
        End Property

        Public Sub BuildStratigrafia(ByVal vlstStrati As EcBindingList(Of [Strato]), ByVal veHeatFlow As CalcoliStratigrafia.eHeatFlow, ByVal veTipoElem As CalcoliStratigrafia.eTipoElem)

            meHeatFlow = veHeatFlow
            meTipoElem = veTipoElem


            ' Clearing the existing list, rather than replacing it, keeps the instance returned
            ' earlier by StratigrafiaAdapter valid for anything bound to it.
            mlstStratiAdapt.Clear()
            For Each lobjStr As Strato In vlstStrati
                mlstStratiAdapt.Add(New StratoAdapter(lobjStr, Me))
            Next

        End Sub

    End Class

    Partial Public Class Strato
        Inherits ElementoGenerico

        Private mintNum As Integer
        Private msngSpess As Single
        ''' <summary>
        ''' The layer owns this material, which points back to the layer through its Parent.
        ''' </summary>
        Private mudtMat As MaterialeStrato = Nothing
        Private msngCoffCorrCond As Single

        ''' <summary>
        ''' The material becomes owned by this layer through its Parent, and its thickness is copied
        ''' once. The correction factor starts at 1, so the corrected conductivity equals the
        ''' material's until it is changed. A Nothing material fails at the Parent assignment.
        ''' </summary>
        Public Sub New(ByVal vobjMat As MaterialeStrato)
            MyBase.New(Nothing)
            msngCoffCorrCond = 1
            mintNum = 0
            mudtMat = vobjMat
            mudtMat.Parent = Me
            msngSpess = mudtMat.Spessore
        End Sub

        Public Property NumStrato() As Integer
            Get
                NumStrato = mintNum
            End Get
            Set(ByVal Value As Integer)
                mintNum = Value
                SetModified()
            End Set
        End Property

        Public Property Spessore() As Single
            Get
                Spessore = msngSpess
            End Get
            Set(ByVal Value As Single)
                msngSpess = Value
                SetModified()
            End Set
        End Property

        Public Property Materiale() As MaterialeStrato
            Get
                Materiale = mudtMat
            End Get
            Set(ByVal Value As MaterialeStrato)
                ' Unlike the constructor, this setter does not set the new material's Parent or
                ' copy its thickness.
                mudtMat = Value
                SetModified()
            End Set
        End Property

        Public Property CoeffCorrCond() As Single
            Get
                Return (msngCoffCorrCond)
            End Get
            Set(ByVal Value As Single)
                msngCoffCorrCond = Value
                SetModified()
            End Set
        End Property

        ''' <summary>
        ''' The base clone copies the layer, and the material is then cloned separately, so the copy
        ''' and the original do not share a material.
        ''' </summary>
        Public Overrides Function Clone() As Object

            Dim lobjStr As Strato

            lobjStr = CType(MyBase.Clone, Strato)

            ' The layer's CloneState is given to the material before its Clone runs, so both are
            ' cloned under the same state.
            mudtMat.CloneState = Me.CloneState
            lobjStr.mudtMat = CType(mudtMat.Clone, MaterialeStrato)
            ' Points the cloned material's Parent at the new layer; without this, it would still
            ' refer to the original layer.
            lobjStr.mudtMat.Parent = lobjStr

            Return (lobjStr)

        End Function

    End Class

End Namespace
