Imports Valvano

Public Class EcBaseTests

    <Fact>
    Public Sub ExprEvalAndInterpolaGiveTheirValues()
        Dim dblVal As Double
        Assert.Equal(0, ExprEval("2*-3", dblVal))
        Assert.Equal(-6.0, dblVal)
        Assert.Equal(15.0, Interpola(2.5, 2, 3, 10, 20))
    End Sub
End Class
