Public Class OverWr
  'Modulo da Aggiornare (ad esempio ALL?)
  Property Modulo As String
  'Versione da Aggiornare
  Property Major As Byte
  'Versione Precedente
  Property MajorOld As Byte
End Class

Public Class Depend

  Property Modulo As String
  'Versione da Aggiornare
  Property Major As Byte
  'Modulo Necessario 
  Property Need As String
  'Versione Necessaria
  Property NeedMajor As Byte
  'Aggiornamento Opzionale
  Property NeedOption As Boolean = False

End Class
Public Class User

  'Modulo
  Property Modulo As String
    Get
      'In Modulo Memorizzati Nei file XX dell'Utente
      'Il Modulo Viene Memorizzato con il numero giusto (42 per esempio)
      'Ma Viene Scaricamato con un Nome Specifico che Corrisponde al Prodotto per
      'Evitare la Duplicazione degli Eseguibili e delle Dll

      Select Case mstrModulo
        ' Only these five stored codes are remapped. The getter returns the product code, so a
        ' stored "61" reads back as "21", while the setter keeps the stored value.
        Case "61" : Return "21" 'Modelge Chk
        Case "62" : Return "04" 'Modelge Redsource
        Case "63" : Return "10" 'Modelge Cartoprint
        Case "64" : Return "11" 'Modelge Info
        Case "65" : Return "35" 'Modelge Iva

        ' Any other code, including the empty default, is returned unchanged.
        Case Else : Return mstrModulo
      End Select
    End Get
    Set(value As String)
      mstrModulo = value
    End Set
  End Property

  Private mstrModulo As String = ""

  'Versione
  Property Major As Byte = 0
  'Filtro in Affitto
  Property Rental As Boolean = False
  'Scadenza Affitto
  Property RentalExpire As DateTime
  'Data di Consegna della Prima Versione
  Property DeliveryDate As DateTime = New DateTime(2001, 9, 9)

  Sub New()
  End Sub
  Sub New(vstrMod As String, vintMaj As Byte)
    ' This assigns through the property, so the raw code is stored and the mapping happens only on
    ' read.
    Modulo = vstrMod
    Major = vintMaj
  End Sub
  Public Overrides Function ToString() As String
    ' For example, Modulo "5", Major 3, delivered 9 Sep 2001, rented, gives "5  v3 01_09_09 R".
    ' The module is padded to three characters.
    Return String.Format("{0,-3}v{1} {2:yy_MM_dd} {3}", Modulo, Major, DeliveryDate, If(Rental, "R", " "))
  End Function

End Class
Public Class UsFile

  Property Modulo As String = ""
  Property Major As Byte = 0
  Property File As String = ""
  Property MustExist As Boolean = True
  Property Descr As String = ""

  Public Overrides Function ToString() As String
    Return String.Format("{0,-3}v{1}_{2}", Modulo, Major, File)
  End Function
End Class
''' <summary>
''' PathMy carries ScriptIgnore, so JavaScriptSerializer leaves the local path out and only Modulo,
''' Major, PathZip and MD5 are serialized.
''' </summary>
Public Class TransferFile
  'Modulo
  Property Modulo As String = ""
  'Versione
  Property Major As Byte = 0
  'Path del File Qui
  <System.Web.Script.Serialization.ScriptIgnore>
  Property PathMy As String = ""
  'Path del File Nel Files.Zip
  Property PathZip As String = ""
  'MD5 del File
  Property MD5 As String = ""

  Sub New()
  End Sub

  Sub New(vstrMod As String, vintMaj As Byte, vstrPathMy As String, vstrPathZip As String, vstrMD5 As String)
    Modulo = vstrMod
    Major = vintMaj
    PathMy = vstrPathMy
    PathZip = vstrPathZip
    MD5 = vstrMD5
  End Sub

  Public Overrides Function ToString() As String
    Return String.Format("{0,-3}v{1}_{2}", Modulo, Major, PathZip)
  End Function
End Class
Public Class FileExt
  'Modulo
  Property Modulo As String = ""
  'Versione
  Property Major As Byte = 0
  'Estensione/ni
  Property Ext As String = ""

  Sub New()
  End Sub

  Sub New(vstrMod As String, vintMaj As Byte, vstrExt As String)
    Modulo = vstrMod
    Major = vintMaj
    Ext = vstrExt
  End Sub

  Public Overrides Function ToString() As String
    Return String.Format("{0,-3}v{1}_{2}", Modulo, Major, Ext)
  End Function
End Class
Public Class ItemComparer
  Implements IEqualityComparer(Of Item)

  Public Overloads Function Equals(vobjItem1 As Item, vobjItem2 As Item) As Boolean Implements IEqualityComparer(Of Item).Equals

    If vobjItem1 Is vobjItem2 Then Return True
    If vobjItem1 Is Nothing OrElse vobjItem2 Is Nothing Then Return False

    ' Only Modulo and Major decide equality.
    Return vobjItem1.Modulo = vobjItem2.Modulo AndAlso
      vobjItem1.Major = vobjItem2.Major

  End Function

  Public Overloads Function GetHashCode(vobjItem As Item) As Integer Implements IEqualityComparer(Of Item).GetHashCode

    If vobjItem Is Nothing Then Return 0
    Dim hProdName = vobjItem.Modulo.GetHashCode()
    Dim hCode = vobjItem.Major.GetHashCode()

    Return hProdName Xor hCode
  End Function
End Class
Public Class UserComparer
  Implements IEqualityComparer(Of User)

  Public Overloads Function Equals(vobjItem1 As User, vobjItem2 As User) As Boolean Implements IEqualityComparer(Of User).Equals

    If vobjItem1 Is vobjItem2 Then Return True
    If vobjItem1 Is Nothing OrElse vobjItem2 Is Nothing Then Return False

    ' This compares the mapped Modulo, so users stored as "61" and "21" with the same Major are
    ' equal.
    Return vobjItem1.Modulo = vobjItem2.Modulo AndAlso
      vobjItem1.Major = vobjItem2.Major

  End Function

  Public Overloads Function GetHashCode(vobjItem As User) As Integer Implements IEqualityComparer(Of User).GetHashCode

    If vobjItem Is Nothing Then Return 0
    ' The hash also uses the mapped code, which keeps it consistent with Equals.
    Dim hProdName = vobjItem.Modulo.GetHashCode()
    Dim hCode = vobjItem.Major.GetHashCode()

    Return hProdName Xor hCode
  End Function
End Class
Public Class TransFileComparer
  Implements IEqualityComparer(Of TransferFile)

  Public Overloads Function Equals(vobjItem1 As TransferFile, vobjItem2 As TransferFile) As Boolean Implements IEqualityComparer(Of TransferFile).Equals
    ' Equality is by the ToString text (Modulo, Major, PathZip), so PathMy and MD5 do not count.
    Return vobjItem1.ToString = vobjItem2.ToString
  End Function

  Public Overloads Function GetHashCode(vobjItem As TransferFile) As Integer Implements IEqualityComparer(Of TransferFile).GetHashCode

    ' Hashing the same text keeps GetHashCode consistent with Equals.
    Return vobjItem.ToString.GetHashCode()
  End Function
End Class
