Imports Valvano

''' <summary>
''' The catalogue archive (EcDitte) through the EcArch20 stand-in, whose functions all answer
''' that no archive is available (arcERROR), and arcGet, plain code over the caption/data arrays.
''' </summary>
Public Class ArchiveTests

    <Fact>
    Public Sub CataloguesAnswerNoArchiveThroughTheirOwnCode()
        Dim objCap As Object = Nothing, objDat As Object = Nothing, objCapI As Object = Nothing, objDatI As Object = Nothing
        Dim boxes = LicenceKit.Boxes(
            Sub()
                Assert.False(arcOpenSingle(eArcDB.arcColl))
                Assert.False(arcCloseSingle(eArcDB.arcColl))
                arcShow(Nothing, eArcDB.arcColl, False)
                Assert.Equal(eArcRet.arcERROR, arcRecKey(eArcDB.arcColl, 0, True, 0, 25, objCap, objDat))
                Assert.Equal(eArcRet.arcERROR, arcRecAny(eArcDB.arcColl, 0, False, "@0.0@>1", "", objCap, objDat))
                ' No record can be read, so no array is made.
                Assert.Null(arcLoad(eArcDB.arcColl, 0, True, "", "", 0, 1))
                Assert.Equal(eArcRet.arcERROR, arcSel(Nothing, 0, eArcDB.arcColl, True, 0, objCap, objDat, objCapI, objDatI, "x"))
                Assert.Equal(eArcRet.arcERROR, arcFormPrint(Nothing, True, eArcDB.arcColl, eArcDB.arcTubi))
                Assert.Equal(eArcRet.arcERROR, arcFormPrint(Nothing, False, New Integer() {eArcDB.arcColl}))
            End Sub)
        ' Nothing is written into the VARIANT arguments.
        Assert.Null(objCap) : Assert.Null(objDat) : Assert.Null(objDatI)
        Assert.Equal({"Errore in Apertura Archivio Valvano 1", "Errore in Chiusura Archivio Valvano 1",
                      "Errore in Apertura Archivio 1"}, boxes)
    End Sub

    <Fact>
    Public Sub ArcGetTakesTheFirstMatchingFieldAndTrimsStrings()
        Dim aintFields As Object = New Object() {5, 2, 5}
        Dim avntData As Object = New Object() {" ab" & Chr(0) & "zz ", 7.5, "second"}
        Dim objGot As Object = Nothing
        Dim boxes = LicenceKit.Boxes(
            Sub()
                Assert.Equal("ab", arcGet(avntData, aintFields, 5))
                Assert.Equal(7.5, arcGet(avntData, aintFields, 2))
                objGot = arcGet(avntData, aintFields, 9)
            End Sub)
        ' An unknown field gives "" and says so.
        Assert.Equal("", objGot)
        Assert.Equal({"Campo non trovato in archivio Ditte: 9"}, boxes)
    End Sub
End Class
