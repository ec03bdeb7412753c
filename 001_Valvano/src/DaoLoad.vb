' Collects named column values for one table and turns them into an INSERT or UPDATE statement.
' SqlLoad and SqlChange store each value in a collection keyed by column name. When Command is a
' native SQL CE command, they also add a typed "@name" parameter to it. The formatters then write
' the parameter name for columns that have one, and a literal from DaoObj.SqlFormatField for the
' rest. SqlLoadClear resets the state between statements.
Imports System.Data.SqlServerCe
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Common

' Classe DaoLoad
' Caricamento oggetti dati

Public Class DaoLoad
  ' MEMBRI
  ' Dichiarazioni tipi
  Private Structure tField
    Dim Name As String
    Dim Value As Object
    Dim [Type] As VariantType
    ''' <summary>
    ''' Nothing when no parameter was made, which makes the formatters write Value as a literal
    ''' instead.
    ''' </summary>
    Dim Param As DbParameter
  End Structure
  ' Accessory variables
  Private mcolSql As New Collection
  Private mclsMsg As EcMsg

  Public Sub New()
    mclsMsg = New EcMsg
  End Sub
  Public Sub New(ByVal vclsMsg As EcMsg)
    mclsMsg = vclsMsg
  End Sub

  ' Proprietà pubbliche
  Public Property Command() As DbCommand = Nothing
  Public Property SqlFormatType() As eDaoLoadSqlFormatType = eDaoLoadSqlFormatType.eInsert
  Public Property TableName() As String = ""
  ' Setta la Where per Sql update
  Public Property SqlUpdateWhere() As String = ""

  ' Aggiunge nuovo elemento
  Public Sub SqlChange(ByVal vstrCampo As String, ByVal vvntVal As Object, ByVal vintTipo As VariantType)
    Dim udtField As tField

    ' setto field
    udtField.Name = vstrCampo
    udtField.Value = vvntVal
    udtField.Type = vintTipo

    ' rimuovo parameter e ricreo (non posso modificare il valore del parametro dopo
    ' averlo aggiunto alla collection)
    Call RemoveParam(udtField.Name)
    udtField.Param = Nothing
    udtField.Param = AddParam(udtField)

    ' Ignores the error raised when the name is not yet stored, so SqlChange also works as a first
    ' add.
    On Error Resume Next
    mcolSql.Remove(vstrCampo)
    On Error GoTo 0
    mcolSql.Add(udtField, vstrCampo)

  End Sub
  ' Aggiunge nuovo elemento
  Public Function SqlLoad(ByVal vstrCampo As String, ByVal vvntVal As Object, Optional ByVal vintTipo As VariantType = VariantType.Empty) As Integer
    Dim udtField As tField

    ' setto field
    udtField.Name = vstrCampo
    udtField.Value = vvntVal
    udtField.Type = vintTipo
    udtField.Param = Nothing
    ' aggiungo parametro
    udtField.Param = AddParam(udtField)
    ' aggiungo elemento alla collection
    mcolSql.Add(udtField, vstrCampo)

    ' Returns the number of stored fields, counting this one.
    SqlLoad = mcolSql.Count

  End Function
  ' Pulisce la collection
  Public Sub SqlLoadClear()
    mcolSql.Clear()

    ' The parameters and the TableName and SqlUpdateWhere properties are reset only when a Command
    ' is set; otherwise they keep their values.
    If Command IsNot Nothing Then
      ' pulisco anche la collection parameters del command
      Command.Parameters.Clear()

      ' rimetto proprietà ai valori default
      TableName = ""
      SqlUpdateWhere = ""
    End If
  End Sub
  Public Function SqlFormatInsert(ByVal vsTableName As String) As String
    Dim strCampi As String = ""
    Dim strValori As String = ""
    Dim udtField As tField

    ' imposto errore
    On Error GoTo SqlFormatInsertErr

    For Each udtField In mcolSql
      strCampi = strCampi & "," & vbCrLf & "[" & udtField.Name & "]"
      If Not Command Is Nothing AndAlso Not udtField.Param Is Nothing Then
        strValori = strValori & "," & vbCrLf & udtField.Param.ParameterName
      Else
        strValori = strValori & "," & vbCrLf & _
                    DaoObj.SqlFormatField(udtField.Value, udtField.Type)
      End If
    Next udtField
    ' Mid from position 4 drops the leading comma and CR LF pair: for fields A and B,
    ' ",CRLF[A],CRLF[B]" becomes "[A],CRLF[B]". Columns and values follow insertion order.
    SqlFormatInsert = "INSERT INTO " & vsTableName & _
                      " (" & Mid(strCampi, 4) & ") " & _
                      "VALUES (" & Mid(strValori, 4) & ")"

    Exit Function

SqlFormatInsertErr:
    ' Error 13 is a type mismatch; it is reported with the field name and the function returns an
    ' empty string. Other errors go to ErrNext, which chooses between skipping the failing line
    ' and retrying it.
    If Err.Number = 13 Then
      mclsMsg.Message("SqlFormatInsert: Wrong type, field " & udtField.Name, "x", "")
    Else
      If mclsMsg.ErrNext(Err, "SqlFormatInsert") Then Resume Next
      Resume
    End If

    SqlFormatInsert = ""

  End Function
  Public Function SqlFormatUpdate(ByVal vsTableName As String) As String
    Dim strCampi As String = ""
    Dim udtField As tField

    ' imposto errore
    On Error GoTo SqlFormatUpdateErr
    For Each udtField In mcolSql
      If Not Command Is Nothing AndAlso Not udtField.Param Is Nothing Then
        strCampi = strCampi & "," & vbCrLf & "[" & udtField.Name & "]=" & udtField.Param.ParameterName
      Else
        strCampi = strCampi & "," & vbCrLf & "[" & udtField.Name & "]=" & _
                   DaoObj.SqlFormatField(udtField.Value, udtField.Type)
      End If
    Next udtField
    SqlFormatUpdate = "UPDATE " & vsTableName & _
                     " SET" & Mid(strCampi, 4)

    Exit Function

SqlFormatUpdateErr:
    If Err.Number = 13 Then
      mclsMsg.Message("SqlFormatUpdate: Wrong type, field " & udtField.Name, "x", "")
    Else
      If mclsMsg.ErrNext(Err, "SqlFormatUpdate") Then Resume Next
      Resume
    End If
    SqlFormatUpdate = ""

  End Function
  Public Function SqlFormat() As String

    If SqlFormatType = 0 _
     Then
      Return SqlFormatInsert(TableName)
    ElseIf SqlFormatType = eDaoLoadSqlFormatType.eUpdate Then
      ' SqlUpdateWhere is appended with no separator, so it must start with its own space and
      ' WHERE keyword.
      Return SqlFormatUpdate(TableName) & SqlUpdateWhere
    Else
      ' Any other format type yields an empty string.
      Return ""
    End If

  End Function
  ' vstrName -> nome source
  Private Sub RemoveParam(ByVal vstrNomeCampo As String)
    Dim udtField As tField

    If Not Command Is Nothing Then
      For Each udtField In mcolSql
        ' Removes only the parameter object held by the entry of that name; the collection entry
        ' itself is left for the caller to replace.
        If udtField.Name = vstrNomeCampo AndAlso udtField.Param IsNot Nothing Then
          Command.Parameters.Remove(udtField.Param)
        End If
      Next udtField
    End If

  End Sub
  ' IN - vudtField
  ' OU - vudtField
  Private Function AddParam(ByVal vudtField As tField) As DbParameter
    Dim pclsNewParam As DbParameter = Nothing

    ' aggiungo parametro
    If Not Command Is Nothing Then
      ' Only SQL CE commands get parameters; for any other provider Nothing is returned and the
      ' value is written as a literal.
      If DaoObj.IsSqlCeNativeCommand(Command) Then
        ' SQL CE i tipi decimal non sempre funzionano
        pclsNewParam = AddSqlCeParam(vudtField)
      End If
    End If

    Return pclsNewParam

  End Function
  Private Function AddSqlCeParam(ByVal vudtField As tField) As DbParameter
    Dim uName As String
    Dim uType As SqlDbType
    Dim uParam As SqlCeParameter = Nothing

    ' nome parametro
    uName = "@" & vudtField.Name

    ' set type
    uType = SqlDbType.Variant
    ' Types without a case, including the Empty default of SqlLoad, leave Variant, so no parameter
    ' is created and Nothing is returned.
    Select Case vudtField.Type
      Case VariantType.Boolean : uType = SqlDbType.Bit
      Case VariantType.Byte : uType = SqlDbType.TinyInt
      Case VariantType.Short : uType = SqlDbType.SmallInt
      Case VariantType.Integer : uType = SqlDbType.Int
      Case VariantType.Long : uType = SqlDbType.BigInt
      Case VariantType.Single : uType = SqlDbType.Real
      Case VariantType.Double : uType = SqlDbType.Float
      Case VariantType.Decimal : uType = SqlDbType.[Decimal]
      Case VariantType.Currency : uType = SqlDbType.Money
      Case VariantType.[String], VariantType.[Char]
        ' Strings longer than 4000 characters, e.g. 5000, become NText, because NVarChar holds at
        ' most 4000.
        If Not vudtField.Value Is Nothing AndAlso
           CStr(vudtField.Value).Length > 4000 Then
          ' NVarChar non gestisce campi oltre 4000 caratteri
          uType = SqlDbType.NText
        Else
          uType = SqlDbType.NVarChar
        End If
      Case VariantType.Date : uType = SqlDbType.DateTime
    End Select

    ' creo parametro
    If uType <> SqlDbType.Variant Then
      ' The cast holds because AddParam calls this only for SQL CE commands; Add also attaches the
      ' new parameter to Command.
      uParam = CType(Command.Parameters, SqlCeParameterCollection).Add(uName, uType)
      ' A Nothing value is replaced by "", 1 January 1900 or 0 depending on the type; a DBNull
      ' value is passed through unchanged.
      If vudtField.Value Is Nothing Then
        If vudtField.Type = VariantType.[Char] _
            Or vudtField.Type = VariantType.[String] Then
          uParam.Value = ""
        ElseIf vudtField.Type = VariantType.Date Then
          uParam.Value = New Date(1900, 1, 1)
        Else
          uParam.Value = 0
        End If
      Else
        uParam.Value = vudtField.Value
      End If
    End If

    Return uParam

  End Function

End Class
