Imports Valvano

Public Class EcBaseTests

    <Fact>
    Public Sub ExprEvalAndInterpolaGiveTheirValues()
        Dim dblVal As Double
        Assert.Equal(0, ExprEval("2*-3", dblVal))
        Assert.Equal(-6.0, dblVal)
        Assert.Equal(15.0, Interpola(2.5, 2, 3, 10, 20))
    End Sub

    <Fact>
    Public Sub ExprEvalFollowsPrecedenceBracketsAndSigns()
        Dim dblVal As Double
        For Each objCase In {Tuple.Create("(1+2)*3^2", 27.0), Tuple.Create("2^3^2", 64.0), Tuple.Create("7/2-1", 2.5),
                             Tuple.Create("-2^2", 4.0), Tuple.Create(" 1,5 + .5 ", 2.0), Tuple.Create("", 0.0)}
            Assert.Equal(0, ExprEval(objCase.Item1, dblVal))
            Assert.Equal(objCase.Item2, dblVal)
        Next
    End Sub

    <Fact>
    Public Sub ExprEvalShowsEachErrorAndGivesItsPosition()
        Dim aobjCases() = {Tuple.Create("2(3)", 2, "Operatore atteso: dopo un numero o una parentesi chiusa non può seguire un numero o una parentesi aperta."),
                           Tuple.Create("2*)", 3, "Operando atteso: manca un numero dopo un operatore o prima di una parentesi chiusa."),
                           Tuple.Create("2)", 2, "Parentesi chiusa senza la corrispondente parentesi aperta."),
                           Tuple.Create("1.2.3", 4, "Più separatori decimali nello stesso numero."),
                           Tuple.Create("3.", 2, "Numero terminato dal separatore decimale."),
                           Tuple.Create("2+a", 3, "Carattere non valido nell'espressione."),
                           Tuple.Create("(2", 3, "Parentesi aperta non chiusa."),
                           Tuple.Create("2+", 3, "Operando atteso: manca un numero dopo un operatore o prima di una parentesi chiusa.")}
        Using ui As New UiDriver
            For Each objCase In aobjCases
                ui.AnswerMsgBox(DialogResult.OK)
                Dim dblVal As Double = 9
                Assert.Equal(objCase.Item2, ExprEval(objCase.Item1, dblVal))
                Assert.Equal(9.0, dblVal)
            Next
            Assert.Equal(aobjCases.Select(Function(c) c.Item3), ui.Texts.Select(Function(t) t.Substring(t.IndexOf("|"c) + 1)))
            ' A negative value on entry checks silently.
            ui.AnswerMsgBox(DialogResult.OK)
            Dim dblSilent As Double = -1
            Assert.Equal(3, ExprEval("2+a", dblSilent))
            Assert.False(ui.Done)
        End Using
    End Sub

    <Fact>
    Public Sub InterpolaXYIsBilinear()
        Dim adblFunz(,) As Double = {{0, 0, 10}, {0, 0, 10}, {10, 20, 30}}
        Assert.Equal(15.0, InterpolaXY(5, 5, adblFunz))
        Assert.Equal(25.0, InterpolaXY(10, 5, adblFunz))
        Assert.Equal(15.0, Interpola(7, 3, 3, 10, 20))
    End Sub

    <Fact>
    Public Sub StringHelpers()
        Assert.Equal("a" & vbTab & "b1" & vbCrLf & "\n", ECStringFormat("a\tb{0}\n\\n", 1))
        Assert.Equal("a e b", SubstParam("? e ?", "", "a", "b"))
        Assert.Equal("ab ?", SubstParam("? ?", "", "a?", "b"))
        Assert.Equal("x=1 #", SubstParam("x=# #", "#", "1"))
        Assert.Equal(1.5, Val_("1,5"))
        Dim objColl As New Collection
        objColl.Add(1, "uno")
        Assert.True(IsKey(objColl, "uno"))
        Assert.False(IsKey(objColl, "due"))
    End Sub

    <Fact>
    Public Sub DatesAreCheckedSplitAndCounted()
        Dim intD As Short = 31, intM As Short = 4, intY As Short = 25, intMax As Short = 2029
        CheckDate(intD, intM, intY, intMax)
        Assert.Equal({30S, 4S, 2025S}, {intD, intM, intY})
        intY = 29
        CheckDate(intD, intM, intY, intMax)
        Assert.Equal(2029S, intY)
        intD = 0 : intM = 13 : intY = 45
        CheckDate(intD, intM, intY)
        Assert.Equal({1S, 12S, 1945S}, {intD, intM, intY})

        Dim d, m, y As Integer
        SplitDate("15-3-2024", d, m, y)
        Assert.Equal({15, 3, 2024}, {d, m, y})
        SplitDate("03/15/24", d, m, y, "mdy")
        Assert.Equal({15, 3, 24}, {d, m, y})

        Dim dtmLast As Date
        Assert.Equal(28, DaysOfMonth(2, dtmLast, 2023))
        Assert.Equal(New Date(2023, 2, 28), dtmLast)
        Assert.Equal(29, DaysOfMonth(2, dtmLast))
        Assert.Equal(31, DaysOfMonth(12, dtmLast, 2024))
    End Sub

    <Fact>
    Public Sub QuickSortSortsTheRangeBothWays()
        Dim aobjVal() As Object = {5, 3, 9, 1, 7, 0}
        QuickSort(aobjVal, 0, 4)
        Assert.Equal(New Object() {1, 3, 5, 7, 9, 0}, aobjVal)
        QuickSort(aobjVal, 0, 5, , False)
        Assert.Equal(New Object() {9, 7, 5, 3, 1, 0}, aobjVal)
    End Sub
End Class
