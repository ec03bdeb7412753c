Imports System.Reflection
Imports Valvano

''' <summary>
''' Every public form and user control of Valvano is created and shown once, with the layout its
''' .resx gives, and every resource string that is formatted has the placeholders its callers pass.
''' </summary>
Public Class FormsTests

    <Fact>
    Public Sub EveryPublicFormAndUserControlOpens()
        Dim lstFailed As New List(Of String)
        Dim intShown As Integer = 0
        For Each objType As Type In GetType(EcBase).Assembly.GetExportedTypes()
            If objType.IsAbstract OrElse objType.IsGenericTypeDefinition Then Continue For
            If Not GetType(Form).IsAssignableFrom(objType) AndAlso Not GetType(UserControl).IsAssignableFrom(objType) Then Continue For
            Dim objCtor As ConstructorInfo = objType.GetConstructors().OrderBy(Function(c) c.GetParameters().Length).FirstOrDefault()
            If objCtor Is Nothing Then Continue For
            Try
                Dim objCtl As Control = objCtor.Invoke(objCtor.GetParameters().Select(Function(p) If(p.ParameterType.IsValueType, Activator.CreateInstance(p.ParameterType), Nothing)).ToArray())
                Dim frmHost As Form = TryCast(objCtl, Form)
                If frmHost Is Nothing Then
                    frmHost = New Form
                    frmHost.Controls.Add(objCtl)
                End If
                frmHost.Show()
                Application.DoEvents()
                frmHost.Close()
                frmHost.Dispose()
                intShown += 1
            Catch ex As Exception
                lstFailed.Add(objType.Name & ": " & If(ex.InnerException, ex).ToString())
            End Try
        Next
        Assert.Empty(lstFailed)
        Assert.Equal(22, intShown)
    End Sub

    <Fact>
    Public Sub FormattedStringsHaveTheirPlaceholders()
        ' Name and number of arguments each caller passes to String.Format / ECStringFormat.
        Dim dicArgs As New Dictionary(Of String, Integer) From {
            {"strBindListErr02", 2}, {"strDataErr01", 1}, {"strDataErr03", 3}, {"strEcBaseErr01", 3},
            {"strEcRtfErr01", 4}, {"strPagPageOf", 2}, {"strShadowErr01", 3}, {"strShadowLat", 1},
            {"strDataErr04", 2}, {"strEcMsg02", 1}, {"strEcRtfErr03", 1}, {"strEcRtfErr04", 2},
            {"strJWPlayerError12", 1}, {"strShadowTip02", 1}, {"strShadowTip03", 2}}
        Dim objRes As New Resources.ResourceManager("Valvano.Resources", GetType(EcBase).Assembly)
        For Each objPair In dicArgs
            Dim strText As String = objRes.GetString(objPair.Key)
            Dim astrArgs As String() = Enumerable.Range(0, objPair.Value).Select(Function(i) "<" & i & ">").ToArray()
            Dim strOut As String = ECStringFormat(strText, astrArgs)
            For Each strArg In astrArgs
                Assert.Contains(strArg, strOut)
            Next
        Next
    End Sub
End Class
