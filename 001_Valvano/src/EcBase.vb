Public Module EcBase

	Private Const MaxInt As Short = 32767
	'Vars for expression evaluator
	Const expSTATE_NONE As Integer = 0
	Const expSTATE_OPERAND As Integer = 1
	Const expSTATE_OPERATOR As Integer = 2
	Const expSTATE_UNARYOP As Integer = 3
	''' <summary>
	''' The marker cannot be produced by a number or an operator and contains no space, so it
	''' survives the space split in ExprEval.
	''' </summary>
	Const expUNARY_NEG As String = "(-)" 'per il riconoscimento interno della negazione unaria
	''' <summary>
	''' Used by CreateGrayscaledBitmap. The rows are the R, G, B and A inputs and the constant term;
	''' the columns are the outputs.
	''' </summary>
	Private colorMatrix()() As Single = New Single(4)() { _
   New Single() {0.3F, 0.3F, 0.3F, 0, 0}, _
   New Single() {0.1F, 0.1F, 0.1F, 0, 0}, _
   New Single() {0.1F, 0.1F, 0.1F, 0, 0}, _
   New Single() {0.3F, 0.3F, 0.3F, 1, 0}, _
   New Single() {0.08F, 0.08F, 0.08F, 0, 1}}

#Region " Math Functions "

	'determina l'angolo di elevazione espresso in gradi della distanza tra due punti
	Public Function Angolo(ByVal vsngDist As Single, ByVal vsngSpor As Single) As Double

		' Zero distance returns 90 whatever the sign of vsngSpor. Otherwise the angle is rounded
		' to whole degrees with Math.Round's to-even rule: distance 10 and rise 10 give 45, and a
		' negative rise gives a negative angle.
		If vsngDist = 0 Then
			Angolo = 90
		Else
			Angolo = System.Math.Round(System.Math.Atan(vsngSpor / vsngDist) * 180 / 3.141592653589793)
		End If

	End Function

	'parametro vintDegree: sessagesimali
	Public Function Deg2Dec(ByVal vintDegree As Short, ByVal vintMinute As Short) As Double
		' The minutes are added whatever the sign of the degrees, so (-10, 30) gives -9.5. Seconds
		' are not handled.
		Return vintDegree + vintMinute / 60
	End Function

	'restituisce la distanza tra due punti
	Public Function Distanza(ByVal vdblX1 As Double, ByVal vdblY1 As Double, ByVal vdblX2 As Double, ByVal vdblY2 As Double) As Double
		Return System.Math.Sqrt((vdblX1 - vdblX2) ^ 2 + (vdblY1 - vdblY2) ^ 2)
	End Function

	Public Function Distanza3D(ByVal vdblX1 As Double, ByVal vdblY1 As Double, ByVal vdblZ1 As Double, ByVal vdblX2 As Double, ByVal vdblY2 As Double, ByVal vdblZ2 As Double) As Double
		Return System.Math.Sqrt((vdblX1 - vdblX2) ^ 2 + (vdblY1 - vdblY2) ^ 2 + (vdblZ1 - vdblZ2) ^ 2)
	End Function
	Public Function GetPuntoRetta(ByVal vdblX1 As Double, ByVal vdblY1 As Double, ByVal vdblX2 As Double, ByVal vdblY2 As Double, ByVal vdblX As Double) As Double
		' Passa una retta per due punti e ne restituisce il valore della Y
		' corrispondente alla X passata per argomento
		GetPuntoRetta = 0
		' Two points with equal X leave the result at 0. Example: (0,0) and (10,20) with X=5 give
		' 10; an X outside the segment is extrapolated.
		If vdblX2 - vdblX1 <> 0 Then GetPuntoRetta = (vdblX - vdblX1) * (vdblY2 - vdblY1) / (vdblX2 - vdblX1) + vdblY1
	End Function

	''' <summary>
	''' Linear interpolation with no clamping outside the range: Interpola(2.5, 2, 3, 10, 20) gives
	''' 15. Equal bounds would divide by zero, so the mean of the two data values is returned
	''' instead.
	''' </summary>
	Public Function Interpola(ByVal dblValore As Double, ByVal dblValInf As Double, ByVal dblValSup As Double, ByVal dblDatoInf As Double, ByVal dblDatoSup As Double) As Double
		'***************
		'Descrizione:	 Viene restituito il valore interpolato tra due dati contigui
		'				 assegnati rispettivamente agli estremi (valore inferiore e
		'				 superiore) dell'intervallo in cui si trova il valore da
		'				 interpolare.Le variabili in ingresso assumono il seguente
		'				 significato:
		'				     dblvalore:  il valore da interpolare
		'					dblvalinf:  il valore dell'estremo inferiore intervallo
		'					dblvalsup:  il valore dell'estremo superiore intervallo
		'					dbldatoinf: il valore di riferimento relativo all'estremo inferiore
		'				    dbldatosup: il valore di riferimento relativo all'estremo superiore
		'Utilizza:
		'Utilizzata da:  InterpolaXY
		'***************
		If dblValInf = dblValSup Then
			Interpola = (dblDatoInf + dblDatoSup) / 2
		Else
			Interpola = dblDatoInf + (dblValore - dblValInf) * (dblDatoSup - dblDatoInf) / (dblValSup - dblValInf)
		End If
	End Function

	''' <summary>
	''' Bilinear interpolation. X values run down the first column and Y values along the first row,
	''' both ascending, with the data starting at the second row and column. Example: X rows 0 and
	''' 10, Y columns 0 and 10, Z 0 and 10 on the first data row and 20 and 30 on the second; X=5,
	''' Y=5 gives row values 5 and 25 and a result of 15.
	''' </summary>
	Public Function InterpolaXY(ByVal vdblX As Double, ByVal vdblY As Double, ByRef rdblFunz(,) As Double) As Double
		'*****************
		'Descrizione: Viene restituito il valore " z " interpolato linearmente n-volte
		'             assumendo come dati in ingresso: la coordinata " x ", la
		'             coordinata "y" e la matrice " rdblfunz " che contine la
		'             funzione di dominio (x,y) e coimmaggine (z).
		'             Attenzione perchè la matrice " rdblfunz "
		'             deve contenere nella prima riga le coordinate della variabile
		'             su cui non viene effettuata l'interpolazione ( sia per il
		'             campo dei valori che per il campo di esistenza ) e  deve
		'             contenere nella prima colonna le coordinate della variabile
		'             su cui viene effettuata l'interpolazione.
		'             ESEMPIO:
		'                  Y    X1   X2   X3
		'                  Y1  Z11  Z12  Z13
		'    dblFunz =     Y2  Z21  Z22  Z23
		'                  Y3  Z31  Z32  Z33
		'Utilizza:    interpola()
		'Utilizzata da:
		'*****************

		Dim intRr, intRy, intRx As Integer
		Dim intC, intCx, intCy As Integer
		Dim i As Integer
		Dim sngVal As Double
		Dim sngVal1 As Double
		Dim sngValue As Double

		'Restituisce la colonna immediatamente a sinistra/sopra la coordinata "x/y" di Riferimentoi
		intRx = LBound(rdblFunz, 1)
		intRy = LBound(rdblFunz, 2)

		'Determina il numero della colonna/riga per raggiungere la coordinata x/y mediante un loop
		'for partendo dalla seconda colonna/riga per n-celle meno 1.
		For intC = intRx + 1 To UBound(rdblFunz, 1) - 1
			intCx = intC
			If vdblX <= rdblFunz(intC + 1, intRx) Then Exit For
		Next

		For intC = intRy + 1 To UBound(rdblFunz, 2) - 1
			intCy = intC
			If vdblY <= rdblFunz(intRy, intC + 1) Then Exit For
		Next

		'Restituisce il primo valore interpolato tra la coordinata specificata e il dato incognito
		sngVal = Interpola(vdblY, rdblFunz(intRx, intCy), rdblFunz(intRx, intCy + 1), rdblFunz(intCx, intCy), rdblFunz(intCx, intCy + 1))

		'Restituisce il secondo valore interpolato tra la coordinata successiva e quella specificata
		sngVal1 = Interpola(vdblY, rdblFunz(intRx, intCy), rdblFunz(intRx, intCy + 1), rdblFunz(intCx + 1, intCy), rdblFunz(intCx + 1, intCy + 1))

		'Determina il valore interpolato definitivo mediante interzazione lineare tra i due valori ottenuti
		InterpolaXY = Interpola(vdblX, rdblFunz(intCx, intRy), rdblFunz(intCx + 1, intRy), sngVal, sngVal1)
	End Function

	''' <summary>
	''' Returns 0 and sets rdblVal on success; an empty expression gives 0. A parse error returns
	''' the position from ExprInfixToPostfix and leaves rdblVal unchanged. An unknown token during
	''' evaluation returns -1.
	''' </summary>
	Public Function ExprEval(ByVal vstrTextExpr As String, ByRef rdblVal As Double) As Integer
		'-----------------------------------------------------------
		' Espressione aritmetica Infix-to-Postfix e valutazione
		'-----------------------------------------------------------
		' tipo = Input
		'   vstrTextExpr As String: espressione non formattata
		' tipo = I / Output
		'   rdblVal As Double: variabile di ritorno del risultato
		' tipo = Funzione
		'   ExprEval As Integer: codice di errore
		'       0 = Parsing corretto
		'       1,2,3,4,5,6 = Errore di formattazione espressione
		'-----------------------------------------------------------
		Dim lngErr As Integer
		Dim intStart, intEnd As Integer
		Dim strOp, strVal As String
		Dim colEval As New Collection()
		Dim dblVal1 As Double
		Dim strPostfix As String = ""
		Dim strErrMess As String = ""

		lngErr = ExprInfixToPostfix(vstrTextExpr, strPostfix, strErrMess)
		If lngErr <> 0 Then
			ExprEval = lngErr
			' rdblVal is also read on entry: a negative value suppresses the message box, so a
			' caller can validate without any UI.
			If rdblVal >= 0 Then
				MsgBox(strErrMess, MsgBoxStyle.Critical)
			End If
			Exit Function
		End If

		ExprEval = -1

		intStart = 1
		intEnd = InStr(strPostfix, " ")

		While intEnd
			strOp = Mid(strPostfix, intStart, intEnd - intStart)
			Dim t As Double = 0
			' Numbers are parsed with the current culture, matching the decimal separator written
			' during conversion.
			If Double.TryParse(strOp, t) Then
				colEval.Add(t)
			Else
				' The right operand is popped first, so for '-', '/' and '^' the earlier value is
				' the left operand. Dividing by zero gives Infinity or NaN, not an error.
				dblVal1 = CollPop(colEval)
				Select Case strOp
					Case "+"
						colEval.Add(CDbl(CollPop(colEval)) + dblVal1)
					Case "-"
						colEval.Add(CDbl(CollPop(colEval)) - dblVal1)
					Case "*"
						colEval.Add(CDbl(CollPop(colEval)) * dblVal1)
					Case "/"
						colEval.Add(CDbl(CollPop(colEval)) / dblVal1)
					Case "^"
						colEval.Add(CDbl(CollPop(colEval)) ^ dblVal1)
					Case expUNARY_NEG
						' Negation uses only the single operand already popped.
						colEval.Add(-dblVal1)
					Case Else
						Exit Function
				End Select
			End If
			intStart = intEnd + 1
			intEnd = InStr(intStart, strPostfix, " ")
		End While

		If colEval.Count > 0 Then
			rdblVal = CollPop(colEval)
		Else
			rdblVal = 0
		End If
		ExprEval = 0

	End Function
	''' <summary>
	''' Converts the infix text to space-separated postfix with a shunting-yard pass. Returns 0 on
	''' success; otherwise returns the 1-based character position where parsing stopped and sets
	''' rstrMess. rstrPfxExpr is appended to, so it must start empty. Empty or blank input returns 0
	''' with an empty postfix.
	''' </summary>
	Private Function ExprInfixToPostfix(ByVal vstrTextExpr As String _
									   , ByRef rstrPfxExpr As String _
									   , ByRef rstrMess As String _
									   ) As Integer
		'-----------------------------------------------------------
		' Espressione Infix-to-Postfix
		' @param	vstrTextExpr As String: espressione non formattata
		' @param    rstrPfxExpr As String: espressione formattata in notaz. postfix (RPN)
		' @param	rstrMess As String: eventuale messaggio d'errore di ritorno
		' @return	ExprEval As Integer: codice di errore
		'            0: Parsing corretto
		'             n: viene restituito il numero dell'errore identificato
		' <EHEADER>
		' 8 tipologie di errore diverse:
		' - OperatorExpected			1
		' - OperandExpected			: viene segnalato quando un carattere non riconoscibile viene identificato
		' - MisplacedPara				: viene segnalato quando non è possibile calcolare una data formattazione es. 2(12 - 4)
		' - ExcessClosedPara			: viene segnalata una parentesi chiusa in eccesso
		' - MissingClosedPara			: viene segnalata una parentesi aperta non chiusa
		' - MultidecimalSepDetector		: viene segnalata la presenza di due o più punti decimali
		'                                 nello stesso operando
		' - NotSymbol					: viene resituito lo stesso carattere in errore es. hgfds
		' - MultipleMathOperator		: viente segnalato l'inserimento di più operatori consecutivi
		' </EHEADER>
		'-----------------------------------------------------------
		Dim lngState As Short
		Dim lngCloseBraket As Integer
		Dim strChar As String
		Dim strOp As String
		Dim intPos As Integer
		Dim isDecChar As Boolean
		Dim colPfx As New Collection()
		Dim decimalSep As String
		Const ERR_DESCR_MAX As Integer = 7
		Dim errDescr(ERR_DESCR_MAX) As String
		errDescr(1) = My.Resources.strEcBaseErr02 'Tipologia  [1] OperatorExpected
		errDescr(2) = My.Resources.strEcBaseErr03 'Tipologia  [2] OperandExpected
		errDescr(3) = My.Resources.strEcBaseErr04 'Tipologia  [3] MisplacedPara
		errDescr(4) = My.Resources.strEcBaseErr05 'Tipologia  [4] ExcessClosedPara
		errDescr(5) = My.Resources.strEcBaseErr06 'Tipologia  [5] MissingClosedPara
		errDescr(6) = My.Resources.strEcBaseErr07 'Tipologia  [6] MultidecimalSepDetector
		errDescr(7) = My.Resources.strEcBaseErr08 'Tipologia  [7] MultipleMathOperator

		Dim casaDecimaleEcText As String
		casaDecimaleEcText = GetUserLocaleInfo(eGlobalization.glDecimalSep)
		' lngState records what was just read: NONE at the start, OPERAND after a number or ')',
		' OPERATOR after a binary operator, UNARYOP after a sign where an operand was expected.
		' '(' keeps the state, except that UNARYOP turns into OPERATOR so '-(' can be followed by
		' an operand.
		lngState = expSTATE_NONE
		lngCloseBraket = 0
		For intPos = 1 To Len(vstrTextExpr)
			strChar = Mid(vstrTextExpr, intPos, 1)
			Select Case strChar
				Case "("
					' An opening parenthesis right after an operand is rejected, so implicit
					' products such as 2(3) or (1)(2) fail.
					If lngState = expSTATE_OPERAND Then
						rstrMess = errDescr(1)
						Return intPos
					ElseIf lngState = expSTATE_UNARYOP Then
						lngState = expSTATE_OPERATOR
					End If
					colPfx.Add(strChar)
					lngCloseBraket += 1
				Case ")"
					' ')' must follow an operand, so () is rejected. lngCloseBraket counts the
					' open parentheses, so an unmatched ')' stops here.
					If lngState <> expSTATE_OPERAND Then
						rstrMess = errDescr(2)
						Return intPos
					ElseIf lngCloseBraket = 0 Then
						rstrMess = errDescr(3)
						Return intPos
					Else
						' Operators are popped to the output up to the matching '(', which is
						' dropped. The state stays OPERAND, so the whole group behaves as one
						' operand.
						strOp = CollPop(colPfx)
						While strOp <> "("
							rstrPfxExpr = rstrPfxExpr & strOp + " "
							strOp = CollPop(colPfx)
						End While
						lngCloseBraket -= 1
					End If
				Case "+", "-", "*", "/", "^"
					If lngState = expSTATE_OPERAND Then
						Do While colPfx.Count > 0
							' '(' gets precedence 0 from ExprGetPrecedence, so nothing is popped
							' past it. Operators of equal precedence are popped, so chains
							' evaluate left to right, ^ included: 2^3^2 gives (2^3)^2 = 64. The
							' negation marker outranks ^, so -2^2 gives 4.
							If ExprGetPrecedence(CStr(colPfx(colPfx.Count))) < ExprGetPrecedence(strChar) Then Exit Do
							rstrPfxExpr = rstrPfxExpr & CollPop(colPfx) + " "
						Loop
						colPfx.Add(strChar)
						lngState = expSTATE_OPERATOR
					ElseIf lngState = expSTATE_UNARYOP Then
						rstrMess = errDescr(2) ' Errore: operando atteso
						Return intPos
					Else
						' A sign where an operand is expected is unary. '-' pushes the internal
						' negation marker and '+' is dropped, so 2*-3 gives -6. A second sign in a
						' row, or a leading *, / or ^, is an error.
						If strChar = "-" Then
							colPfx.Add(expUNARY_NEG)
							lngState = expSTATE_UNARYOP
						ElseIf strChar = "+" Then
							lngState = expSTATE_UNARYOP
						Else
							rstrMess = errDescr(2)
							Return intPos
						End If
					End If
				' Case "0" To "9" is a string range; with single characters it matches exactly the
				' digits.
				Case "0" To "9", casaDecimaleEcText, ".", ","
					If lngState = expSTATE_OPERAND Then
						rstrMess = errDescr(1)
						Return intPos
					End If
					strOp = ""
					isDecChar = False
					' '.', ',' and the locale separator are all taken as the decimal point and
					' rewritten to the locale separator, so Double.TryParse with the current
					' culture reads them. A group separator cannot be written: '1,000' is read as
					' 1.
					While (InStr("0123456789.," & casaDecimaleEcText, strChar) > 0)
						If (InStr(".," & casaDecimaleEcText, strChar) > 0) Then
							' A second separator inside the same number is an error.
							If (isDecChar) Then
								rstrMess = errDescr(4)
								Return intPos
							Else
								isDecChar = True
								strChar = casaDecimaleEcText
							End If
						End If
						strOp = strOp & strChar
						intPos += 1
						If intPos > Len(vstrTextExpr) Then Exit While
						strChar = Mid(vstrTextExpr, intPos, 1)
					End While
					' Steps back one, so the For loop's Next lands on the first character after
					' the number.
					intPos -= 1
					' strChar is the last character read. It is a separator only when the
					' expression ends with one, as in a trailing '3.', which is rejected.
					If (InStr(".," & casaDecimaleEcText, strChar) > 0) Then
						rstrMess = errDescr(5)
						Return intPos
					Else
						rstrPfxExpr = rstrPfxExpr & strOp + " "
						lngState = expSTATE_OPERAND
					End If
				' Spaces and control characters fall through and are ignored; any other character
				' is an error.
				Case Is > " "
					rstrMess = errDescr(6)
					Return intPos
			End Select
		Next

		' Ending after an operator or a sign, or with '(' still open, is an error, and the
		' position returned is then Len + 1.
		If lngState = expSTATE_OPERATOR Or lngState = expSTATE_UNARYOP Then
			rstrMess = errDescr(2)
		ElseIf lngCloseBraket > 0 Then
			'' ci sono parentesi aperte ma non chiuse.
			rstrMess = errDescr(7)
		Else
			' The remaining operators are flushed. Every token, the last one included, ends in a
			' space, which the splitting loop in ExprEval relies on.
			Do While colPfx.Count > 0
				rstrPfxExpr = rstrPfxExpr & CollPop(colPfx) + " "
			Loop
			ExprInfixToPostfix = 0
			Exit Function
		End If

		ExprInfixToPostfix = intPos

	End Function
	''' <summary>
	''' Any token not listed, '(' included, returns 0.
	''' </summary>
	Private Function ExprGetPrecedence(ByVal strChar As String) As Short
		Select Case strChar
			Case "+", "-"
				Return 1
			Case "*", "/"
				Return 2
			Case "^"
				Return 3
			Case expUNARY_NEG
				Return 10
		End Select
	End Function

	'restituisce il logaritmo decimale in modo formalmente scorretto;
	Public Function Log10(ByVal vsngTmp As Double) As Double
		' Non-positive input returns 0, which is Nothing for a Double and the same value as
		' Log10(1).
		If vsngTmp <= 0 Then
			Log10 = Nothing
		Else
			Log10 = System.Math.Log10(vsngTmp)
		End If
	End Function

	Public Function Max(ByVal ParamArray vdblValue() As Double) As Double
		On Error Resume Next
		' With no arguments the result is 0.
		If vdblValue.Length > 0 Then
			Max = vdblValue(0)
			For i As Integer = 1 To UBound(vdblValue)
				If Max < vdblValue(i) Then Max = vdblValue(i)
			Next
		Else
			Max = 0
		End If
	End Function

	Public Function Min(ByVal ParamArray vdblValue() As Double) As Double
		'NB.Rivista e corretta 26082008
		On Error Resume Next
		If vdblValue.Length > 0 Then
			Min = vdblValue(0)
			For i As Integer = 1 To UBound(vdblValue)
				If Min > vdblValue(i) Then Min = vdblValue(i)
			Next
		Else
			Min = 0
		End If
	End Function

	Public Function PiGreco() As Double
		PiGreco = System.Math.PI
	End Function

	''' <summary>
	''' Widening a Single exposes binary noise, e.g. 0.1F becomes 0.100000001490116. Rounding to 5
	''' decimals gives back 0.1, but it also drops any real digits past the fifth.
	''' </summary>
	Public Function Sng2Dbl(ByVal vsngValue As Single) As Double
		'Metodo usato per evidenziare l'utilizzo delle funzioni di conversione di VisualX

		Sng2Dbl = System.Math.Round(CDbl(vsngValue), 5)
	End Function

	Public Function IsInteger(ByVal vvntTmp As Double) As Boolean
		' Accepts whole values in -32767..32767 only: 3 and -32767 are True, while 3.5 and 40000
		' are False.
		If Int(vvntTmp) = vvntTmp And vvntTmp >= -MaxInt And vvntTmp <= MaxInt Then
			IsInteger = True
		Else
			IsInteger = False
		End If
	End Function

#End Region

#Region " Misc Functions "
	'vbBlack, vbBlue, vbGreen, vbCyan, vbRed, vbMagenta, vbYellow, vbWhite, vbGray, vbLightBlue
	'vbLightGreen, vbLightCyan, vbLightRed, vbLightMagenta, vbLightYellow, vbLightWhite
	Public Enum eQbColor
		qbBlack = 0 ' &H0&
		qbBlue = 1 ' &H800000
		qbGreen = 2 ' &H8000&
		qbCyan = 3 ' &H808000
		qbRed = 4 ' &H80&
		qbMagenta = 5 ' &H800080
		qbYellow = 6 ' &H8080&
		qbWhite = 7 ' &HC0C0C0
		qbGray = 8 ' &H808080
		qbLightBlue = 9 ' &HFF0000
		qbLightGreen = 10 ' &HFF00&
		qbLightCyan = 11 ' &HFFFF00
		qbLightRed = 12 ' &HFF&
		qbLightMagenta = 13 ' &HFF00FF
		qbLightYellow = 14 ' &HFFFF&
		qbLightWhite = 15 ' &HFFFFFF
	End Enum

	Public Enum eSysCfg
		SM_CXSCREEN = 0 '  Width of screen, in pixels. Minimum reliable: 640 points. Under RLM, only if Scroll Bar is on main screen, otherwise Scroll Bar width, or 0 if none is on main screen.
		SM_CYSCREEN = 1 '  Height of screen, in points. Minimum reliable: 350 points.
		SM_CXVSCROLL = 2 '  Width of standard vertical scroll bar arrow, in points. Under RLM, Scroll Bar width.
		SM_CYHSCROLL = 3 '  Height of standard horizontal scroll bar arrow, in points. Under RLM, Scroll Bar height.
		SM_CYCAPTION = 4 '  Height of window caption, in pixels. The pixel count includes the space covered by 1 border line; otherwise, the returned value is suitable for moving the top of a window. Minimum reliable: 18 pixels.
		SM_CXBORDER = 5 '  Width of single border line, in pixels. Minimum value: 1 pixel.
		SM_CYBORDER = 6 '  Height of single border line, in pixels. Minimum value: 1 pixel.
		SM_CXDLGFRAME = 7 '  Width of border surrounding dialog box in pixels. Default: 3 points.
		SM_CYDLGFRAME = 8 '  Height of border surrounding dialog box, in pixels. Default: 3 points. Same as SM_CXDLGFRAME.
		SM_CYVTHUMB = 9 '  Height of vertical scroll bar thumb, in pixels.
		SM_CXHTHUMB = 10 '  Width of horizontal scroll bar thumb, in pixels.
		SM_CXICON = 11 '  Width of standard icon, in pixels. A standard icon is 32 by 32 points. Default: 32 points. In Windows 3.xx, this is the default icon width.
		SM_CYICON = 12 '  Height of a standard icon, in pixels. Default: 32 points. Same as SM_CXICON. The system keeps one, 32-by-32 point standard icon for each icon file or icon resource from the application's .EXE file. In Windows 3.xx, this is the default icon height.
		SM_CXCURSOR = 13 '  Width of a standard cursor, in pixels. Default: 32 points. In Windows 3.xx, this is the default cursor width.
		SM_CYCURSOR = 14 '  Height of a standard icon, in pixels. Default: 32 points. In Windows 3.xx, this is the default cursor height.
		SM_CYMENU = 15 '  Height of one line of a one-line menu bar, in pixels. Minimum reliable: 20 points.
		SM_CXFULLSCREEN = 16 '  Width of client area for a full-screen window, in pixels. To get the coordinates of the portion of the screen not obscured by the system taskbar or by application desktop toolbars, call the SystemParametersInfo function with the SPI_GETWORKAREA value.
		SM_CYFULLSCREEN = 17 '  Height of client area for a full-screen window, in pixels.  To get the coordinates of the portion of the screen not obscured by the system taskbar or by application desktop toolbars, call the SystemParametersInfo function with the SPI_GETWORKAREA value.
		SM_CYKANJIWINDOW = 18 '  For double-byte character set versions of Windows, this is the height, in pixels, of the Kanji window at the bottom of the screen.
		SM_MOUSEPRESENT = 19 '  True if a mouse is present on the system, False if absent. Windows 95, Windows NT version 3.51 and later: the return value is always nonzero, because Windows is designed to support the Mouse PowerToy. By default the Mouse PowerToy is OFF, but it can be activated by TweakUI.
		SM_CYVSCROLL = 20 '  Height of arrow on a vertical scroll bar, in pixels. Minimum reliable: 19 points, 16 by 16 pixel image, plus 3 points border (all around).
		SM_CXHSCROLL = 21 '  Width of a horizontal scroll bar arrow, in pixels. Minimum reliable: 19 points, 16 by 16 pixel image, plus 3 points border (all around).
		SM_DEBUG = 22 '  Nonzero if the debugging version of USER.EXE is installed; zero otherwise.
		SM_SWAPBUTTON = 23 '  Nonzero if the meanings of the left and right mouse buttons have been swapped; zero otherwise.
		' RESERVED 24 through 27
		SM_CXMIN = 28 '  Minimum width of a window, in pixels
		SM_CYMIN = 29 '  Minimum height of a window, in pixels
		SM_CXSIZE = 30 '  Width of a button in a window's caption or title bar, in pixels
		SM_CYSIZE = 31 '  Height of a button in a window's caption or title bar, in pixels
		SM_CXFRAME = 32 '  Thickness of the application window's sizing frame, in pixels
		SM_CYFRAME = 33 '  same as SM_CXFRAME
		SM_CXMINTRACK = 34 '  Minimum tracking width of a window. The user cannot drag the window frame to a size smaller than these dimensions. A window can override this minimum value by processing the WM_MINMAXINFO message of the window with the GetSystemMetrics function.
		SM_CYMINTRACK = 35 '  Minimum tracking height of a window. The user cannot drag the window frame to a size smaller than these dimensions. A window can override this minimum value by processing the WM_MINMAXINFO message of the window with the GetSystemMetrics function.
		SM_CXDOUBLECLK = 36 ' This was called SM_CXDOUBLECLICK in WINDOWS.H
		' SM_CXDOUBLECLK is the offical usage, but
		' SM_CXDOUBLECLICK maintained for compatibiity.
		SM_CYDOUBLECLK = 37 ' Same as SM_CXDOUBLECLK
		SM_CXICONSPACING = 38 '     Size of an icon, including surrounding space.
		SM_CYICONSPACING = 39 '     Windows 95: This system metric is supported. Windows NT: It may be
		' supported but is ignored.
		SM_MENUDROPALIGNMENT = 40 '     Nonzero if drop-down menus are right-aligned with the corresponding
		' menu-bar item; zero if they are left-aligned.
		SM_PENWINDOWS = 41 '     Windows 95: Nonzero if Microsoft Windows for Pen computing is installed;
		' zero otherwise.
		' Windows NT 3.51 and Windows NT 4.0: This is always nonzero.
		SM_DBCSENABLED = 42 '     Nonzero if the double-byte character-set (DBCS) version of USER.EXE is
		' installed; zero otherwise.
		SM_CMOUSEBUTTONS = 43 '     Number of buttons on mouse, or zero if no mouse is installed.
		' NOTE: SM_CMOUSEBUTTONS is misspelled/mispronounced, the 'C' is capitalized
		SM_CMETRICS = 44
	End Enum

	Public Enum eInstalledOS
		Unix = 0
		MacOsX = 1
		WinCE = 2
		XBox = 3
		Win3_1 = 4
		Win95 = 5
		Win98 = 6
		WinME = 7
		NT3_51 = 8
		NT4_0 = 9
		Win2000 = 10
		WinXP = 11
		Win2003 = 12
		Vista_WindowsServer2008 = 13
		Seven = 14
		Win8 = 15
		Win10 = 16
	End Enum

	''' <summary>
	''' Splits a color whose low byte is red: 33023 (&amp;H80FF) gives red 255, green 128 and blue
	''' 0. The value must lie in 0..&amp;HFFFFFF, or the Byte outputs cannot hold the parts.
	''' </summary>
	Public Sub RgbRev(ByVal vlngColor As Integer _
					 , ByRef rbytRed As System.Byte _
					 , ByRef rbytGreen As System.Byte _
					 , ByRef rbytBlue As System.Byte)
		'*****************
		'Descrizione: Legge il valore di un colore e restituisce separatamente
		' i valori del rosso, verde e blu .
		'Utilizza:
		'Utilizzata da:
		'*****************

		rbytRed = vlngColor Mod 256
		vlngColor = (vlngColor - rbytRed) \ 256
		rbytGreen = vlngColor Mod 256
		vlngColor = (vlngColor - rbytGreen) \ 256
		rbytBlue = vlngColor
	End Sub

	Public Sub Swap(ByRef rvntPrimo As Object _
				   , ByRef rvntSecondo As Object)
		Dim vvntTemp As Object

		vvntTemp = rvntPrimo
		rvntPrimo = rvntSecondo
		rvntSecondo = vvntTemp
	End Sub

	Public Function EcErr(ByRef robjErr As ErrObject) As String

		EcErr = ""
		' Reads the global Err object and returns "" when no error is pending.
		If Err.Number <> 0 Then
			EcErr = ECStringFormat(My.Resources.strEcBaseErr01, Err.Description, Err.Source, CStr(Err.Number))
		End If
	End Function
	''' <summary>
	''' The Collection is 1-based, so Count indexes the last item. On an empty collection the lookup
	''' raises an error.
	''' </summary>
	Public Function CollPop(ByRef colTemp As Collection) As Object
		'***************
		'Descrizione:	Viene restituito l'ultimo elemento inserito in una
		'				collection, tale elemento viene quindi cancellato dalla
		'				collection stessa.
		'Utilizza:
		'Utilizzata da:  EcExprEval
		'***************
		CollPop = colTemp(colTemp.Count)
		colTemp.Remove(colTemp.Count)
	End Function

	Public Sub CollUpdate(ByRef objTmp As Collection, ByVal vvntItem As Object, ByVal vstrKey As String)
		' Removing a missing key raises an error that is ignored here. The item is then added at
		' the end, so its position changes.
		On Error Resume Next
		objTmp.Remove(vstrKey)
		On Error GoTo 0
		objTmp.Add(vvntItem, vstrKey)
	End Sub

	Public Sub CtlCoord(ByRef objTmp As Control, ByRef rintLeft As Integer, ByRef rintTop As Integer)
		'*****************
		'Descrizione: Data la variabile oggetto " objTmp "
		'         , che rappresenta un controllo, ne restituisce le coordinate
		'          assolute.
		'parametro: rintLeft : variabile intera di ritorno ;Valore della
		'                      coordinata orizontale
		'parametro: rintTop :  variabile intera di ritorno ;Valore della
		'                      coordinata verticale
		'Utilizza:
		'Utilizzata da:
		'*****************

		Dim sngSpeHor As Integer
		Dim sngOffsetTmp As Integer
		Dim sngSpeVert As Integer
		Dim ctlTmp As Control

		sngSpeVert = 0
		sngOffsetTmp = 0
		sngSpeHor = 0

		ctlTmp = objTmp

		' Each step adds the control's position inside its parent plus the parent's non-client
		' margin. Half the width difference is taken as the side border, and the height difference
		' minus that border as caption plus top border.
		Do
			sngSpeVert += ctlTmp.Top
			sngSpeHor += ctlTmp.Left
			sngOffsetTmp = (ctlTmp.Parent.Width - ctlTmp.Parent.ClientSize.Width) \ 2
			' Example: a parent 816 wide with client width 800 and 639 high with client height 600
			' adds 8 on the left and 31 on top. objTmp must have a parent, and the top-level
			' control's own Top and Left are added last.
			sngSpeVert += (ctlTmp.Parent.Height - ctlTmp.Parent.ClientSize.Height) - sngOffsetTmp
			sngSpeHor += sngOffsetTmp
			ctlTmp = ctlTmp.Parent
		Loop Until IsNothing(ctlTmp.Parent)
		rintTop = sngSpeVert + ctlTmp.Top
		rintLeft = sngSpeHor + ctlTmp.Left
	End Sub

	Public Function GetCell(ByVal lvwGrid As System.Windows.Forms.ListView _
						   , ByVal vstrColName As String _
						   , Optional ByVal vintRow As Integer = -1 _
						   ) As String
		'---------------------------------------------------------------------
		' Restituisce un valore di tipo stringa dalla posizione indicata
		' @param  lvwGrid As ListView:      lista a cui applicare la proprietà
		' @param  vstrColName As String:    stringa NOME comune contenuta negli header di colonna in cui
		'                                   è contenuto il valore di ritorno
		' @param  vintRow As Integer = -1:  variabile che indica il numero di riga in cui è contenuto il dato valore di ritorno
		' @return GetCell As String: stringa contente il valore di ritorno
		'---------------------------------------------------------------------

		Dim vintCol As Integer
		Dim vintPos As Integer

		' Returns "" for an empty list or a row past the end. A negative vintRow means the first
		' selected row, or row 0 when nothing is selected.
		If (lvwGrid.Items.Count <= 0) Or (lvwGrid.Items.Count < vintRow + 1) Then
			Return ""
		End If

		If vintRow < 0 Then
			If lvwGrid.SelectedItems.Count = 0 Then
				vintPos = 0
			Else
				vintPos = lvwGrid.SelectedItems(0).Index
			End If
		Else
			vintPos = vintRow
		End If
		' vstrColName must match a column's Name key.
		vintCol = lvwGrid.Columns(vstrColName).Index
		If vintCol = 0 Then
			GetCell = lvwGrid.Items(vintPos).Text
		Else
			GetCell = lvwGrid.Items(vintPos).SubItems(vintCol).Text
		End If
	End Function
	Public Function GetConvertedCell(ByVal lvwGrid As System.Windows.Forms.ListView _
						   , ByVal vstrColName As String _
						   , ByVal vstrGrid As String _
						   , ByRef robjConnection As OleDb.OleDbConnection _
						   , Optional ByVal vintRow As Integer = -1 _
						   ) As Object
		Return GetConvertedCell(lvwGrid, vstrColName, vstrGrid, CType(robjConnection, System.Data.Common.DbConnection), vintRow)
	End Function

	Public Function GetConvertedCell(ByVal lvwGrid As System.Windows.Forms.ListView _
						   , ByVal vstrColName As String _
						   , ByVal vstrGrid As String _
						   , ByRef robjConnection As System.Data.Common.DbConnection _
						   , Optional ByVal vintRow As Integer = -1 _
						   ) As Object
		'---------------------------------------------------------------------
		' Restituisce un valore di tipo stringa dalla posizione indicata
		' @param  lvwGrid As ListView:      lista a cui applicare la proprietà
		' @param  vstrColName As String:    stringa NOME comune contenuta negli header di colonna in cui
		'                                   è contenuto il valore di ritorno
		' @param  vintRow As Integer = -1:  variabile che indica il numero di riga in cui è contenuto il dato valore di ritorno
		' @return GetCell As String: stringa contente il valore di ritorno
		'---------------------------------------------------------------------

		Dim vintCol As Integer
		Dim vintPos As Integer
		Dim strField As String
		Dim vaValue As Object

		strField = "select coltype from gridcols where grid=" & DaoObj.SqlFormatField(vstrGrid, VariantType.Empty) & _
				   " and field=" & DaoObj.SqlFormatField(vstrColName, VariantType.Empty)

		If (lvwGrid.Items.Count <= 0) Or (lvwGrid.Items.Count < vintRow + 1) Then
			Return ""
		End If

		If vintRow < 0 Then
			If lvwGrid.SelectedItems.Count = 0 Then
				vintPos = 0
			Else
				vintPos = lvwGrid.SelectedItems(0).Index
			End If
		Else
			vintPos = vintRow
		End If
		vintCol = lvwGrid.Columns(vstrColName).Index
		If vintCol = 0 Then
			vaValue = lvwGrid.Items(vintPos).Text
		Else
			vaValue = lvwGrid.Items(vintPos).SubItems(vintCol).Text
		End If

		' The column type comes from gridcols. D converts with CDate; N converts with CInt, which
		' rounds fractional text with halves going to even; anything else stays text. An empty
		' list returns "" whatever the type.
		Select Case DaoObj.SqlField(robjConnection, strField, 0S, VariantType.String)
			Case "D" : Return CDate(vaValue)
			Case "N" : Return CInt(vaValue)
			Case Else : Return CStr(vaValue)
		End Select

	End Function

	Public Function IsKey(ByRef objTmp As Collection, ByVal vstrKey As String) As Boolean
		'*****************
		'Descrizione:	Viene restituito True se l'argomento specificato come chiave
		'				appartiene ad una collection.Alla function vengono passati
		'				due parametri:la collection da verificare e la chiave.
		'Utilizza:
		'Utilizzata da:  DoSelftest
		'*****************

		On Error GoTo TheKeyIsntInCollection

		IsKey = False
		' The item is read only to trigger the lookup, and the empty Select discards it. A missing
		' key raises an error and jumps to the label with the result still False.
		Select Case TypeName(objTmp.Item(vstrKey))
			Case ""
		End Select
		IsKey = True
		Exit Function
TheKeyIsntInCollection:
	End Function

	Public Function IsKey(ByRef objTmp As DataRow _
						 , ByVal vstrKey As String _
						 ) As Boolean
		'-------------------------------------------------------------------------------------
		' Cerca la stringa indicata all'interno delle variabili di un dataRow
		'-------------------------------------------------------------------------------------
		' @param      objTmp As DataRow: tabella di ricerca fornita in input
		' @param      vstrKey As String: identificativo della stringa da ricercare
		' @return     IsKey As Boolean: variabile di conferma della presenza della stringa
		'-------------------------------------------------------------------------------------
		On Error GoTo TheKeyIsntInCollection

		IsKey = False
		Select Case TypeName(objTmp.Item(vstrKey))
			Case ""
		End Select
		IsKey = True
		Exit Function
TheKeyIsntInCollection:
	End Function

	Public Function IsKey(ByRef objTmp As OleDb.OleDbDataReader, ByVal vstrKey As String) As Boolean

		IsKey = False

		' Any exception while reading the column gives False, whatever its cause, e.g. a reader
		' that is not positioned on a row.
		Try
			Select Case TypeName(objTmp.Item(vstrKey))
				Case ""
			End Select
			IsKey = True
		Catch ex As Exception
			'nulla
		End Try

	End Function
	Public Function IsKey(ByRef objTmp As System.Data.Common.DbDataReader, ByVal vstrKey As String) As Boolean

		IsKey = False

		Try
			Select Case TypeName(objTmp.Item(vstrKey))
				Case ""
			End Select
			IsKey = True
		Catch ex As Exception
			'nulla
		End Try

	End Function

	Public Function IsKey(ByRef objTmp As System.Data.DataTableReader, ByVal vstrKey As String) As Boolean

		IsKey = False

		Try
			Select Case TypeName(objTmp.Item(vstrKey))
				Case ""
			End Select
			IsKey = True
		Catch ex As Exception
			'nulla
		End Try

	End Function


	Public Function IsKey(ByRef objTmp As System.Data.DataColumnCollection, ByVal vstrKey As String) As Boolean
		'*****************
		'Descrizione:	Viene restituito True se l'argomento specificato come chiave
		'				appartiene ad una collection.Alla function vengono passati
		'				due parametri:la collection da verificare e la chiave.
		'Utilizza:
		'Utilizzata da:
		'*****************

		On Error GoTo TheKeyIsntInCollection

		IsKey = False
		Select Case TypeName(objTmp.Item(vstrKey))
			Case "Nothing"
				Exit Function
		End Select
		IsKey = True
		Exit Function
TheKeyIsntInCollection:
	End Function

	Public Function IsKey(ByRef objTmp As System.Windows.Forms.Control.ControlCollection, ByVal vstrKey As String) As Boolean
		'*****************
		'Descrizione:	Viene restituito True se l'argomento specificato come chiave
		'				appartiene ad una collection.Alla function vengono passati
		'				due parametri:la collection da verificare e la chiave.
		'Utilizza:
		'Utilizzata da:
		'*****************

		On Error GoTo TheKeyIsntInCollection

		IsKey = False
		Select Case TypeName(objTmp.Item(vstrKey))
			Case "Nothing"
				Exit Function
		End Select
		IsKey = True

		Exit Function
TheKeyIsntInCollection:
	End Function


	Public Function KeyPressChange(ByRef rintKey As Integer _
							   , Optional ByVal vintOrig As Integer = 13 _
							   , Optional ByVal vintNew As Integer = 9 _
								   ) As Integer
		'*****************
		'Descrizione:   La funzione esegue la conversione di un carattere
		'               "originale" in un carattere "finale".
		'Utilizza:
		'Utilizzata da:
		'*****************

		If rintKey = vintOrig Then
			' Setting the key to 0 discards the original keystroke, and the replacement is sent
			' through SendKeys to the focused window. By default Enter becomes Tab.
			rintKey = 0

			Select Case vintNew
				' These character codes are special to SendKeys, so they are sent wrapped in
				' braces.
				Case 37, 40, 41, 43, 91, 93, 94, 123, 125, 126
					SendKeys.Send("{" & Chr(vintNew) & "}")
				Case Keys.Back
					SendKeys.Send("{BS}")
				Case Keys.Return
					SendKeys.Send("{ENTER}")
				Case Keys.Escape
					SendKeys.Send("{ESC}")
				Case Keys.Tab
					SendKeys.Send("{TAB}")
				Case Else
					SendKeys.Send(Chr(vintNew))
			End Select
		End If

		KeyPressChange = rintKey

	End Function

	Public Sub RemoveAll(ByRef objTmp As Collection)
		'*****************
		'Descrizione:   Vengono eliminati tutti gli elementi  inseriti in una collection
		'Utilizza:
		'Utilizzata da:  ClearAll  EcOpen
		'*****************

		Do While objTmp.Count > 0
			' Removing from the end avoids shifting the remaining items.
			objTmp.Remove(objTmp.Count)
		Loop
	End Sub

	''' <summary>
	''' The sum is computed as a Short, so a result outside -32768..32767 overflows before the
	''' clamping. If vintMin is above vintMax, vintMax wins.
	''' </summary>
	Public Function Resize(ByVal vintOldSize As Short, ByVal vintVar As Short, ByVal vintMin As Short, ByVal vintMax As Short) As Short
		'*****************
		'Descrizione:	Dati i valori delle due variabili di input , di segno
		'				positivo o negativo ( 1 , -1 ) , viene incrementato o
		'				decrementato il primo valore in base al segno del
		'				secondo . Il nuovo valore viene confrontato con il minimo
		'				ed il massimo . Se il nuovo valore è minore del minimo il
		'				nuovo valore è uguale al minimo , se è maggiore del
		'				massimo il nuovo a sua volta è uguale al massimo .
		'Utilizza:
		'Utilizzata da:  KeyDown
		'*****************

		Resize = vintOldSize + vintVar

		If Resize < vintMin Then Resize = vintMin

		If Resize > vintMax Then Resize = vintMax
	End Function

	''' <summary>
	''' Sorts the inclusive range vlngLow..vlngUp in place around a middle pivot. Items are compared
	''' with late-bound &lt; and &gt;, so they must be mutually comparable.
	''' </summary>
	Public Sub QuickSort(ByRef ravntArray() As Object _
						, ByVal vlngLow As Integer _
						, ByVal vlngUp As Integer _
						, Optional ByVal vintColumn As Short = 0 _
						, Optional ByVal vblnAscending As Boolean = True)
		'***************
		'Descrizione: Ordinameno di quick sort
		'Desktop documentation: Ordinamento di quick sort.
		'
		'@param **rvntArray%array di variabili
		'@param *vlnglow%limite inferiore
		'@param *vlngup%limite superiore
		'Utilizza:
		'Utilizzata da:
		'***************

		Dim vntMiddle As Object
		Dim vvntTemp As Object
		Dim lngLow As Integer
		Dim lngUp As Integer

		'Memorizza il limite inferiore ed il limite superiore
		lngLow = vlngLow
		lngUp = vlngUp

		'Seleziona una posizione centrale
		vntMiddle = ravntArray((lngLow + lngUp) \ 2)

		Do While lngLow <= lngUp

			Do While (lngLow < vlngUp) And _
					 ((ravntArray(lngLow) < vntMiddle And vblnAscending) Or _
					  (ravntArray(lngLow) > vntMiddle And Not vblnAscending))
				lngLow = lngLow + 1
			Loop

			Do While (lngUp > vlngLow) And _
					 ((ravntArray(lngUp) > vntMiddle And vblnAscending) Or _
					  (ravntArray(lngUp) < vntMiddle And Not vblnAscending))
				lngUp = lngUp - 1
			Loop

			If lngLow <= lngUp Then
				'Scambia gli elementi
				vvntTemp = ravntArray(lngLow)
				ravntArray(lngLow) = ravntArray(lngUp)
				ravntArray(lngUp) = vvntTemp
				lngLow = lngLow + 1
				lngUp = lngUp - 1
			End If
		Loop

		If vlngLow < lngUp Then QuickSort(ravntArray, vlngLow, lngUp, vintColumn, vblnAscending)

		If lngLow < vlngUp Then QuickSort(ravntArray, lngLow, vlngUp, vintColumn, vblnAscending)
	End Sub

	Public Function NullDef(ByVal vvntValue As Object _
						   , Optional ByVal vvntDefault As Object = Nothing _
							   ) As Object
		'*****************
		'Descrizione:   Restituisce un valore diverso da Null se la variabile da
		'               sottoporre è Null, altrimenti restituisce il valore della
		'               variabile.
		'Utilizza:
		'Utilizzata da:
		'*****************

		If IsDBNull(vvntValue) Then
			If vvntDefault Is Nothing Then
				NullDef = System.String.Empty
			Else
				NullDef = vvntDefault
			End If
		Else
			NullDef = vvntValue
		End If
	End Function
	Public Function CreateGrayscaledBitmap(ByVal vobjImage As System.Drawing.Image) As System.Drawing.Bitmap
		Dim BitmapTmp As New Bitmap(vobjImage.Width, vobjImage.Height)

		Using ia As New System.Drawing.Imaging.ImageAttributes()
		' With colorMatrix, every output color channel is 0.3R + 0.1G + 0.1B + 0.3A + 0.08 and
		' alpha is unchanged. An opaque black pixel becomes 0.38 and opaque white 0.88, a light,
		' low-contrast gray. The caller owns the returned bitmap.
		ia.SetColorMatrix(New System.Drawing.Imaging.ColorMatrix(colorMatrix))

		' Draw the original image with the attributes 
		Using g As Graphics = Graphics.FromImage(BitmapTmp)
		g.DrawImage(vobjImage, New Rectangle(0, 0, vobjImage.Width, vobjImage.Height), _
		0, 0, vobjImage.Width, vobjImage.Height, GraphicsUnit.Pixel, ia)
		End Using
		End Using
		Return BitmapTmp
	End Function
#End Region

#Region " Cfg Functions "

	Private Sub CenterScreen(ByRef objPoint As System.Drawing.Point)
		'*****************
		'Descrizione:	Determina il punto centrale dello schermo
		'Utilizza:
		'Utilizzata da:
		'*****************

		On Error Resume Next

		Dim objArea As Rectangle

		objArea = System.Windows.Forms.SystemInformation.WorkingArea
		' X and Y are half the working-area size, with the area's Left and Top not added.
		' Assigning the result to an Integer rounds halves to even.
		objPoint.X = (objArea.Right - objArea.Left) / 2
		objPoint.Y = (objArea.Bottom - objArea.Top) / 2
	End Sub


	Private Function CurPosGetX(ByVal objCtl As Control) As Integer
		'*****************
		'Descrizione:	Determina la posizione della cursore al'interno di un
		'				controllo
		'----------------------------------------------------------------------
		' tipo = Input
		'parametro objCtl %controllo
		'----------------------------------------------------------------------
		'Utilizza:
		'Utilizzata da:
		'*****************

		Dim objCurPos As Point
		Dim rectArea As Rectangle

		objCurPos = System.Windows.Forms.Cursor.Position
		rectArea = objCtl.Bounds

		CurPosGetX = objCurPos.X - rectArea.Left
	End Function


	Private Function CurPosGetY(ByVal objCtl As Control) As Integer
		'*****************
		'Descrizione:	Determina la posizione della cursore al'interno di un
		'				controllo
		'----------------------------------------------------------------------
		' tipo = Input
		'parametro objCtl %controllo
		'----------------------------------------------------------------------
		'Utilizza:
		'Utilizzata da:
		'*****************

		Dim objCurPos As Point
		Dim rectArea As Rectangle

		objCurPos = System.Windows.Forms.Cursor.Position
		rectArea = objCtl.Bounds

		CurPosGetY = objCurPos.Y - rectArea.Top

	End Function

	Private Sub FrameEnable(ByVal fraTmp As Control, ByVal vblnEnabled As Boolean)
		'*****************
		'Descrizione:   Abilitazione o disabilitazione di un Frame
		' e di tutti i controlli contenenti
		'Utilizza:
		'Utilizzata da:
		'*****************

		On Error Resume Next

		Dim ctlTmp As Control
		Dim strTmp As String

		For Each ctlTmp In fraTmp.Parent.Controls
			strTmp = ctlTmp.Parent.Name.ToString
			If strTmp = fraTmp.Name.ToString Then
				Select Case TypeName(ctlTmp)
					Case "Frame"
						FrameEnable(ctlTmp, vblnEnabled)
					Case Else
						ctlTmp.Enabled = vblnEnabled
				End Select
			End If
		Next
		fraTmp.Enabled = vblnEnabled
	End Sub

	Public Function GrandFather(ByVal vfrmMe As System.Windows.Forms.Form, ByVal vType As System.Type) As System.Windows.Forms.Form

		Dim frmTmp As Form

		' The search starts at the parent form, so vfrmMe itself is never returned. The first form
		' of vType or a subclass ends the walk; otherwise the result is Nothing.
		frmTmp = vfrmMe.ParentForm

		Do
			If Not frmTmp Is Nothing Then
				If frmTmp.GetType.Equals(vType) OrElse frmTmp.GetType.IsSubclassOf(vType) Then
					Exit Do
				Else
					If TypeOf frmTmp Is Form Then
						frmTmp = frmTmp.ParentForm
					Else
						frmTmp = Nothing
					End If
				End If
			End If
		Loop Until frmTmp Is Nothing

		Return frmTmp

	End Function

#End Region

#Region " String Functions "

	Public Function CurrencyNum(ByVal vdblNumber As Double) As String
		'-----------------------------------------------------------
		' Converte un valore numerico in una valuta in formato EURO/lire con il simbolo relativo
		' tipo = Input
		'   vdblNumber As Double - numero da convertire
		' tipo = Output
		' tipo = Function
		'   CurrencyNum As String - stringa formattata in valuta
		'-----------------------------------------------------------

		vdblNumber = NullDef(vdblNumber, 0)

		' Formats with the culture's currency pattern and strips the symbol: with € and comma
		' decimals, 1234.5 gives 1.234,50. Any sign or parentheses from the pattern are kept.
		CurrencyNum = Trim(Replace(Format(vdblNumber, "Currency"), _
				   GetUserLocaleInfo(EcBase.eGlobalization.glCurrencySign), ""))

	End Function


	Public Function Val_(ByVal vstrText As String) As Double
		On Error Resume Next

		Dim strCasaDecimaleInput As String

		Val_ = 0
		If Not vstrText = Nothing Then
			strCasaDecimaleInput = vstrText
			Dim strCasaDecimaleEcText As String
			strCasaDecimaleEcText = GetUserLocaleInfo(eGlobalization.glDecimalSep)
			' Val understands only '.', so the locale separator and every comma become '.', and
			' Val stops at the second point: '1.234,5' reads as 1.234. Val ignores blanks, so '1
			' 000' gives 1000. Empty text or Nothing gives 0.
			If Not strCasaDecimaleEcText = "." Then
				'il punto decimale corrente è differente da "."
				strCasaDecimaleInput = Replace(strCasaDecimaleInput, strCasaDecimaleEcText, ".")
			End If
			Val_ = Val(Replace(strCasaDecimaleInput, ",", "."))
		End If

	End Function

	Public Function InStrCount(ByVal vstrText As String _
							  , ByVal vstrSearch As String _
								  ) As Integer
		'***************
		'Descrizione:	Viene conteggiate ogni sottostringa presente all'interno
		'				di una stringa
		'Utilizza:
		'Utilizzata da:
		'***************
		Dim lngCount As Integer
		Dim i As Integer

		Do
			' Each search restarts one character after the previous match, so overlapping matches
			' count: ('aaa', 'aa') gives 2.
			lngCount = InStr(lngCount + 1, vstrText, vstrSearch)
			i += 1
		Loop Until lngCount <= 0

		InStrCount = i - 1
	End Function
	Public Function InStrR(ByVal vstrText As String, ByVal vstrSearch As String) As Integer
		'*****************
		'Descrizione:	Viene restituita la posizione dell'ultima sottostringa
		'				cercata rispetto alla stringa originale.
		'Utilizza:
		'Utilizzata da:  ReadFile
		' NB. La funzione è stata modificata in seguito alla ristrutturazione
		' della EcSysDB.
		'*****************

		InStrR = InStrRev(vstrText, vstrSearch)
	End Function

	Public Function IsLower(ByVal vstrTmp As String) As Boolean
		'***************
		'Descrizione:   Verifica se il primo carattere di una parola è in caps lock
		'Utilizza:
		'Utilizzata da:
		'***************

		IsLower = Asc(vstrTmp) = Asc(LCase(vstrTmp))
	End Function

	Public Function LeftIf(ByVal vstrString As String, ByVal vstrDelimiter As String) As String
		'***************
		'Descrizione: Estrae la sottostringa che lega al sinistra della stringa
		' ricevuta  , fino a quando non  inizia un'altra stringa sotto forma di
		' delimitatore passata per argomento.
		'Utilizza:
		'Utilizzata da:
		'***************
		If InStr(vstrString, vstrDelimiter) > 0 Then
			LeftIf = Left(vstrString, InStr(vstrString, vstrDelimiter) - 1)
		Else
			LeftIf = vstrString
		End If
	End Function

	Public Function NullTrim(ByVal vstrText As String) As String
		'***************
		'Descrizione:   Funzione analoga a quella di VB , ma più efficiente per individuare
		' l'arresto della stringa all'incontro di un NUL.
		'Utilizza:
		'Utilizzata da:  SysReadCat , SysReadPsw
		'***************

		On Error Resume Next

		' Trim runs before the cut at the first NUL, so spaces just before it survive: 'ab ' &
		' Chr(0) & 'x' gives 'ab '.
		vstrText = Trim(vstrText)
		vstrText = LeftIf(vstrText, Chr(0))
		NullTrim = vstrText
	End Function

	Public Function SubstCrLf(ByVal vstrText As String _
							 , Optional ByVal vstrSubst As String = " " _
								 ) As String
		'***************
		'Descrizione:	Sostituzione del carattere Chr(13) e Chr(10) .Per
		'				esempio:	stringa = SubsCrLf(
		'Utilizza:
		'Utilizzata da:  SetFile , RmcDate
		'***************

		SubstCrLf = Replace(Replace(vstrText, Chr(13), vstrSubst), Chr(10), vstrSubst)
	End Function

	Public Function SubstParam(ByVal vstrStr As String _
							  , ByVal vstrKey As String _
							  , ByVal ParamArray rvntParam() As String _
								  ) As String
		'******************
		'Descrizione:   Sostituisce una sottostringa inserita nella stringa,
		' specificata in modo posizionale, con un valore variabile
		' accettabile.
		'Paramenti:     strStr = %stringa originale.
		'               strKey = %sottostringa contrassegnata
		'               vntParam = %valore sostitutivo variabile
		'Utilizza:
		'Utilizzata da:
		'*****************
		Dim intPos As Integer
		Dim strBuff As String
		Dim i As Integer

		If vstrKey = "" Then vstrKey = "?"
		strBuff = vstrStr
		intPos = InStr(strBuff, vstrKey)
		For i = LBound(rvntParam) To UBound(rvntParam)
			If intPos > 0 Then
				' Placeholders are filled left to right, one per parameter. Extra parameters are
				' ignored and unfilled placeholders stay. Only one character is removed at each
				' match, so the key is meant to be a single character.
				strBuff = Mid(strBuff, 1, intPos - 1) & rvntParam(i) & Mid(strBuff, intPos + 1)
			End If
			' The search restarts from the beginning, so a key inside an inserted parameter is
			' filled by the next one: ('? ?', '', 'a?', 'b') gives 'ab ?'.
			intPos = InStr(strBuff, vstrKey)
		Next

		SubstParam = strBuff
	End Function
	''----------------------------------------------------------------------------------------------
	'' Simulate c# string.Format function:
	'' numbered arguments, and handle some escape codes
	'' Accepted escape codes are \\, \r, \n and \t
	'' In order to write a string with a literal backslash, use double backslash in your string.
	''
	'' eg=  "line1\r\nline2"  ECStringFormat("path was c:\\temp\\")
	''
	'' eg=  ECStringFormat("{0}{3}{1}{2}{3}", 1, 2, 3, vbCrLf)
	''                          "123"
	'' {0}{3}{1}{2}{3}
	''     \r\n
	''----------------------------------------------------------------------------------------------


	Public Function ECStringFormat(ByVal format As String, ByVal ParamArray args() As Object) As String

		' first things first...
		' replace escape codes with special chars
		' in order to escape escape codes (!) use double backslash eg "\\n" must not be replaced
		Dim sFormat As String = format
		If sFormat.Length > 1 Then
			Dim pos As Integer = 0
			Dim escapeIndex As Integer = -1 'no escaping in first position
			Do
				escapeIndex = sFormat.IndexOf("\", pos)
				' A backslash in the last position is kept, as is one before any other character.
				If escapeIndex >= 0 AndAlso escapeIndex < sFormat.Length - 1 Then
					Select Case sFormat(escapeIndex + 1)
						Case "n"c
							'can't use vbCrLf: cr can be just \r in strFormat: use .Net standard \r\n
							sFormat = sFormat.Remove(escapeIndex, 2)
							' '\n' becomes CR LF and '\r' becomes CR, so '\r\n' ends up as CR CR
							' LF.
							sFormat = sFormat.Insert(escapeIndex, vbCrLf)
						Case "r"c
							sFormat = sFormat.Remove(escapeIndex, 2)
							sFormat = sFormat.Insert(escapeIndex, vbCr)
						Case "t"c
							sFormat = sFormat.Remove(escapeIndex, 2)
							sFormat = sFormat.Insert(escapeIndex, vbTab)
						Case "\"c
							' A doubled backslash loses one backslash and the scan resumes after
							' the survivor, so '\\n' stays a literal '\n'.
							sFormat = sFormat.Remove(escapeIndex, 1)
					End Select
				End If
				' After an insertion, pos points inside the inserted text, which holds no
				' backslash.
				pos = escapeIndex + 1
			Loop While escapeIndex >= 0 AndAlso pos < sFormat.Length - 1
		End If


		' The text then goes through String.Format, so literal braces must be doubled and every
		' {n} needs a matching argument.
		Return String.Format(sFormat, args)

	End Function


#End Region

#Region " Date Functions "

	Public Sub CheckDate(ByRef rintDay As Short _
						, ByRef rintMonth As Short _
						, ByRef rintYear As Short _
						, Optional ByRef vintYearMax As Short = -1 _
							)
		'*****************
		'Descrizione: Verifica date e le converte in formato valido
		'Parametri: rintDay = Giorno di Inizio Stagione
		'           rintMonth = Mese di Inizio Stagione
		'           rintYear = Anno di Inizio Stagione
		'Utilizza:
		'Utilizzata da:
		'*****************

		If vintYearMax = -1 Then
			' vintYearMax is ByRef, so a caller's -1 variable comes back holding the value that
			' was read. A value that reads as 0 falls back to 2029.
			vintYearMax = Val_(EcSystem.GetRegistry("HKEY_CURRENT_USER\Control Panel\International\Calendars\TwoDigitYearMax", "1"))
			If vintYearMax = 0 Then vintYearMax = 2029
		End If

		' Two-digit years are windowed on vintYearMax. With 2029, 25 and 29 become 2025 and 2029,
		' while 45 becomes 1945. Years of 100 or more are kept as they are.
		If rintYear < 100 Then
			If rintYear <= vintYearMax Mod 100 Then
				rintYear += (vintYearMax \ 100) * 100
			Else
				rintYear += (vintYearMax \ 100 - 1) * 100
			End If
		End If

		' The month is clamped to 1..12 and the day to the month's length, so day 31 in month 4
		' becomes 30.
		rintMonth = Min(Max(rintMonth, 1), 12)
		rintDay = Min(Max(rintDay, 1), DaysOfMonth(rintMonth, DateTime.FromOADate(0), rintYear))
	End Sub

	'restituisce l'ultimo giorno del mese
	'determina inoltre il numero di giorni in un mese
	Public Function DaysOfMonth(ByVal vintMonth As Short, ByRef rdtmLastDay As DateTime, Optional ByVal vintYear As Short = 0) As Integer
		'*****************
		'Descrizione:
		'Utilizza:
		'Utilizzata da:
		'*****************

		If vintYear = 0 Then vintYear = 2000
		' Day 0 of the next month is the last day of this one, and month 12 rolls into the next
		' year. Year 0 means 2000, a leap year, so February gives 29.
		rdtmLastDay = DateSerial(vintYear, vintMonth + 1, 0)
		DaysOfMonth = DateAndTime.Day(rdtmLastDay)
	End Function

	Public Sub Delay(ByVal vsngSeconds As Single)
		'*****************
		'Descrizione: Esegue un ritardo programmato.
		'Utilizza:
		'Utilizzata da:
		'*****************
		System.Threading.Thread.Sleep(CInt(vsngSeconds * 1000))
	End Sub

	Public Function Elapsed(ByVal vsngStart As Single) As Double
		'*****************
		'Descrizione:	 Viene rappresentato il tempo corrente in secondi con
		'				 relativo orologio di sistema, permettendo di misurare
		'				 l'intervallo di tempo intercorso tra un'azione o un
		'				 evento.Per provare questa funzione occorre
		'				 effetuare un DoEvents dopo ogni Elapsed .Per
		'				 esempio:
		'                Sngtempo=Elapsed(P130AStartTime) - 'Variabile tempo
		'                                                  Elapsed time
		'                If sngTempo>20 then
		'                   MsgBox "Tempo scaduto"
		'                   END IF
		'Utilizza:
		'Utilizzata da:
		'*****************
		Elapsed = DateAndTime.Timer
		' Timer counts seconds since midnight, and one wrap is corrected: a start of 86390 with
		' Timer at 10 gives 20. Intervals of a day or more cannot be measured, and a Single start
		' late in the day resolves only to about 1/128 s.
		If Elapsed < vsngStart Then Elapsed += 3600 * 24

		Elapsed -= vsngStart
	End Function

	'restituisce True se la data appartiene al mese corrente
	Public Function IsCurrentMonth(ByVal vdtmDay As DateTime, Optional ByVal vdtmMonth As DateTime = Nothing) As Boolean
		'*****************
		'Descrizione:
		'Utilizza:
		'Utilizzata da:  EcAc130 cmdChooseWeather_Click
		'*****************

		If vdtmMonth = Nothing Then
			vdtmMonth = Now
		End If
		Return Format(vdtmDay, "MM/yyyy") = Format(vdtmMonth, "MM/yyyy")
	End Function

	'restituisce True se la data appartiene alla settimana corrente
	Public Function IsCurrentWeek(ByVal vdtmDay As DateTime, Optional ByVal vdtmWeek As DateTime = Nothing) As Boolean
		'*****************
		'Descrizione:
		'Utilizza:
		'Utilizzata da:  cmdNext_Click
		'*****************
		If (vdtmWeek = Nothing) Then
			vdtmWeek = Now
		End If

		' Weeks start on Monday and week 1 contains January 1. The calendar years must also match,
		' so the days of a week that straddles the new year count as different weeks.
		Return DatePart(DateInterval.WeekOfYear, vdtmDay, FirstDayOfWeek.Monday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) = _
			   DatePart(DateInterval.WeekOfYear, vdtmWeek, FirstDayOfWeek.Monday, _
						Microsoft.VisualBasic.FirstWeekOfYear.Jan1) And _
			   DatePart(DateInterval.Year, vdtmDay, , _
						Microsoft.VisualBasic.FirstWeekOfYear.Jan1) = _
			   DatePart(DateInterval.Year, vdtmWeek, , _
						Microsoft.VisualBasic.FirstWeekOfYear.Jan1)
	End Function

	Public Sub SplitDate(ByVal vstrDate As String _
						, ByRef rintDay As Integer _
						, ByRef rintMonth As Integer _
						, ByRef rintYear As Integer _
						, Optional ByVal vstrFormat As String = "dmy" _
							)
		'*****************
		'Descrizione:  date numeriche
		'Utilizza:
		'Utilizzata da:
		'*****************

		Dim intI As Integer
		Dim intN As Integer
		Dim strChar As String


		' Every non-digit counts as a separator: the first two become '/' and later ones are
		' removed.
		For intI = 1 To Len(vstrDate)
			strChar = Mid(vstrDate, intI, 1)
			If InStr("0123456789", strChar) = 0 Then
				intN += 1
				If intN > 2 Then
					vstrDate = Left(vstrDate, intI - 1) & Mid(vstrDate, intI + 1)
				Else
					Mid(vstrDate, intI, 1) = "/"
				End If
			End If
		Next

		' Fields that are not found keep today's values, and a string starting with a separator is
		' not parsed at all.
		rintDay = DateAndTime.Day(Now)
		rintMonth = Month(Now)
		rintYear = Year(Now)

		' Each field goes to DateExtract with the letter at the same position in vstrFormat: d or
		' g for day, m for month, y or a for year.
		intN = InStr(vstrDate, "/") - 1
		If intN > 0 Then
			DateExtract((vstrDate), Mid(vstrFormat, 1, 1), intN, rintDay, rintMonth, rintYear)
			vstrDate = Mid(vstrDate, intN + 2)
			intN = InStr(vstrDate, "/") - 1
			If intN > 0 Then
				DateExtract((vstrDate), Mid(vstrFormat, 2, 1), intN, rintDay, rintMonth, rintYear)
				vstrDate = Mid(vstrDate, intN + 2)
				intN = Len(vstrDate)
				If intN > 0 Then
					DateExtract((vstrDate), Mid(vstrFormat, 3, 1), intN, rintDay, rintMonth, rintYear)
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Steps back to the Monday of the same week and keeps the time of day, so a Wednesday moves
	''' back 2 days.
	''' </summary>
	Public Function WeekStart(ByVal vdtmDay As DateTime) As DateTime
		'*****************
		'Descrizione:
		'Utilizza:
		'Utilizzata da:
		'*****************
		WeekStart = DateTime.FromOADate(vdtmDay.ToOADate - (Weekday(vdtmDay, FirstDayOfWeek.Monday) - 1))
	End Function

	Private Function TxtToDate(ByVal vstrDate As String _
							  , Optional ByVal vstrFormat As String = "dmy" _
								  ) As DateTime
		'*****************
		'Descrizione:
		'Utilizza:
		'Utilizzata da:
		'*****************

		Dim intDay As Integer
		Dim intMonth As Integer
		Dim intYear As Integer

		If vstrDate = "" Then
			TxtToDate = DateTime.FromOADate(0)
		Else
			SplitDate(vstrDate, intDay, intMonth, intYear, vstrFormat)
			TxtToDate = DateSerial(intYear, intMonth, intDay)
		End If
	End Function

	Private Sub DateExtract(ByVal vstrDate As String _
						  , ByVal vstrFormat As String _
						  , ByVal vintPos As Integer _
						  , ByRef rintDay As Integer _
						  , ByRef rintMonth As Integer _
						  , ByRef rintYear As Integer _
							  )
		'*****************
		'Descrizione:  nella data
		'Utilizza:
		'Utilizzata da:  ConvDate
		'*****************

		Dim intTmp As Integer

		'questo serve per non far uscire errori quando si parserizza 08 09
		Select Case LCase(vstrFormat)
			' Field widths are capped at 2 digits for day and month and 4 for year, and the extra
			' digits are dropped: a day field of 123 gives 12. A leading zero, as in 08, reads as
			' 8.
			Case "d", "g" : vintPos = IIf(vintPos > 2, 2, vintPos)
			Case "m" : vintPos = IIf(vintPos > 2, 2, vintPos)
			Case "y", "a" : vintPos = IIf(vintPos > 4, 4, vintPos)
		End Select
		If IsInteger(Val_(Left(vstrDate, vintPos))) Then
			intTmp = Val_(Left(vstrDate, vintPos))
		Else
			intTmp = 1
		End If

		Select Case LCase(vstrFormat)
			Case "d", "g" : rintDay = intTmp
			Case "m" : rintMonth = intTmp
			Case "y", "a" : rintYear = intTmp
		End Select

	End Sub

#End Region

#Region " Zip Functions "

	'Funzione latitante in pure basic, per la quale esistono dei
	'componenti .Net anche binari OpenSource sviluppata da: http://dotnetzip.codeplex.com/
	'Versions were compiled from the 1.9.1.8 source.

	Public Function Zip(ByVal vstrSourceDir As String _
					   , ByVal vstrDestZip As String _
					   , ByVal vblnThrowExceptions As Boolean _
					   , ByVal fxCustomCheckZip As CustomCheckZip _
					   , ByVal vblnZipWithoutCompression As Boolean _
					   , ByVal vstrCacheFolder As String _
						   ) As Boolean
		'***************
		' tipo = Input
		'   vstrSourceDir As String: nome della directory che deve essere compressa
		'   vstrDestZip As String: fine del percorso destinazione
		'   vblnThrowExceptions As Boolean: flag di blocco funzione per rilevazione errori
		'   fxCustomCheckZip As EcBase.CustomCheckZip: funzione callback
		'   vblnZipWithoutCompression As Boolean: flag della compressione
		'   vstrCacheFolder As String: nome della cartella di cache (standard "PHOTOS") da escludere dalla compressione
		' tipo = Output
		' tipo = Function
		'   Zip As Boolean: flag verifica esecuzione corretta o meno
		'***************
		Zip = True
		' vstrCacheFolder may be empty, which disables the exclusion, but it must not be Nothing,
		' since its Length is read.
		Try
			ZipInternal(vstrSourceDir, vstrDestZip, fxCustomCheckZip, _
						CType(If(vblnZipWithoutCompression, _
								 Ionic.Zlib.CompressionLevel.None, _
								 Ionic.Zlib.CompressionLevel.Default), Ionic.Zlib.CompressionLevel) _
						, vstrCacheFolder)
		Catch ex As Exception
			Zip = False
			' With vblnThrowExceptions False, the only sign of failure is the False result.
			If vblnThrowExceptions Then
				Throw ex
			End If
		End Try
	End Function

	Public Function Zip(ByVal vstrSourceDir As String _
  					  , ByVal vstrDestZip As String _
  					  , ByVal vblnThrowExceptions As Boolean _
  					  , ByVal fxCustomCheckZip As CustomCheckZip _
  					  , ByVal vblnZipWithoutCompression As Boolean _
						  ) As Boolean
		Return Zip(vstrSourceDir, vstrDestZip, vblnThrowExceptions, _
				   fxCustomCheckZip, vblnZipWithoutCompression, "")
	End Function

	Public Function Zip(ByVal vstrSourceDir As String _
					   , ByVal vstrDestZip As String _
					   , ByVal vblnThrowExceptions As Boolean _
					   , ByVal fxCustomCheckZip As CustomCheckZip _
						   ) As Boolean
		Return Zip(vstrSourceDir, vstrDestZip, vblnThrowExceptions, _
				   fxCustomCheckZip, False)
	End Function

	Public Function Zip(ByVal vstrSourceDir As String _
					   , ByVal vstrDestZip As String _
					   , ByVal vblnThrowExceptions As Boolean _
					   , ByVal vblnZipWithoutCompression As Boolean _
						   ) As Boolean
		'***************
		' tipo = Input
		'   vstrSourceDir As String: nome della directory che deve essere compressa
		'   vstrDestZip As String: fine del percorso destinazione
		'   vblnThrowExceptions As Boolean: flag di blocco funzione per rilevazione errori
		'   vblnZipWithoutCompression As Boolean: flag della compressione
		'---
		' tipo = Output
		' tipo = Function
		'   Zip As Boolean: flag verifica esecuzione corretta o meno
		'***************
		Zip = True
		Try
			ZipInternal(vstrSourceDir, vstrDestZip, Nothing, _
						CType(If(vblnZipWithoutCompression, _
								 Ionic.Zlib.CompressionLevel.None, _
								 Ionic.Zlib.CompressionLevel.Default), Ionic.Zlib.CompressionLevel))
		Catch ex As Exception
			Zip = False
			If vblnThrowExceptions Then
				Throw ex
			End If
		End Try
	End Function

	Public Function Zip(ByVal vstrSourceDir As String _
					   , ByVal vstrDestZip As String _
					   , ByVal vblnThrowExceptions As Boolean _
						   ) As Boolean
		Return Zip(vstrSourceDir, vstrDestZip, vblnThrowExceptions, False)
	End Function

	Public Function Unzip(ByVal vstrSourceZip As String _
						 , ByVal vstrDestDir As String _
						 , ByVal vblnDeleteDir As Boolean _
						 , ByVal veRecOpt As Microsoft.VisualBasic.FileIO.RecycleOption _
						 , ByVal vblnThrowExceptions As Boolean _
							 ) As Boolean
		'***************
		' tipo = Input
		'   vstrSourceZip As String: nome del file zip (contenente il suo percorso)
		'   vstrDestDir As String: nome della directory di destinazione
		'   veRecOptions As Microsoft.VisualBasic.FileIO.RecycleOption: variabile enumerativa rilevamento destinazione
		'   vblnThrowExceptions As Boolean: determina il blocco o meno su incontro di evetuale errore
		' tipo = Function
		'   Unzip As Boolean: flag della gestione degli errori
		'***************
		Unzip = True
		Try
			Dim vUICancelOption As Microsoft.VisualBasic.FileIO.UICancelOption
			' With vblnDeleteDir the whole destination folder goes first, to the recycle bin or
			' permanently according to veRecOpt; the file-system call may still show error
			' dialogs.
			If vblnDeleteDir Then
				If System.IO.Directory.Exists(vstrDestDir) Then
					vUICancelOption = If(vblnThrowExceptions, _
										 Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException, _
										 Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
					Microsoft.VisualBasic.FileIO.FileSystem.DeleteDirectory(vstrDestDir _
						, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs _
						, veRecOpt _
						, vUICancelOption)
				End If
			End If
			Using objZip As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(vstrSourceZip)
				' Files already present in vstrDestDir are overwritten without prompting.
				objZip.ExtractAll(vstrDestDir, Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
			End Using
		Catch ex As Exception
			Unzip = False
			If vblnThrowExceptions Then
				Throw ex
			End If
		End Try
	End Function

	Public Function Unzip(ByVal vstrSourceZip As String _
						 , ByVal vstrDestDir As String _
							 ) As Integer
		'***************
		' tipo = Input
		'   vstrSourceZip As String: nome della directory del file compresso
		'   vstrDestDir As String: nome della directory di destinazione
		' tipo = Function
		'   Unzip As Integer: numero di errori rilevati
		'***************

		Try
			' This overload always deletes vstrDestDir permanently before extracting. It returns 0
			' on success, since nothing is returned on that path, and -1 on any error.
			Call Unzip(vstrSourceZip, vstrDestDir, True, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently, True)
		Catch ex As Exception
			Return -1
		End Try
	End Function

	Public Function Zip(ByVal vstrSourceDir As String _
					   , ByVal vstrDestZip As String _
						   ) As Integer
		'***************
		' tipo = Input
		'   vstrSourceDir As String: nome della directory da comprimere
		'   vstrDestDir As String: nome della directory di destinazione
		' tipo = Function
		'   Zip As Boolean: numero di errori rilevati
		'***************

		Try
			' Returns 0 on success by reaching the end without a Return, and -1 on any error,
			' including a failed integrity check.
			ZipInternal(vstrSourceDir, vstrDestZip, Nothing, Ionic.Zlib.CompressionLevel.Default)
		Catch ex As Exception
			Return -1
		End Try
	End Function

	Public Function ZipFile(ByVal vstrSourceFile As String _
						  , ByVal vstrDestZip As String _
							  ) As Integer
		Return ZipFile(vstrSourceFile, vstrDestZip, Nothing, Ionic.Zlib.CompressionLevel.Default)
	End Function

	Public Function ZipFile(ByVal vstrSourceFile As String _
						  , ByVal vstrDestZip As String _
						  , ByVal fxCustomCheckZip As CustomCheckZip _
						  , ByVal veCompressionLevel As Ionic.Zlib.CompressionLevel _
							  ) As Integer
		'***************
		' tipo = Input
		'   vstrSourceFile As String: nome del file sorgente
		'   vstrDestZip As String: nome del file destinazione
		'   fxCustomCheckZip As CustomCheckZip: funzione callback
		' tipo = Function
		'   Zip As Boolean: numero di errori rilevati
		'***************
		'---------------------------------
		Dim lngErr As Integer
		Dim strCurDir As String = System.Environment.CurrentDirectory
		Try
			If EcSystem.ExistFile(vstrDestZip) Then
				Kill(vstrDestZip)
			End If

			' Only the file name is added, from the file's own folder, so the entry carries no
			' folder path. The previous current directory is restored in Finally even when zipping
			' fails.
			System.Environment.CurrentDirectory = System.IO.Path.GetDirectoryName(vstrSourceFile)
			Using objZip As Ionic.Zip.ZipFile = New Ionic.Zip.ZipFile(vstrDestZip)
				objZip.CompressionLevel = veCompressionLevel
				objZip.ParallelDeflateThreshold = -1
				objZip.AddFile(System.IO.Path.GetFileName(vstrSourceFile))
				objZip.Save()
			End Using

			' Checks the integrity of the zipfile
			CheckZip(vstrDestZip, fxCustomCheckZip)
			Return 0
		Catch ex As Exception
			Return -1
		Finally
			System.Environment.CurrentDirectory = strCurDir
		End Try
	End Function


	Private Sub ZipInternal(ByVal vstrSourceDir As String _
							, ByVal vstrDestZip As String _
							, ByVal fxCustomCheckZip As CustomCheckZip _
							, ByVal veCompressionLevel As Ionic.Zlib.CompressionLevel _
							, ByVal vstrCacheFolder As String _
								)

		Dim strCurDir As String = System.Environment.CurrentDirectory
		If EcSystem.ExistFile(vstrDestZip) Then
			Kill(vstrDestZip)
		End If
		' CurrentDirectory is process-wide. It is moved to the source folder so the relative entry
		' names resolve there, and set back after Save.
		System.Environment.CurrentDirectory = vstrSourceDir
		Try

		' Compression
		Dim vstrFiles As String() = System.IO.Directory.GetFiles(vstrSourceDir, "*.*", _
																 System.IO.SearchOption.AllDirectories)
		Dim vstrFile, strFolder As String

		Using objZip As Ionic.Zip.ZipFile = New Ionic.Zip.ZipFile(vstrDestZip)
			objZip.CompressionLevel = veCompressionLevel
			' -1 turns off DotNetZip's parallel deflate, so entries are compressed on the calling
			' thread.
			objZip.ParallelDeflateThreshold = -1
			For Each vstrFile In vstrFiles
				' The cache exclusion is a case-sensitive prefix test on the full path, so any
				' file whose path under the source folder starts with the cache name is skipped,
				' including a sibling such as PHOTOS_OLD.
				If vstrCacheFolder.Length = 0 OrElse _
				Not vstrFile.StartsWith(EcSystem.AddSlash(vstrSourceDir) & vstrCacheFolder) Then
					' Entry names are the path after the source folder and its separator, e.g.
					' source C:\data and file C:\data\sub\a.txt give sub\a.txt. vstrSourceDir must
					' not end with a separator, or one more character is cut from every name.
					objZip.AddFile(Mid(vstrFile, Len(vstrSourceDir) + 2))
				End If
			Next
			objZip.Save()
		End Using


		Finally
		System.Environment.CurrentDirectory = strCurDir
		End Try

		' Checks the integrity of the zipfile
		CheckZip(vstrDestZip, fxCustomCheckZip)
	End Sub
	Private Sub ZipInternal(ByVal vstrSourceDir As String _
						   , ByVal vstrDestZip As String _
						   , ByVal fxCustomCheckZip As CustomCheckZip _
						   , ByVal veCompressionLevel As Ionic.Zlib.CompressionLevel _
							   )
		ZipInternal(vstrSourceDir, vstrDestZip, fxCustomCheckZip, veCompressionLevel, "")
	End Sub

	''' <summary>
	''' The callback receives the extraction folder and returns Nothing on success or the Exception
	''' to be raised.
	''' </summary>
	Public Delegate Function CustomCheckZip(ByVal vstrPath As String) As Exception

	''' <summary>
	''' Extracts the archive into vstrUnzipPath after permanently deleting whatever that folder
	''' holds, runs the optional callback on the extracted tree, then removes the folder. The
	''' callback runs only when extraction succeeded; the extraction error or the Exception returned
	''' by the callback is rethrown after the cleanup.
	''' </summary>
	Public Sub CheckZip(ByVal vstrSourcePath As String, _
						ByVal vstrUnzipPath As String, _
						ByVal fxCustomCheckZip As CustomCheckZip)
		Dim objErr As Exception = Nothing
		If IO.File.Exists(vstrSourcePath) = False Then _
			Throw New Exception("CheckZip Error: compressed file not found (" & vstrSourcePath & ")")


		'decompressione
		Try
			Unzip(vstrSourcePath, vstrUnzipPath, True, FileIO.RecycleOption.DeletePermanently, True)
		Catch ex As Exception
			objErr = ex
		End Try

		'CheckZip interna + check esterno
		If objErr Is Nothing AndAlso Not fxCustomCheckZip Is Nothing Then
			objErr = fxCustomCheckZip.Invoke(vstrUnzipPath)
		End If

		'pulizia
		EcSystem.DirKill(vstrUnzipPath, False)

		'gestione errore
		If Not objErr Is Nothing Then
			Throw objErr
		End If
	End Sub
	Private Sub CheckZip(ByVal vstrPath As String, Optional ByVal fxCustomCheckZip As CustomCheckZip = Nothing)
		' The check folder is a subfolder named Check beside the archive, so a folder with that
		' name already sitting there is deleted permanently every time an archive is written and
		' verified.
		CheckZip(vstrPath, EcSystem.AddSlash(IO.Path.GetDirectoryName(vstrPath)) & "Check", fxCustomCheckZip)
	End Sub
#End Region

#Region " Globalization "
	Public Enum eGlobalization
		glDecimalSep = 0
		glDecimalDigit = 1
		glGroupSep = 2
		glGroupDigit = 3
		glPositiveSign = 4
		glNegativeSign = 5
		glCurrencySign = 6
		glDateSep = 7
	End Enum

	Public Function GetUserLocaleInfo(ByVal vlngLocaleType As eGlobalization) As String

		Dim ci As Globalization.CultureInfo = System.Globalization.CultureInfo.CurrentCulture

		' Switch is an ordinary function, so every culture value is read on each call. The chosen
		' value comes back as text, e.g. glDecimalDigit gives '2', and an unknown type gives "".
		GetUserLocaleInfo = Interaction.Switch( _
			 vlngLocaleType = eGlobalization.glCurrencySign, ci.NumberFormat.CurrencySymbol, _
			 vlngLocaleType = eGlobalization.glDateSep, ci.DateTimeFormat.DateSeparator, _
			 vlngLocaleType = eGlobalization.glDecimalDigit, ci.NumberFormat.NumberDecimalDigits, _
			 vlngLocaleType = eGlobalization.glDecimalSep, ci.NumberFormat.NumberDecimalSeparator, _
			 vlngLocaleType = eGlobalization.glGroupDigit, ci.NumberFormat.NumberGroupSizes(0), _
			 vlngLocaleType = eGlobalization.glGroupSep, ci.NumberFormat.NumberGroupSeparator, _
			 vlngLocaleType = eGlobalization.glNegativeSign, ci.NumberFormat.NegativeSign, _
			 vlngLocaleType = eGlobalization.glPositiveSign, ci.NumberFormat.PositiveSign, _
			 True, "").ToString

	End Function
#End Region

#Region " OS "

	Public Function InstalledOS_String() As String

		Dim vStr As String = ""

		Select Case InstalledOS()
			Case eInstalledOS.Unix : vStr = "Unix"
			Case eInstalledOS.MacOsX : vStr = "Mac OS X"
			Case eInstalledOS.WinCE : vStr = "Windows CE"
			Case eInstalledOS.XBox : vStr = "Xbox"
			Case eInstalledOS.Win3_1 : vStr = "Windows 3.1"
			Case eInstalledOS.Win95 : vStr = "Windows 95"
			Case eInstalledOS.Win98 : vStr = "Windows 98"
			Case eInstalledOS.WinME : vStr = "Windows ME"
			Case eInstalledOS.NT3_51 : vStr = "Windows NT 3.51"
			Case eInstalledOS.NT4_0 : vStr = "Windows NT 4.0"
			Case eInstalledOS.Win2000 : vStr = "Windows 2000"
			Case eInstalledOS.WinXP : vStr = "Windows XP"
			Case eInstalledOS.Win2003 : vStr = "Windows Server 2003 / Windows XP 64 bit"
			Case eInstalledOS.Vista_WindowsServer2008 : vStr = "Windows Vista / Windows Server 2008"
			Case eInstalledOS.Seven : vStr = "Windows 7"
			Case eInstalledOS.Win8 : vStr = "Windows 8"
			Case eInstalledOS.Win10 : vStr = "Windows 10"
		End Select

		Return vStr

	End Function

	Public Function InstalledOS() As eInstalledOS

		Dim vInstalledOS As eInstalledOS

		Dim vPlatformID As Integer = Environment.OSVersion.Platform
		Dim vMajor As Integer = Environment.OSVersion.Version.Major
		Dim vMinor As Integer = Environment.OSVersion.Version.Minor

		' The PlatformID values are 0 Win32S, 1 Win32Windows, 2 Win32NT, 3 WinCE, 4 Unix, 5 Xbox
		' and 6 MacOSX. Any combination not matched keeps the default 0, which is Unix.
		Select Case vPlatformID
			Case 0 : vInstalledOS = eInstalledOS.Win3_1
			Case 1
				If vMinor < 10 Then
					vInstalledOS = eInstalledOS.Win95
				ElseIf vMinor < 90 Then
					vInstalledOS = eInstalledOS.Win98
				Else
					vInstalledOS = eInstalledOS.WinME
				End If
			Case 2
				Select Case vMajor
					Case 3 : vInstalledOS = eInstalledOS.NT3_51
					Case 4 : vInstalledOS = eInstalledOS.NT4_0
					Case 5
						Select Case vMinor
							Case 0 : vInstalledOS = eInstalledOS.Win2000
							Case 1 : vInstalledOS = eInstalledOS.WinXP
							Case 2 : vInstalledOS = eInstalledOS.Win2003
						End Select
					Case 6
						' Environment.OSVersion on .NET Framework reports 6.2 for later Windows
						' releases unless the application manifest declares them, so these come
						' out as Win8 and the Win10 case depends on such a manifest.
						Select Case vMinor
							Case 0 : vInstalledOS = eInstalledOS.Vista_WindowsServer2008
							Case 1 : vInstalledOS = eInstalledOS.Seven
							Case Is >= 2 : vInstalledOS = eInstalledOS.Win8
						End Select
					Case 10
						vInstalledOS = eInstalledOS.Win10
				End Select
			Case 3 : vInstalledOS = eInstalledOS.WinCE
			Case 4 : vInstalledOS = eInstalledOS.Unix
			Case 5 : vInstalledOS = eInstalledOS.XBox
			Case 6 : vInstalledOS = eInstalledOS.MacOsX
		End Select

		Return vInstalledOS

	End Function

#End Region

#Region " Xml Functions "


	Public Enum EcPictureType
		PNG
		Bitmap
	End Enum

	Public Function XmlSerializeObj(ByVal vobjRef As Object) As String
		Return XmlSerializeObj(vobjRef, False)
	End Function

	Public Function XmlSerializeObj(ByVal vobjRef As Object, ByVal vblnNoNamespace As Boolean) As String
		Return XmlSerializeObj(vobjRef, vblnNoNamespace, Nothing)
	End Function

	''' <summary>
	''' Returns indented UTF-8 text. Any failure, including a Nothing vobjRef, returns "" with err
	''' set instead of throwing.
	''' </summary>
	Public Function XmlSerializeObj(ByVal vobjRef As Object, ByVal vblnNoNamespace As Boolean, ByRef err As Exception) As String
		Dim srTmp As System.IO.StreamReader = Nothing
		err = Nothing
		Dim vStreamMemory As New System.IO.MemoryStream
		Dim vSettings As System.Xml.XmlWriterSettings = New System.Xml.XmlWriterSettings

		Try
			vSettings.Encoding = System.Text.Encoding.UTF8
			vSettings.Indent = True

			Dim vXmlWriter As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(vStreamMemory, vSettings)


			Dim serializer As New System.Xml.Serialization.XmlSerializer(vobjRef.GetType())

			If vblnNoNamespace Then
				Dim xns As New System.Xml.Serialization.XmlSerializerNamespaces
				' Mapping the empty prefix to the empty namespace keeps the serializer from adding
				' the xsi and xsd declarations.
				xns.Add(String.Empty, String.Empty)
				serializer.Serialize(vXmlWriter, vobjRef, xns)
			Else
				serializer.Serialize(vXmlWriter, vobjRef)
			End If

			' The stream is rewound before reading, and StreamReader consumes the UTF-8 byte order
			' mark, so the string starts at the XML declaration.
			vStreamMemory.Seek(0, IO.SeekOrigin.Begin)
			srTmp = New System.IO.StreamReader(vStreamMemory)

			XmlSerializeObj = srTmp.ReadToEnd
		Catch ex As Exception
			err = ex
			Return ""
		Finally
			If Not srTmp Is Nothing Then srTmp.Dispose()
			If Not vStreamMemory Is Nothing Then vStreamMemory.Dispose()
		End Try
	End Function
	''' <summary>
	''' Funzione di convenienza
	''' </summary>
	Public Sub XmlSaveToFile(ByVal vobjRef As Object, ByVal vstrFileName As String)
		XmlSaveToFile(vobjRef, vstrFileName, False)
	End Sub
	Public Sub XmlSaveToFile(ByVal vobjRef As Object, ByVal vstrFileName As String, ByRef err As Exception)
		XmlSaveToFile(vobjRef, vstrFileName, False, err)
	End Sub

	Public Sub XmlSaveToFile(ByVal vobjRef As Object, ByVal vstrFileName As String, ByVal vblnNoNamespace As Boolean)
		Dim err As Exception = Nothing
		XmlSaveToFile(vobjRef, vstrFileName, vblnNoNamespace, err)
	End Sub

	Public Sub XmlSaveToFile(ByVal vobjRef As Object, ByVal vstrFileName As String, ByVal vblnNoNamespace As Boolean, ByRef err As Exception)
		XmlSaveToFile(vobjRef, vstrFileName, vblnNoNamespace, True, err)
	End Sub
	''' <summary>
	''' Errors come back in err and are never thrown; the overloads without err discard them.
	''' </summary>
	Public Sub XmlSaveToFile(ByVal vobjRef As Object, ByVal vstrFileName As String, ByVal vblnNoNamespace As Boolean, ByVal vblnBOM As Boolean, ByRef err As Exception)
		Dim sw As System.IO.StreamWriter = Nothing
		err = Nothing

		Try
			Dim rVal As String = XmlSerializeObj(vobjRef, vblnNoNamespace, err)
			If err Is Nothing Then
				'Gestione caratteri UTF8
				sw = New System.IO.StreamWriter(vstrFileName, False, New System.Text.UTF8Encoding(vblnBOM))
				sw.WriteLine(rVal)
				sw.Close()
			End If
		Catch ex As Exception
			err = ex
		Finally
			If Not sw Is Nothing Then sw.Dispose()
		End Try
	End Sub

	Public Sub XmlDeSerializeObj(ByVal vstrXML As String, ByRef vobjRef As Object, ByVal vblnNormalization As Boolean, ByRef err As Exception)
		err = Nothing
		Try
			' vobjRef must already hold an instance of the target type, because its runtime type
			' selects the serializer. On failure it keeps its old value and err is set.
			Dim serializer As New System.Xml.Serialization.XmlSerializer(vobjRef.GetType())
			' A string " vxmlString " contenente "XML".
			Dim sr As New System.IO.StringReader(vstrXML)
			Dim xr As New System.Xml.XmlTextReader(sr)
			' Normalization controls whitespace and attribute-value normalization and character
			' checks; the overloads without the flag pass True.
			xr.Normalization = vblnNormalization
			' With no resolver, external DTDs and entities are not fetched.
			xr.XmlResolver = Nothing
			' XmlTextReader in vobjRef dell'oggetto .
			vobjRef = serializer.Deserialize(xr)
		Catch ex As Exception
			err = ex
		End Try

	End Sub
	Public Function XmlDeSerializeObj(Of T)(ByVal vstrXML As String, ByVal vblnNormalization As Boolean, ByRef err As Exception) As T
		err = Nothing
		Try
			Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(T))
			' A string " vstrXML " contenente "XML".
			Using sr As New System.IO.StringReader(vstrXML)
				Using xr As New System.Xml.XmlTextReader(sr)
					xr.Normalization = vblnNormalization
					xr.XmlResolver = Nothing
					' XmlTextReader in vobjRef dell'oggetto .
					Return serializer.Deserialize(xr)
				End Using
			End Using
		Catch ex As Exception
			err = ex
			Return Nothing
		End Try

	End Function

	Public Sub XmlDeSerializeObj(ByVal vstrXML As String, ByRef vobjRef As Object, ByVal vblnNormalization As Boolean)
		Dim err As Exception = Nothing
		Call XmlDeSerializeObj(vstrXML, vobjRef, vblnNormalization, err)
	End Sub
	Public Sub XmlDeSerializeObj(ByVal vstrXML As String, ByRef vobjRef As Object)
		Call XmlDeSerializeObj(vstrXML, vobjRef, True)
	End Sub
	Public Sub XmlLoadFromFile(ByVal vstrFileName As String, ByRef vobjRef As Object)
		XmlLoadFromFile(vstrFileName, vobjRef, True)
	End Sub
	Public Function XmlLoadFromFile(Of T)(ByVal vstrFileName As String) As T
		Return XmlLoadFromFile(Of T)(vstrFileName, True)
	End Function

	Public Sub XmlLoadFromFile(ByVal vstrFilename As String, ByRef robjRef As Object, ByRef err As Exception)
		XmlLoadFromFile(vstrFilename, robjRef, True, err)
	End Sub
	Public Function XmlLoadFromFile(Of T)(ByVal vstrFileName As String, ByRef err As Exception) As T
		Return XmlLoadFromFile(Of T)(vstrFileName, True, err)
	End Function

	Public Sub XmlLoadFromFile(ByVal vstrFileName As String, ByRef robjRef As Object, ByVal vblnNormalization As Boolean)
		Dim err As Exception = Nothing
		XmlLoadFromFile(vstrFileName, robjRef, vblnNormalization, err)
	End Sub
	''' <summary>
	''' Any error is discarded, and a failed load returns Nothing.
	''' </summary>
	Public Function XmlLoadFromFile(Of T)(ByVal vstrFileName As String, ByVal vblnNormalization As Boolean) As T
		Dim err As Exception = Nothing
		Dim rVal As Object = XmlLoadFromFile(Of T)(vstrFileName, vblnNormalization, err)

		Return rVal
	End Function

	Public Sub XmlLoadFromFile(ByVal vstrFileName As String, ByRef vobjRef As Object, ByVal vblnNormalization As Boolean, ByRef err As Exception)
		Dim sr As System.IO.StreamReader = Nothing
		Try
			sr = New System.IO.StreamReader(vstrFileName, System.Text.Encoding.UTF8)
			Dim rVal As String = sr.ReadToEnd
			sr.Close()
			' A file of one character or less is ignored, leaving vobjRef and err as they were.
			' Errors opening or reading the file are not caught here, unlike deserialization
			' errors.
			If rVal.Length > 1 Then
				XmlDeSerializeObj(rVal, vobjRef, vblnNormalization, err)
			End If

		Finally
			If Not sr Is Nothing Then sr.Dispose()
		End Try
	End Sub

	Public Function XmlLoadFromFile(Of T)(ByVal vstrFileName As String, ByVal vblnNormalization As Boolean, ByRef err As Exception) As T
		err = Nothing
		Try
			Using sr As New System.IO.StreamReader(vstrFileName, System.Text.Encoding.UTF8)
				' in vobjRef dell'oggetto Xml viene restituita una stringa
				Dim rVal As String = sr.ReadToEnd
				sr.Close()
				' An empty file falls through and returns Nothing with err still Nothing.
				If Not String.IsNullOrEmpty(rVal) Then
					Return XmlDeSerializeObj(Of T)(rVal, vblnNormalization, err)
				End If
			End Using
		Catch ex As Exception
			err = ex
			Return Nothing
		End Try
	End Function

	'EX SYSNETXML 
	'NB. il rinomino dei metodi è stato eseguito per rinominare "localmente" i metodi (da ex modulo di sistema)
	Public Function XmlValidateObjText(ByVal vobjClass As Object, _
										ByVal vstrXsdText As String) As String
		Return XmlValidateObj(vobjClass, New System.Xml.XmlTextReader(New IO.StringReader(vstrXsdText)))
	End Function
	Public Function XmlValidateObjFile(ByVal vobjClass As Object, _
										ByVal vstrXsdFile As String) As String

		Using xr As New System.Xml.XmlTextReader(New IO.StreamReader(vstrXsdFile))
			Return XmlValidateObj(vobjClass, xr)
		End Using
	End Function
	Public Function XmlValidateDocText(ByVal vobjDoc As System.Xml.XmlDocument, _
										ByVal vstrXsdText As String) As String
		Return XmlValidateDoc(vobjDoc, New System.Xml.XmlTextReader(New System.IO.StringReader(vstrXsdText)))
	End Function
	Public Function XmlValidateDocFile(ByVal vobjDoc As System.Xml.XmlDocument, _
										ByVal vstrXsdFile As String) As String
		Using xr As New System.Xml.XmlTextReader(New IO.StreamReader(vstrXsdFile))
			Return XmlValidateDoc(vobjDoc, xr)
		End Using
	End Function

	Private Function XmlValidateObj(ByVal vobjClass As Object, _
									ByVal blnXsdFile As System.Xml.XmlTextReader _
									) As String
		'-----------------------------------------------------------------------------------
		' Validazione di una classe tramite lo schema XSD
		'-----------------------------------------------------------------------------------
		' @param vobjClass As Object: classe da validare (tramite caricamento attraverso XML)
		' @param blnXsdFile As System.Xml.XmlTextReader: file xsd da leggere
		' @return XmlValidateObj As string: eventuale stringa d'errore dovuto ad un ?errata formattazione?
		'-----------------------------------------------------------------------------------
		Dim vobjDoc As New System.Xml.XmlDocument
		' A failed serialization yields "", which LoadXml rejects with an exception that reaches
		' the caller.
		vobjDoc.LoadXml(XmlSerializeObj(vobjClass))
		XmlValidateObj = XmlValidateDoc(vobjDoc, blnXsdFile)
	End Function
	Private Function XmlValidateDoc(ByVal vobjDoc As System.Xml.XmlDocument _
									, ByVal blnXsdFile As System.Xml.XmlTextReader _
									 ) As String
		'-----------------------------------------------------------------------------------
		' Validazione di un documento XML tramite lo schema XSD
		'-----------------------------------------------------------------------------------
		' @param vobjDoc As System.Xml.XmlDocument: documento xml da validare
		' @param blnXsdFile As System.Xml.XmlTextReader: file xsd da leggere
		' @return XmlValidateDoc As string: eventuale stringa d'errore dovuto ad un ?errata formattazione?
		'-----------------------------------------------------------------------------------
		XmlValidateDoc = ""
		' Without a resolver, includes and imports in the schema are not loaded.
		blnXsdFile.XmlResolver = Nothing
		vobjDoc.Schemas.Add(System.Xml.Schema.XmlSchema.Read(blnXsdFile, Nothing))
		Try
			' With no handler, Validate throws at the first error, so only that message is
			' returned and "" means valid. Errors reading the schema occur before the Try and
			' reach the caller.
			vobjDoc.Validate(Nothing)
		Catch ex As Exception

			' Si è verificato un errore nella convalida di xml.
			' Restituisce nel messaggio di errore.
			XmlValidateDoc = ex.Message
		End Try
	End Function
#End Region

End Module
