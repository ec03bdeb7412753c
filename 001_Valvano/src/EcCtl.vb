Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports System.Data.Common

' Classe EcCtl
' Gestione controlli

''' <summary>
''' Fills ListView columns from a GridCols layout or a tCols array, then fills rows by reading, for
''' each column, the record field with the same name.
''' </summary>
Public Class EcCtl
  ' GESTIONE LISTVIEW
#Region " ListView "

#Region " Creazione Colonne ListView "

    ' VARIABILI
    ' Accessory variables
    Private mclsMsg As EcMsg

    Public Sub New()
      mclsMsg = New EcMsg
    End Sub
    Public Sub New(ByVal vclsMsg As EcMsg)
      mclsMsg = vclsMsg
    End Sub

    ' Aggiunge nuova colonna
    ' IN  - lvwGrid, vstrName, vstrCaption, vlngWidth, vstrType
    Public Sub LVAddCol(ByRef lvwGrid As ListView, _
                        ByVal vstrName As String, _
                        ByVal vstrCaption As String, _
                        ByVal vlngWidth As Integer, _
                        ByVal vstrType As String, _
                        Optional ByVal vstrFormat As String = "")

      Dim i As Integer

      i = lvwGrid.Columns.Count
      ' The first column stays left-aligned even for type "N". Only later numeric columns are
      ' right-aligned.
      lvwGrid.Columns.Add(vstrName, vstrCaption, vlngWidth, _
                          CType(IIf(vstrType = "N" And i > 0, HorizontalAlignment.Right, HorizontalAlignment.Left), HorizontalAlignment), _
                          0)
      ' The Tag holds the type letter followed by the format. LVFmtCol drops the first character
      ' and passes the rest to Format, so "N#,##0.00" formats with "#,##0.00".
      lvwGrid.Columns(i).Tag = vstrType & vstrFormat

      Select Case vstrType
        Case "N"
          ' Aggiunge una colonna invisibile per gestire il sorting dei campi numerici
          ' (Il formato T sta per testo)
          i = i + 1
          ' The hidden companion is named "_" plus the field name and has width 0. LVFmtCol strips
          ' the underscore, so it reads the same field as the visible column.
          lvwGrid.Columns.Add("_" & vstrName, "...", 0)
          ' Fixed-width text, so comparing as text follows numeric order for values from zero up.
          ' For example, 12.5 becomes "00000000000000000012" followed by ".5000000000".
          lvwGrid.Columns(i).Tag = "T" & StrDup(20, "0") & "." & StrDup(10, "0")
        Case "D"
          ' Aggiunge una colonna invisibile per gestire il sorting dei campi data
          ' (Il formato T sta per testo)
          i = i + 1
          lvwGrid.Columns.Add("_" & vstrName, "...", 0)
          ' The year comes first so that text order follows the calendar date.
          lvwGrid.Columns(i).Tag = "Tyyyy-MM-dd HH:mm:ss"
      End Select

    End Sub
    ''' <summary>
    ''' One column of a layout. Visible above 0 shows it with Width; otherwise the width is 0.
    ''' ColType "I" counts toward the widths but never becomes a column. An empty Alias falls back
    ''' to Field.
    ''' </summary>
    Public Structure tCols
      Dim Table As String
      Dim Field As String
      Dim [Alias] As String
      Dim Width As Int16
      Dim Visible As Byte
      Dim Caption As String
      Dim ColType As String
      Dim ColFormat As String
    End Structure
    ' OUT - vintNCols, lvwGrid
    ' IN  - vstrGrid, vconCfg
    Public Property LVWidth As Integer = 0
    Public Function LVSet(ByVal lvwGrid As ListView, _
                    ByVal vstrGrid As String, _
                          ByVal conCfg As System.Data.OleDb.OleDbConnection) As Integer
      Return LVSet(lvwGrid, vstrGrid, CType(conCfg, DbConnection))
    End Function
    ''' <summary>
    ''' Rebuilds the columns from the GridCols rows of vstrGrid, in [Order] sequence. Returns the
    ''' sum of the widths applied, not a column count, and 0 when the layout cannot be read.
    ''' </summary>
    Public Function LVSet(ByVal lvwGrid As ListView, _
                          ByVal vstrGrid As String, _
                          ByVal conCfg As DbConnection) As Integer

      Dim rec As DbDataReader = Nothing
      Dim i As Integer
      Dim intWidth As Integer
      Dim intNCols As Integer = 0
      Dim strCampo As String
      Dim intNVis As Integer = 0
      Dim strError As String = ""

      '-------------------
      ' CARICO LISTVIEW
      '-------------------
      ' impostazioni
      lvwGrid.Items.Clear()
      ' Rows are cleared before the columns, so no item is left holding subitems for columns that
      ' no longer exist.
      lvwGrid.Columns.Clear()

      ' setto costanti
      intNVis = DaoObj.SqlField(conCfg, _
                                   String.Format("SELECT COUNT(*) FROM GridCols " & _
                                                 "WHERE Grid={0} AND Visible > 0", _
                                                 DaoObj.SqlFormatField(vstrGrid, VariantType.String)), _
                                   0S, VariantType.Integer)

      ' Only a zero return counts as opened. Anything else shows the error with the grid name and
      ' leaves the ListView without columns.
      If DaoObj.EcForwardOnly(rec, "SELECT * FROM GridCols " & _
                            "WHERE Grid=" & DaoObj.SqlFormatField(vstrGrid, VariantType.String) & " " & _
                            "ORDER BY [Order]", _
                       conCfg, strError) = eDataErr.daoNormal Then

        Do While rec.Read
          ' larghezza colonna: si adatta se una sola colonna viene mostrata e se e' definita
          ' una larghezza
          If intNVis = 1 AndAlso LVWidth > 0 Then
            ' Every other column gets width 0. For example, LVWidth 300 with one visible column
            ' out of five gives widths 300,0,0,0,0 and returns 300.
            intWidth = CInt(IIf(rec("Visible") > 0, LVWidth, 0))
          Else
            intWidth = CInt(IIf(rec("Visible") > 0, _
                                rec("Width"), _
                                0))
          End If
          ' This is added before the "I" check, so ignored columns still add their width to the
          ' result.
          intNCols = intNCols + intWidth
          ' campo
          strCampo = rec("Field")
          ' Concatenating with "" turns a null Alias into an empty string, so the Field name is
          ' kept.
          If rec("Alias") & "" <> "" Then strCampo = rec("Alias")
          If Not rec("ColType") = "I" Then
            ' aggiungo una colonna alla list-view
            LVAddCol(lvwGrid, strCampo, _
                             rec("Caption"), _
                             intWidth, _
                             rec("ColType"), _
                             rec("ColFormat") & "")
          End If
        Loop
        ' colonne data invisibili (servono per il sorting)
        For i = 0 To lvwGrid.Columns.Count - 1
          ' Only DisplayIndex moves. The Columns index stays the same, so subitem positions still
          ' match the indexes LVFmtCol reads by.
          If Left(lvwGrid.Columns(i).Name, 1) = "_" Then
            ' mette la colonna data all'ultima posizione, in modo da non far saltare le altre
            lvwGrid.Columns(i).DisplayIndex = lvwGrid.Columns.Count - 1
          End If
        Next
        ' se una colonna allora non mostro l'header
        If intNVis = 1 Then
          lvwGrid.HeaderStyle = ColumnHeaderStyle.None
        Else
          lvwGrid.HeaderStyle = ColumnHeaderStyle.Nonclickable
        End If

      Else
        mclsMsg.Message(My.Resources.strEcCtlErr01 & " " & vstrGrid, "x", "")
      End If

      '-------------------
      ' CHIUDO 
      '-------------------  
      DaoObj.EcObjClose(rec)

      LVSet = intNCols

    End Function
    ' OUT - vintNCols, lvwGrid
    ' IN  - vstrGrid, vconCfg
    Public Function LVSet(ByVal lvwGrid As ListView, _
                          ByVal raudtCols() As tCols) As Integer

      Dim strCampo As String
      Dim i As Integer
      Dim intWidth As Integer
      Dim intNCols As Integer = 0
      Dim intNVis As Integer = 0

      '-------------------
      ' CARICO LISTVIEW
      '-------------------
      ' impostazioni
      lvwGrid.Items.Clear()
      lvwGrid.Columns.Clear()

      ' A Nothing array leaves the ListView empty and returns 0. A zero-length array adds no
      ' columns either, because UBound gives -1.
      If Not IsNothing(raudtCols) Then
        ' setto costanti
        For i = 0 To UBound(raudtCols)
          ' Counted in a separate first pass, because the width rule needs the number of visible
          ' columns before any column is added.
          If raudtCols(i).Visible > 0 Then intNVis = intNVis + 1
        Next

        For i = 0 To UBound(raudtCols)
          ' larghezza colonna: si adatta se una sola colonna viene mostrata e se e' definita
          ' una larghezza
          If intNVis = 1 AndAlso LVWidth > 0 Then
            intWidth = CInt(IIf(raudtCols(i).Visible > 0, LVWidth, 0))
          Else
            intWidth = CInt(IIf(raudtCols(i).Visible > 0, _
                                raudtCols(i).Width, _
                                0))
          End If
          intNCols = intNCols + intWidth
          ' campo
          strCampo = raudtCols(i).Field
          If raudtCols(i).Alias <> "" Then strCampo = raudtCols(i).Alias
          If raudtCols(i).ColType <> "I" Then
            ' aggiungo una colonna alla list-view
            LVAddCol(lvwGrid, strCampo, _
                             raudtCols(i).Caption, _
                             intWidth, _
                             raudtCols(i).ColType, _
                             raudtCols(i).ColFormat)
          End If
        Next
        ' colonne data invisibili (servono per il sorting)
        For i = 0 To lvwGrid.Columns.Count - 1
          If Left(lvwGrid.Columns(i).Name, 1) = "_" Then
            ' mette la colonna data all'ultima posizione, in modo da non far saltare le altre
            lvwGrid.Columns(i).DisplayIndex = lvwGrid.Columns.Count - 1
          End If
        Next
        ' se una colonna allora non mostro l'header
        If intNVis = 1 Then
          lvwGrid.HeaderStyle = ColumnHeaderStyle.None
        Else
          lvwGrid.HeaderStyle = ColumnHeaderStyle.Nonclickable
        End If
      End If

      '-------------------
      ' CHIUDO 
      '-------------------  
      LVSet = intNCols

    End Function
#End Region

#Region " Caricamento Righe ListView "

    ' OUT - lvwGrid
    ' IN  - vstrSql, vConDati, vstrIcon, vintSort
    Public Sub LVLoad(ByVal lvwGrid As ListView, _
                      ByVal vstrSql As String, _
                      ByVal vconDati As OleDbConnection, _
                      ByVal vstrIcon As String, _
                      ByVal vstrKeyPrev As String, _
                      Optional ByVal vintKeys As Int16 = 0, _
                      Optional ByVal vstrSep As String = "\")
      LVLoad(lvwGrid, vstrSql, CType(vconDati, DbConnection), vstrIcon, vstrKeyPrev, vintKeys, vstrSep)
    End Sub
    ''' <summary>
    ''' Appends one row per record of vstrSql after the existing rows, without clearing them.
    ''' Sorting is switched off first so rows keep query order as they are added.
    ''' </summary>
    Public Sub LVLoad(ByVal lvwGrid As ListView, _
                      ByVal vstrSql As String, _
                      ByVal vconDati As DbConnection, _
                      ByVal vstrIcon As String, _
                      ByVal vstrKeyPrev As String, _
                      Optional ByVal vintKeys As Int16 = 0, _
                      Optional ByVal vstrSep As String = "\")

      Dim rec As DbDataReader = Nothing

      ' imposto errore
      On Error GoTo LVLoadErr

      '-------------------
      ' CARICO LISTVIEW
      '-------------------
      ' disabilito ordinamento
      lvwGrid.Sorting = Windows.Forms.SortOrder.None

      ' se fornita, apro SQL
      If DaoObj.EcForwardOnly(rec, vstrSql, vconDati, "") = eDataErr.daoNormal Then

        ' rec is typed DbDataReader, so LVAddRow binds to the Object overload. That overload takes
        ' the icon from vstrIcon only.
        Do While rec.Read
          ' carico nuova riga
          LVAddRow(lvwGrid, rec, vstrIcon, vstrKeyPrev, vintKeys, vstrSep)
        Loop

      End If

      DaoObj.EcObjClose(rec)

      Exit Sub

      '-------------------
      ' ERROR-HANDLER
      '-------------------  
LVLoadErr:
      ' When ErrNext returns True the failing statement is skipped; when it returns False, Resume
      ' runs it again. The row count identifies the failing row.
      If mclsMsg.ErrNext(Err, "LVLoad - Row:" & lvwGrid.Items.Count) Then Resume Next

      Resume

    End Sub
    ' OUT - lvwGrid
    ' IN  - datEcCombo
    Public Sub LVLoad(ByVal lvwGrid As ListView, ByRef datEcCombo As DataTable, ByVal vstrIcon As String, ByVal vstrKeyPrev As String, Optional ByVal vintKeys As Int16 = 0, Optional ByVal vstrSep As String = "\")
      ' VARIABILI
      Dim m_row As DataRow

      ' gestione errore
      On Error GoTo LVLoadErr

      ' CARICO LISTVIEW
      ' disabilito ordinamento
      lvwGrid.Sorting = Windows.Forms.SortOrder.None

      ' Each element binds to the DataRow overload, so an ObjIcon column can set the icon.
      For Each m_row In datEcCombo.Rows
        LVAddRow(lvwGrid, m_row, vstrIcon, vstrKeyPrev, vintKeys, vstrSep)
      Next

      Exit Sub

      ' GESTIONE ERRORE
LVLoadErr:
      If mclsMsg.ErrNext(Err, "LVLoad - Row:" & lvwGrid.Items.Count) Then Resume Next

      Resume
    End Sub
    ' OUT - lvwGrid
    ' IN  - recCombo, vstrIco, vstrChiavePrec, vintMaxKeys, vstrSep
    Public Overloads Sub LVAddRow(ByRef lvwGrid As ListView, ByRef recRiga As OleDbDataReader, Optional ByVal vstrIcon As String = "", Optional ByVal vstrKeyPrev As String = "", Optional ByVal vintKeys As Int16 = 0, Optional ByVal vstrSep As String = "\")

      ' VARIABILI
      Dim lviRiga As ListViewItem
      Dim i As Integer
      Dim strIcon As String

      ' imposto errore
      On Error GoTo LVAddRowErr

      '-------------------
      ' AGGIUNGO RIGA
      '-------------------
      lviRiga = lvwGrid.Items.Add("")

      ' aggiungo prima colonna
      lviRiga.Text = LVFmtCol(lvwGrid, recRiga, 0)

      ' Icons are set only when a SmallImageList is attached. A non-empty ObjIcon value in the
      ' record wins; an empty one falls back to vstrIcon.
      If Not lvwGrid.SmallImageList Is Nothing Then
        ' se definita ricarica l'icona relativa al campo
        strIcon = vstrIcon
        ' se definita ricarica l'icona relativa al campo
        If EcBase.IsKey(recRiga, "ObjIcon") Then
          strIcon = recRiga("ObjIcon")
          If strIcon = "" Then strIcon = vstrIcon
        End If

        If strIcon <> "" Then lviRiga.ImageKey = strIcon
      End If

      ' aggiungo eventuali altre colonne
      For i = 1 To lvwGrid.Columns.Count - 1
        ' One subitem per column, hidden "_" columns included, so SubItems stays aligned with
        ' Columns.
        lviRiga.SubItems.Add(LVFmtCol(lvwGrid, recRiga, i))
      Next

      ' unique key
      lviRiga.Name = LVRowKey(lviRiga, vstrKeyPrev, vintKeys, vstrSep)

      Exit Sub

      ' GESTIONE ERRORE
LVAddRowErr:
      ' The subitem count shows how many cells were filled before the failure.
      If mclsMsg.ErrNext(Err, "LVAddRow - " & _
                             "Col:" & lviRiga.SubItems.Count & "; " & _
                             "Row:" & lvwGrid.Items.Count) Then Resume Next

      Resume
    End Sub
    ' OUT - lvwGrid
    ' IN  - recCombo, vstrIco, vstrChiavePrec, vintMaxKeys, vstrSep
    Public Overloads Sub LVAddRow(ByRef lvwGrid As ListView, ByRef recRiga As DataRow, Optional ByVal vstrIcon As String = "", Optional ByVal vstrKeyPrev As String = "", Optional ByVal vintKeys As Int16 = 0, Optional ByVal vstrSep As String = "\")

      ' VARIABILI
      Dim lviRiga As ListViewItem
      Dim i As Integer
      Dim strIcon As String

      ' imposto errore
      On Error GoTo LVAddRowErr

      '-------------------
      ' AGGIUNGO RIGA
      '-------------------
      lviRiga = lvwGrid.Items.Add("")

      ' aggiungo prima colonna
      lviRiga.Text = LVFmtCol(lvwGrid, recRiga, 0)

      ' Same icon rule as the OleDbDataReader overload.
      If Not lvwGrid.SmallImageList Is Nothing Then
        ' se definita ricarica l'icona relativa al campo
        strIcon = vstrIcon
        ' se definita ricarica l'icona relativa al campo
        If EcBase.IsKey(recRiga, "ObjIcon") Then
          strIcon = recRiga("ObjIcon")
          If strIcon = "" Then strIcon = vstrIcon
        End If

        If strIcon <> "" Then lviRiga.ImageKey = strIcon
      End If

      ' aggiungo eventuali altre colonne
      For i = 1 To lvwGrid.Columns.Count - 1
        lviRiga.SubItems.Add(LVFmtCol(lvwGrid, recRiga, i))
      Next

      ' unique key
      lviRiga.Name = LVRowKey(lviRiga, vstrKeyPrev, vintKeys, vstrSep)

      Exit Sub

      ' GESTIONE ERRORE
LVAddRowErr:
      If mclsMsg.ErrNext(Err, "LVAddRow - " & _
                             "Col:" & lviRiga.SubItems.Count & "; " & _
                             "Row:" & lvwGrid.Items.Count) Then Resume Next

      Resume
    End Sub

    ' OUT - lvwGrid
    ' IN  - recCombo, vstrIco, vstrChiavePrec, vintMaxKeys, vstrSep
    Public Overloads Sub LVAddRow(ByRef lvwGrid As ListView, ByRef recRiga As Object, Optional ByVal vstrIcon As String = "", Optional ByVal vstrKeyPrev As String = "", Optional ByVal vintKeys As Int16 = 0, Optional ByVal vstrSep As String = "\")

      ' VARIABILI
      Dim lviRiga As ListViewItem
      Dim i As Integer

      ' gestione errore
      On Error GoTo LVAddRowErr

      '-------------------
      ' AGGIUNGO RIGA
      '-------------------
      lviRiga = lvwGrid.Items.Add("")

      ' aggiungo prima colonna
      lviRiga.Text = LVFmtCol(lvwGrid, recRiga, 0)

      ' Only vstrIcon is used here; the record is not checked for ObjIcon.
      If Not lvwGrid.SmallImageList Is Nothing Then
        ' se definita ricarica l'icona relativa al campo
        If vstrIcon <> "" Then lviRiga.ImageKey = vstrIcon
      End If

      ' aggiungo eventuali altre colonne
      For i = 1 To lvwGrid.Columns.Count - 1
        lviRiga.SubItems.Add(LVFmtCol(lvwGrid, recRiga, i))
      Next

      ' unique key
      lviRiga.Name = LVRowKey(lviRiga, vstrKeyPrev, vintKeys, vstrSep)

      Exit Sub

      ' GESTIONE ERRORE
LVAddRowErr:
      If mclsMsg.ErrNext(Err, "LVAddRow - " & _
                             "Col:" & lviRiga.SubItems.Count & "; " & _
                             "Row:" & lvwGrid.Items.Count) Then Resume Next

      Resume
    End Sub
    ' riempe una cella in base al tipo
    Private Function LVFmtCol(ByRef lvwGrid As ListView, ByRef recRiga As Object, ByVal vintCol As Integer) As String

      ' VARIABILI
      Dim strVal As String
      Dim objVal As Object

      ' imposto errori
      On Error GoTo LVFmtColErr

      ' cerco nome colonna
      strVal = lvwGrid.Columns(vintCol).Name
      ' Hidden sort columns read the field of their visible twin.
      If Left(strVal, 1) = "_" Then strVal = Mid(strVal, 2)

      ' A DbDataReader or DataRow is read by field name. Any other object goes through
      ' EcSystem.GetObjValue with that name.
      If TypeOf recRiga Is DbDataReader Then
        objVal = CType(recRiga, DbDataReader)(strVal)
      ElseIf TypeOf recRiga Is DataRow Then
        objVal = CType(recRiga, DataRow)(strVal)
      Else
        objVal = EcSystem.GetObjValue(recRiga, strVal, Nothing)
      End If

      ' formatto con la stringa formato
      If IsDBNull(objVal) Then
        ' se campo nullo lascio vuoto
        LVFmtCol = " "
      Else
        ' Skips the type letter of the Tag. When nothing follows it, the value is shown through
        ' CStr only.
        strVal = Mid(lvwGrid.Columns(vintCol).Tag.ToString, 2)
        If strVal <> "" Then
          objVal = Format(objVal, strVal)
        End If
        ' Line breaks become spaces so each cell stays on one line.
        LVFmtCol = EcBase.SubstCrLf(CStr(objVal), " ")
      End If

      Exit Function

      ' gestione errore
LVFmtColErr:
      ' Any failure, such as a missing field or a Format error, yields a single space so the row
      ' is still added. A null value also gives a single space, not an empty string.
      LVFmtCol = " "

    End Function
    ' Genera la chiave della riga ListView (riservate ai controlli di obbligo
    ' del campo indicato)
    ' IN  - lviRiga, mstrChiavePrec, lintMaxKeys, vstrSep
    Private Function LVRowKey(ByRef lviRiga As ListViewItem, Optional ByVal vstrKeyPrev As String = "", Optional ByVal vintKeys As Int16 = 0, Optional ByVal vstrSep As String = "\") As String

      ' VARIABILI
      Dim i As Integer
      Dim lintKeys As Integer

      ' The key starts as the prefix plus the first cell text, so prefix "A" and text "10" give
      ' "A10". With vintKeys 0 or 1 nothing more is added.
      LVRowKey = vstrKeyPrev & lviRiga.Text
      ' genera la CHIAVE composta
      lintKeys = 1
      For i = 0 To lviRiga.ListView.Columns.Count - 1
        ' Further parts are joined with vstrSep, skipping "_" columns, until vintKeys parts are
        ' in. ListView accepts the same Name on several items, so uniqueness depends on the key
        ' columns chosen.
        If lintKeys >= vintKeys Then Exit For
        ' se e' colonna data salto la riga
        If Left(lviRiga.ListView.Columns(i + 1).Name, 1) <> "_" Then
          LVRowKey = LVRowKey & vstrSep & _
                     lviRiga.SubItems(i + 1).Text
          ' salvo nuovo numero di chiavi
          lintKeys = lintKeys + 1
        End If
      Next

    End Function

#End Region

#End Region

End Class
