Imports System.Collections.Generic
Imports System.Globalization
Imports System.Linq
Imports System.Reflection
Imports System.Runtime.CompilerServices


Public Module modCompares

    ''' <summary>
    ''' Classe comparer che ordina le stringhe in modo naturale
    ''' </summary>
    ''' <remarks>
    ''' Il Comparer di riferimento per la gestione delle liste che contengono 
    ''' stringhe senza che vi siano parti numeriche.
    ''' Utilizzato nell’ordinamento di ogni colonna delle liste unica colonna
    ''' o multicolonne
    ''' </remarks>
    Public Class StringNaturalComparer
        Implements IComparer(Of String)

        ''' <summary>
        ''' Culture
        ''' </summary>
        ''' <remarks>
        ''' Per ora Default Culture settata a CurrentCulture e Compare options
        ''' a IgnoreCase
        ''' </remarks>
        Public Property Culture() As CultureInfo = CultureInfo.CurrentCulture

        ''' <summary>
        ''' Compare Options
        ''' </summary>
        ''' <remarks>
        ''' Per ora Default Culture settata a CurrentCulture e Compare options
        ''' a IgnoreCase
        ''' </remarks>
        Public Property Options() As CompareOptions = CompareOptions.IgnoreCase

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Both values replace the defaults of current culture and case-insensitive comparison.
        ''' </summary>
        Public Sub New(ByVal objCulture As CultureInfo, ByVal enuOptions As CompareOptions)
            Me.Culture = objCulture
            Me.Options = enuOptions
        End Sub

        ''' <summary>
        ''' Implementazione del Compare che ordina in ordine naturale anche
        ''' stringhe contenenti parti numeriche oltre a quelle alfabetiche
        ''' </summary>
        ''' <param name="strX"></param>
        ''' <param name="strY"></param>
        ''' <returns></returns>
        ''' <remarks>
        ''' Utilizza l'implementazione proposta sul link 
        ''' http://stackoverflow.com/a/8092107
        ''' </remarks>
        Public Function Compare(ByVal strX As String, ByVal strY As String) As Integer Implements System.Collections.Generic.IComparer(Of String).Compare

            ' Both strings must be non-Nothing because their Length is read without a check.
            ' Two empty strings give 0, and an empty string sorts before any non-empty one.
            Dim objCompareInfo As CompareInfo = Culture.CompareInfo

            Dim intX, intY, intNR, intNRLevel, intV As Integer

            intX = 0
            intY = 0
            intNR = 0
            intNRLevel = 0

            Do While ((intX < strX.Length) AndAlso (intY < strY.Length))

                Dim blnIsDigitX As Boolean = Char.IsDigit(strX(intX))

                Dim blnIsDigitY As Boolean = Char.IsDigit(strY(intY))

                ' If only one of them is a digit, do the Culture compare

                If (blnIsDigitX <> blnIsDigitY) Then

                    ' From the first position where only one side has a digit, the rest of
                    ' both strings is compared by culture, and that result is final.
                    Return objCompareInfo.Compare(strX, intX, strY, intY, Options)

                End If

                If ((Not blnIsDigitX) AndAlso (Not blnIsDigitY)) Then

                    ' Find subsequent non digit chars in strX and strY

                    Dim intX0 As Integer = (intX + 1)

                    Dim intY0 As Integer = (intY + 1)

                    Do While ((intX0 < strX.Length) AndAlso Not Char.IsDigit(strX(intX0)))

                        intX0 = (intX0 + 1)

                    Loop

                    Do While ((intY0 < strY.Length) AndAlso Not Char.IsDigit(strY(intY0)))

                        intY0 = (intY0 + 1)

                    Loop

                    intV = objCompareInfo.Compare(strX, intX, _
                                    (intX0 - intX), strY, intY, _
                                    (intY0 - intY), Options)

                    If (intV <> 0) Then

                        Dim strNrCharX As String = strX.Substring(intX, (intX0 - intX))

                        Dim strNrCharY As String = strY.Substring(intY, (intY0 - intY))

                        ' If appending different digits cannot change the order, the text runs
                        ' differ on their own and the rest decides now. Otherwise a later
                        ' digit difference would outweigh this one, so it is only kept as a
                        ' tie-breaker.
                        Dim blnIsEqual As Boolean = (objCompareInfo.Compare(String.Concat(strNrCharX, "1"), _
                                        String.Concat(strNrCharY, "2"), Options) = objCompareInfo.Compare(String.Concat(strNrCharX, "2"), _
                                        String.Concat(strNrCharY, "1"), Options))

                        If blnIsEqual Then

                            Return objCompareInfo.Compare(strX, intX, strY, _
                                        intY, Options)

                        End If

                        ' Only the first such weak text difference is kept. A later difference
                        ' in digit script (level 2) may still replace it.
                        If (intNRLevel < 1) Then

                            intNR = intV

                            intNRLevel = 1

                        End If

                    End If

                    intX = intX0

                    intY = intY0

                Else

                    ' Both are digits: compare their numeric values

                    Dim cX As Char = ChrW((AscW(strX(intX)) - CInt(Char.GetNumericValue(strX(intX)))))

                    ' cX and cY are the zero digit of each digit's script, found as the
                    ' character code minus its numeric value. For example, '7' (55) minus 7
                    ' gives '0' (48).
                    Dim cY As Char = ChrW((AscW(strY(intY)) - CInt(Char.GetNumericValue(strY(intY)))))

                    Dim intX2 As Integer = intX

                    Dim intY2 As Integer = intY

                    ' Leading zeros of the same script are skipped, so "007" and "7" compare
                    ' by numeric value.
                    Do While ((intX2 < strX.Length) _
                                AndAlso (strX(intX2) = cX))

                        intX2 = (intX2 + 1)

                    Loop

                    Do While ((intY2 < strY.Length) _
                                AndAlso (strY(intY2) = cY))

                        intY2 = (intY2 + 1)

                    Loop

                    Dim intNrDiff As Integer = 0

                    ' Digits are compared in step and the first differing one is remembered,
                    ' but a number with more digits wins first. For example, 12 against 9
                    ' records -1 at 1 against 9, yet 12 still has a digit, so 1 is returned.
                    Do

                        blnIsDigitX = ((intX2 < strX.Length) _
                                    AndAlso Char.IsDigit(strX(intX2)))

                        blnIsDigitY = ((intY2 < strY.Length) _
                                    AndAlso Char.IsDigit(strY(intY2)))

                        Dim intNumericalValueX As Integer = If(blnIsDigitX, _
                                CInt(Char.GetNumericValue(strX(intX2))), 0)

                        Dim intNumericalValueY As Integer = If(blnIsDigitY, _
                                CInt(Char.GetNumericValue(strY(intY2))), 0)

                        ' A digit from a different script than the run's zero ends the number
                        ' here.
                        If (blnIsDigitX AndAlso (ChrW((AscW(strX(intX2)) - intNumericalValueX)) <> cX)) Then

                            blnIsDigitX = False

                        End If

                        If (blnIsDigitY AndAlso (ChrW((AscW(strY(intY2)) - intNumericalValueY)) <> cY)) Then

                            blnIsDigitY = False

                        End If

                        If blnIsDigitX Then

                            If blnIsDigitY Then

                                If ((intNumericalValueX <> intNumericalValueY) _
                                            AndAlso (intNrDiff = 0)) Then

                                    intNrDiff = If((intNumericalValueX < intNumericalValueY), (-1), 1)

                                End If

                                intX2 = (intX2 + 1)

                                intY2 = (intY2 + 1)

                            End If

                        End If
                    Loop While (blnIsDigitX AndAlso blnIsDigitY)

                    If (blnIsDigitX <> blnIsDigitY) Then

                        Return If(blnIsDigitX, 1, (-1))

                    End If

                    If (intNrDiff <> 0) Then

                        Return intNrDiff

                    End If

                    ' Run lengths include the skipped zeros. For example, "007" against "7"
                    ' gives 3 against 1 and returns -1, so the padded form sorts first.
                    Dim intLe As Integer = (intX2 - intX)

                    Dim intRe As Integer = (intY2 - intY)

                    ' In case subsequent chars (with same values) have different length, 
                    ' longest is considered smaller
                    If (intLe <> intRe) Then

                        Return If((intLe > intRe), (-1), 1)

                    End If

                    ' Same value and length but different digit scripts: the culture order of
                    ' the runs' first characters becomes the tie-breaker. It overrides a text
                    ' tie-breaker, and only the first one of this kind is kept.
                    If ((cX <> cY) _
                                AndAlso (intNRLevel < 2)) Then

                        intNR = objCompareInfo.Compare(strX, intX, 1, _
                                        strY, intY, 1, Options)

                        intNRLevel = 2

                    End If

                    intX = intX2

                    intY = intY2

                End If
            Loop

            ' After processing, in case one string is longer than the other
            ' return 1 or -1 else if a different char was found return that intNR compare result
            ' else (identical strings) return 0
            If ((intX < strX.Length) OrElse (intY < strY.Length)) Then

                Return If((intX < strX.Length), 1, (-1))

            ElseIf (intNR <> 0) Then

                Return intNR

            Else

                Return 0

            End If

        End Function

    End Class

End Module
