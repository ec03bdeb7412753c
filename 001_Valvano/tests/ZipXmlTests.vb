Imports Valvano

' Zip archives, XML serialization and schema validation.
Public Class ZipXmlTests
    Implements IDisposable

    Private ReadOnly mstrTmp As String = Path.Combine(Path.GetTempPath, "zip-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly mstrSrc As String = Path.Combine(mstrTmp, "dati")
    Private ReadOnly mstrOut As String = Path.Combine(mstrTmp, "out")

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(mstrSrc, "sub"))
        Directory.CreateDirectory(Path.Combine(mstrSrc, "PHOTOS"))
        Directory.CreateDirectory(mstrOut)
        File.WriteAllText(Path.Combine(mstrSrc, "a.txt"), "alfa")
        File.WriteAllText(Path.Combine(mstrSrc, "sub", "b.txt"), "beta")
        File.WriteAllText(Path.Combine(mstrSrc, "PHOTOS", "c.jpg"), "gamma")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(mstrTmp, True)
    End Sub

    Private Shared Function Entries(ByVal vstrZip As String) As String
        Using objZip = Ionic.Zip.ZipFile.Read(vstrZip)
            Return String.Join(",", objZip.EntryFileNames.OrderBy(Function(n) n))
        End Using
    End Function

    <Fact>
    Public Sub ZipAFolderChecksItAndUnzipsIt()
        Dim strZip As String = Path.Combine(mstrOut, "dati.zip")
        Directory.CreateDirectory(Path.Combine(mstrOut, "Check"))
        Dim strCurDir As String = Environment.CurrentDirectory
        Assert.Equal(0, Zip(mstrSrc, strZip))
        Assert.Equal(strCurDir, Environment.CurrentDirectory)
        Assert.Equal("a.txt,PHOTOS/c.jpg,sub/b.txt", Entries(strZip))
        Assert.False(Directory.Exists(Path.Combine(mstrOut, "Check")))

        Dim strDest As String = Path.Combine(mstrOut, "dest")
        Directory.CreateDirectory(strDest)
        File.WriteAllText(Path.Combine(strDest, "vecchio.txt"), "")
        Assert.Equal(0, Unzip(strZip, strDest))
        Assert.Equal("beta", File.ReadAllText(Path.Combine(strDest, "sub", "b.txt")))
        Assert.False(File.Exists(Path.Combine(strDest, "vecchio.txt")))
    End Sub

    <Fact>
    Public Sub ZipFileAndTheCustomCheck()
        Dim strZip As String = Path.Combine(mstrOut, "b.zip")
        Assert.Equal(0, ZipFile(Path.Combine(mstrSrc, "sub", "b.txt"), strZip))
        Assert.Equal("b.txt", Entries(strZip))

        Dim strSeen As String = Nothing
        Dim strCheck As String = Path.Combine(mstrOut, "verifica")
        CheckZip(strZip, strCheck, Function(p)
                                       strSeen = File.ReadAllText(Path.Combine(p, "b.txt"))
                                       Return Nothing
                                   End Function)
        Assert.Equal("beta", strSeen)
        Assert.False(Directory.Exists(strCheck))
        Dim objErr = Assert.Throws(Of InvalidDataException)(Sub() CheckZip(strZip, strCheck, Function(p) New InvalidDataException("no")))
        Assert.Equal("no", objErr.Message)
        Assert.False(Directory.Exists(strCheck))
        Assert.Equal(-1, ZipFile(Path.Combine(mstrSrc, "sub", "b.txt"), strZip, Function(p) New InvalidDataException("no"), Ionic.Zlib.CompressionLevel.Default))

        Assert.False(Zip(Path.Combine(mstrTmp, "manca"), strZip, False))
        Assert.Throws(Of DirectoryNotFoundException)(Function() Zip(Path.Combine(mstrTmp, "manca"), strZip, True))
        Assert.Equal(-1, Unzip(Path.Combine(mstrTmp, "manca.zip"), mstrOut))
    End Sub

    Public Class Scheda
        Public Property Nome As String
        Public Property Qta As Integer
    End Class

    Private Const XSD As String = "<xs:schema xmlns:xs='http://www.w3.org/2001/XMLSchema'><xs:element name='Scheda'><xs:complexType><xs:sequence>" &
        "<xs:element name='Nome' type='xs:string'/><xs:element name='Qta'><xs:simpleType><xs:restriction base='xs:int'><xs:maxInclusive value='10'/>" &
        "</xs:restriction></xs:simpleType></xs:element></xs:sequence></xs:complexType></xs:element></xs:schema>"

    <Fact>
    Public Sub XmlSavesLoadsAndValidates()
        Dim objScheda As New Scheda With {.Nome = "Caldaia è", .Qta = 3}
        Dim strXml As String = XmlSerializeObj(objScheda, True)
        Assert.StartsWith("<?xml version=""1.0"" encoding=""utf-8""?>", strXml)
        Assert.Contains("<Scheda>", strXml)
        Assert.Contains("<Nome>Caldaia è</Nome>", strXml)

        Dim strFile As String = Path.Combine(mstrOut, "scheda.xml")
        XmlSaveToFile(objScheda, strFile)
        Dim objLetta As Scheda = XmlLoadFromFile(Of Scheda)(strFile)
        Assert.Equal("Caldaia è", objLetta.Nome)
        Assert.Equal(3, objLetta.Qta)

        Assert.Equal("", XmlValidateObjText(objScheda, XSD))
        File.WriteAllText(Path.Combine(mstrOut, "s.xsd"), XSD)
        objScheda.Qta = 11
        Assert.Contains("Qta", XmlValidateObjFile(objScheda, Path.Combine(mstrOut, "s.xsd")))
        Dim objDoc As New Xml.XmlDocument
        objDoc.LoadXml("<Scheda><Nome>x</Nome></Scheda>")
        Assert.NotEqual("", XmlValidateDocText(objDoc, XSD))

        Dim objErr As Exception = Nothing
        Assert.Null(XmlLoadFromFile(Of Scheda)(Path.Combine(mstrOut, "manca.xml"), objErr))
        Assert.IsType(Of FileNotFoundException)(objErr)
        Assert.Equal("", XmlSerializeObj(Nothing, False, objErr))
        Assert.NotNull(objErr)
    End Sub
End Class
