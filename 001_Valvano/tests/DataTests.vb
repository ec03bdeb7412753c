Imports System.Data.Common
Imports System.Data.SQLite
Imports System.Data.SqlServerCe
Imports System.Globalization
Imports System.Threading
Imports Valvano
Imports Valvano.DaoObj

''' <summary>
''' Data layer on temporary SQLite files: SQLite itself, and the SQL Server Compact,
''' OLE DB, DAO and EcSql.exe stand-ins, each reached through DaoObj, DaoLoad and EcCtl.
''' </summary>
Public Class DataTests
    Implements IDisposable

    Private ReadOnly mstrDir As String = Path.Combine(Path.GetTempPath(), "DataTests" & Guid.NewGuid().ToString("N"))
    Private ReadOnly mcolCnn As New List(Of DbConnection)

    ' Valvano's own message texts (its My.Resources is Friend).
    Private Shared Function ResText(vstrName As String) As String
        Return New Resources.ResourceManager("Valvano.Resources", GetType(DaoObj).Assembly).GetString(vstrName)
    End Function

    Public Sub New()
        Directory.CreateDirectory(mstrDir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each con In mcolCnn
            con.Dispose()
        Next
        SQLiteConnection.ClearAllPools()
        Directory.Delete(mstrDir, True)
    End Sub

    ' A new SQLite file with the table Comuni (Id, Nome, Abitanti) holding two rows.
    Private Function NewDb(Optional vstrSql As String = "") As String
        Dim strFile = Path.Combine(mstrDir, Guid.NewGuid().ToString("N") & ".db")
        Using con As New SQLiteConnection("Data Source=" & strFile)
            con.Open()
            Using cmd As New SQLiteCommand("CREATE TABLE Comuni (Id INTEGER, Nome TEXT, Abitanti REAL);" &
                    "INSERT INTO Comuni VALUES (1, 'Forlì', 117000.5), (2, 'Cesena', 97000);" & vstrSql, con)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Return strFile
    End Function

    ' A closed connection of the given kind. The OLE DB stand-in is compiled into Valvano, beside
    ' Mono's own System.Data.OleDb, so it is reached through Valvano's assembly.
    Private Function NewCnn(vstrKind As String) As DbConnection
        Dim con As DbConnection
        Select Case vstrKind
            Case "SQLite" : con = New SQLiteConnection()
            Case "SqlCe" : con = New SqlCeConnection()
            Case Else : con = DirectCast(Activator.CreateInstance(GetType(DaoObj).Assembly.GetType("System.Data.OleDb.OleDbConnection")), DbConnection)
        End Select
        mcolCnn.Add(con)
        Return con
    End Function

    Private Function OpenCnn(vstrKind As String, vstrFile As String) As DbConnection
        Dim con = NewCnn(vstrKind)
        Dim strMsg As String = ""
        Assert.Equal(eDataErr.daoNormal, EcDatabase(con, "Microsoft.ACE.OLEDB.12.0", vstrFile, "", "", strMsg))
        Return con
    End Function

    <Theory, InlineData("SQLite"), InlineData("SqlCe"), InlineData("OleDb")>
    Public Sub OpenQueryExecuteOnEachProvider(vstrKind As String)
        Dim con = OpenCnn(vstrKind, NewDb())
        Dim rdr As DbDataReader = Nothing
        Dim strMsg As String = ""

        Assert.Equal(ConnectionState.Open, con.State)
        Assert.Equal("", EcSqlExec(con, "INSERT INTO Comuni (Id, Nome) VALUES (3, " & SqlFormatField("Sant'Agata") & ")", 1))
        Assert.Equal(ECStringFormat(ResText("strDataErr03"), "3", "2", "UPDATE Comuni SET Abitanti = 0"),
                     EcSqlExec(con, "UPDATE Comuni SET Abitanti = 0", 2))
        Assert.Equal(eDataErr.daoNormal, EcForwardOnly(rdr, "SELECT Nome FROM Comuni WHERE Id = 3", con, strMsg))
        Assert.True(rdr.Read())
        Assert.Equal("Sant'Agata", rdr("Nome"))
        EcObjClose(rdr)
        Assert.Null(rdr)
        ' The SQL CE reader does not report an empty result (see eDataErr).
        Assert.Equal(If(vstrKind = "SqlCe", eDataErr.daoNormal, eDataErr.daoEmpty),
                     EcForwardOnly(rdr, "SELECT Nome FROM Comuni WHERE Id = 9", con, strMsg))
        EcObjClose(rdr)
        Assert.Equal(eDataErr.daoError, EcForwardOnly(rdr, "SELECT * FROM Province", con, strMsg))
        Assert.Contains("Province", strMsg)
        Assert.Equal("3", SqlField(con, "SELECT COUNT(*) FROM Comuni"))
        Assert.Equal(0.0, SqlField(con, "SELECT Abitanti FROM Comuni WHERE Id = 1", 0S, VariantType.Double))
        Assert.Equal("", SqlField(con, "SELECT Nome FROM Comuni WHERE Id = 9"))
        Assert.Equal(Date.FromOADate(0), SqlField(con, "SELECT Nome FROM Comuni WHERE Id = 9", 0S, VariantType.Date))
        EcObjClose(con)
        Assert.Null(con)
    End Sub

    <Fact>
    Public Sub ConnectionErrors()
        Dim strMsg As String = ""
        Dim rdr As DbDataReader = Nothing
        Dim conNone As DbConnection = Nothing
        Dim conOther As DbConnection = New SqlClient.SqlConnection()
        Dim strMissing = Path.Combine(mstrDir, "missing", "missing.db")

        Assert.Equal(eDataErr.daoError, EcDatabase(conOther, "", strMissing, "", "", strMsg))
        Assert.Equal(String.Format(ResText("strDataErr01"), conOther.ToString), strMsg)
        Assert.Equal(eDataErr.daoError, EcForwardOnly(rdr, "SELECT 1", conOther, strMsg))
        Assert.Equal(String.Format(ResText("strDataErr01"), conOther.ToString), strMsg)
        Assert.Equal(String.Format(ResText("strDataErr01"), conOther.ToString), EcSqlExec(conOther, "DELETE FROM Comuni", 0))
        Assert.Equal(eDataErr.daoError, EcDatabase(conNone, "", strMissing, "", "", strMsg))
        Assert.Equal(ResText("strDataErr02"), strMsg)
        Assert.Equal(ResText("strDataErr02"), EcSqlExec(conNone, "DELETE FROM Comuni", 0))

        For Each strKind In {"SQLite", "SqlCe", "OleDb"}
            Dim con = NewCnn(strKind)
            ' Init only sets the connection string; opening a file that is not there fails.
            Assert.Equal(eDataErr.daoNormal, EcDatabase(con, "Microsoft.ACE.OLEDB.12.0", strMissing, "", "pw", strMsg, True))
            Assert.Equal(ConnectionState.Closed, con.State)
            Assert.Equal(eDataErr.daoError, EcDatabase(con, "Microsoft.ACE.OLEDB.12.0", strMissing, "", "", strMsg))
            Assert.EndsWith(strMissing, strMsg)
        Next
    End Sub

    <Fact>
    Public Sub TypedOverloadsAndTransactions()
        Dim strFile = NewDb()
        Dim strMsg As String = ""
        Dim conLite As New SQLiteConnection()
        Dim conCe As New SqlCeConnection()
        Dim conOle As Object = NewCnn("OleDb")
        mcolCnn.Add(conLite)
        mcolCnn.Add(conCe)

        Assert.Equal(eDataErr.daoNormal, EcDatabase(conLite, strFile, "", strMsg))
        Assert.Equal(eDataErr.daoNormal, EcDatabase(conCe, strFile, "", strMsg))
        Assert.Equal(eDataErr.daoNormal, EcDatabase(conOle, strFile, "", "secret", strMsg))
        Assert.Contains("Jet OLEDB:Database Password=secret", conOle.ConnectionString)
        Dim conAce As DbConnection = NewCnn("OleDb")
        Assert.Equal(eDataErr.daoNormal, EcDatabase(conAce, "Microsoft.ACE.OLEDB.12.0", strFile, "", "", eConnectionType.ReadOnlyAccess, strMsg))
        Assert.Equal(ConnectionState.Open, conAce.State)

        Dim trLite = conLite.BeginTransaction()
        Assert.Equal("", EcSqlExec(conLite, "DELETE FROM Comuni WHERE Id = 1", 1, trLite))
        Assert.Equal(1L, SqlField(conLite, "SELECT COUNT(*) FROM Comuni", 0S, VariantType.Long, trLite))
        trLite.Rollback()
        Dim trCe = conCe.BeginTransaction()
        Assert.Equal("", EcSqlExec(conCe, "DELETE FROM Comuni WHERE Id = 2", 1, DirectCast(trCe, SqlCeTransaction)))
        trCe.Commit()
        Assert.Equal("", EcSqlExec(conOle, "DELETE * FROM Comuni", 1))
        Assert.Equal(0L, SqlField(conLite, "SELECT COUNT(*) FROM Comuni", 0S, VariantType.Integer))
    End Sub

    <Fact>
    Public Sub SqlAndCsvFormatting()
        Dim ciOld = Thread.CurrentThread.CurrentCulture
        Try
            Thread.CurrentThread.CurrentCulture = New CultureInfo("it-IT")
            Assert.Equal(" 5", SqlFormatField(5))
            Assert.Equal("-5", SqlFormatField("-5", VariantType.Integer))
            Assert.Equal("'a''b'", SqlFormatField("a'b"))
            Assert.Equal("'it''s'", SqlFormatField("'it''s'"))
            Assert.Equal("null", SqlFormatField(DBNull.Value))
            Assert.Equal("'2024-03-05 14:07:09'", SqlFormatField(New Date(2024, 3, 5, 14, 7, 9)))
            Assert.Equal("1234.5678", SqlFormatField(1234.5678))
            Assert.Equal("1", SqlFormatField(True))
            Assert.Equal("1,5", CSVFormatField("1.5"))
            Assert.Equal("""say """"hi""""""", CSVFormatField("say ""hi"""))
            Assert.Equal("null", CSVFormatField(DBNull.Value))
            Assert.Equal("2024-03-05 14:07:09;2,5;""x"";null;0", CSVFormatRow(New Date(2024, 3, 5, 14, 7, 9), 2.5, "x", Nothing, False))
        Finally
            Thread.CurrentThread.CurrentCulture = ciOld
        End Try
    End Sub

    Private Const GridSql As String =
        "CREATE TABLE GridCols (Grid TEXT, [Order] INTEGER, [Table] TEXT, Field TEXT, Alias TEXT, Width INTEGER, " &
        "Visible INTEGER, Caption TEXT, ColType TEXT, ColFormat TEXT);" &
        "INSERT INTO GridCols VALUES ('Comuni', 2, 'Comuni', 'Abitanti', '', 80, 1, 'Abitanti', 'N', '#,##0.0')," &
        "('Comuni', 1, '', 'Nome', 'Comune', 120, 1, 'Comune', 'T', NULL), ('Comuni', 3, '', 'Id', NULL, 30, 0, 'Id', 'I', NULL)"

    <Fact>
    Public Sub GridLayoutFromGridCols()
        Dim strFile = NewDb(GridSql)
        Dim conOle As Object = OpenCnn("OleDb", strFile)
        Dim conCe As Object = OpenCnn("SqlCe", strFile)
        Dim strMsg As String = ""
        Dim clsCtl As New EcCtl()

        Dim strSel As String = FieldSqlSel("Comuni", conOle, strMsg)
        Assert.Equal("SELECT Nome AS Comune,Comuni.Abitanti,Id FROM ", strSel)
        Dim dt As DataTable = LoadRows(strSel & "Comuni ORDER BY Id", conOle, strMsg)
        Assert.Equal(2, dt.Rows.Count)
        Assert.Equal("Cesena", LoadRows(strSel & "Comuni ORDER BY Id", conCe, strMsg).Rows(1)("Comune"))
        Assert.Null(LoadRows("SELECT * FROM Province", conCe, strMsg))
        Assert.Equal("SELECT Valore FROM ", FieldSqlSel("Province", conOle, strMsg))
        Assert.Equal(ECStringFormat(ResText("strDataErr04"), "Province", ""), strMsg)

        Using lvw As New ListView()
            Assert.Equal(200, clsCtl.LVSet(lvw, "Comuni", DirectCast(conOle, DbConnection)))
            Assert.Equal({"Comune", "Abitanti", "_Abitanti"}, lvw.Columns.Cast(Of ColumnHeader).Select(Function(c) c.Name).ToArray())
            clsCtl.LVLoad(lvw, strSel & "Comuni ORDER BY Id", DirectCast(conCe, DbConnection), "", "K")
            clsCtl.LVLoad(lvw, dt, "", "D")
            Assert.Equal(4, lvw.Items.Count)
            Assert.Equal({"Forlì", Format(117000.5, "#,##0.0")}, {lvw.Items(0).Text, lvw.Items(0).SubItems(1).Text})
            Assert.Equal("KForlì", lvw.Items(0).Name)
            Assert.Equal("DCesena", lvw.Items(3).Name)
        End Using
    End Sub

    ' The hidden sort column of a date column keeps text order in time order (24-hour clock), and
    ' a row key of vintKeys parts joins the first cells of the visible columns.
    <Fact>
    Public Sub DateSortColumnAndRowKey()
        Dim clsCtl As New EcCtl()
        Dim dt As New DataTable()
        dt.Columns.Add("Nome")
        dt.Columns.Add("Data", GetType(Date))
        dt.Rows.Add("a", New Date(2024, 3, 5, 13, 0, 0))
        dt.Rows.Add("b", New Date(2024, 3, 5, 11, 0, 0))
        Using lvw As New ListView()
            clsCtl.LVSet(lvw, {New EcCtl.tCols With {.Field = "Nome", .Visible = 1, .Width = 50, .ColType = "T", .ColFormat = ""},
                               New EcCtl.tCols With {.Field = "Data", .Visible = 1, .Width = 90, .ColType = "D", .ColFormat = "yyyy-MM-dd"}})
            clsCtl.LVLoad(lvw, dt, "", "K", 1S)
            Assert.Equal({"Ka", "Kb"}, {lvw.Items(0).Name, lvw.Items(1).Name})
            Assert.True(String.CompareOrdinal(lvw.Items(0).SubItems(2).Text, lvw.Items(1).SubItems(2).Text) > 0)
            clsCtl.LVAddRow(lvw, dt.Rows(0), "", "K", 2S)
            Assert.Equal("Ka\2024-03-05", lvw.Items(2).Name)
        End Using
    End Sub

    <Fact>
    Public Sub ErrorsAreShownAndGiveNothing()
        Dim con = OpenCnn("SqlCe", NewDb())
        Dim clsLoad As New DaoLoad() With {.TableName = "Comuni"}
        Dim strSql As String = Nothing
        clsLoad.SqlLoad("Data", "domani", VariantType.Date)
        Using lvw As New ListView()
            Dim intShown = LicenceKit.Boxes(Sub()
                                       Assert.Equal(0, New EcCtl().LVSet(lvw, "Comuni", con))
                                       strSql = clsLoad.SqlFormat()
                                   End Sub).Count
            Assert.Equal(0, lvw.Columns.Count)
            Assert.Equal("", strSql)
            Assert.Equal(2, intShown)
        End Using
    End Sub

    <Fact>
    Public Sub SchemaChanges()
        Dim strFile = NewDb()
        Dim conOle As Object = OpenCnn("OleDb", strFile)
        Dim conLite = OpenCnn("SQLite", strFile)

        Assert.Equal("", ColumnDbAdd(conOle, "Comuni", "Provincia", VariantType.String, 2))
        Assert.Equal("", ColumnDbAdd(conOle, "Comuni", "Note", VariantType.String))
        Assert.Equal("", ColumnDbUpd(conOle, "Comuni", "Provincia", VariantType.String, 40))
        Assert.Equal("", EcSqlExec(conOle, "UPDATE Comuni SET Provincia = 'FC', Note = 'x'", 2))
        Assert.Equal("VARCHAR(40)", SqlField(conLite, "SELECT type FROM pragma_table_info('Comuni') WHERE name = 'Provincia'"))
        Assert.NotEqual("", ColumnDbAdd(conOle, "Comuni", "Provincia", VariantType.String, 2))
        Assert.NotEqual("", ColumnDbAdd(conOle, "Comuni", "Nato", VariantType.Date))
        Assert.Equal("", EcSqlExec(conOle, "CREATE TABLE Province (Sigla TEXT)", 0))
        Assert.Equal("", ColumnDbAdd(conOle, "Province", "Nome", VariantType.String, 40, True))
        Assert.Contains("NOT NULL", EcSqlExec(conOle, "INSERT INTO Province (Sigla) VALUES ('FC')", 1))

        Dim tbd As New Microsoft.Office.Interop.Access.Dao.TableDef()
        Assert.True(AddField(tbd, "Codice", Microsoft.Office.Interop.Access.Dao.DataTypeEnum.dbText, 6, "X", False, True))
        Assert.False(AddField(tbd, "Codice", Microsoft.Office.Interop.Access.Dao.DataTypeEnum.dbText, 6))
        Assert.True(AddField(tbd, "Id", Microsoft.Office.Interop.Access.Dao.DataTypeEnum.dbLong, 0, , , , True))
        Assert.Equal({"X", "False", "True", "6"}, {tbd.Fields("Codice").DefaultValue, tbd.Fields("Codice").AllowZeroLength.ToString,
                     tbd.Fields("Codice").Required.ToString, tbd.Fields("Codice").Size.ToString})
        Assert.Equal(16, tbd.Fields("Id").Attributes)
    End Sub

    ' EcSql.exe is looked up in Application.StartupPath, which under the xunit console runner is the
    ' runner's own folder; the stand-in and the SQLite assembly it needs are copied there once.
    Private Shared Sub PlaceEcSql()
        For Each strName In {"EcSql.exe", "EcSql.exe.config", "System.Data.SQLite.dll", "System.Data.SQLite.dll.config"}
            Dim strTo = Path.Combine(Application.StartupPath, strName)
            Dim strFrom = Path.Combine(Path.GetDirectoryName(GetType(DataTests).Assembly.Location), strName)
            If Not File.Exists(strTo) OrElse File.GetLastWriteTimeUtc(strTo) < File.GetLastWriteTimeUtc(strFrom) Then
                File.Copy(strFrom, strTo, True)
            End If
        Next
    End Sub

    <Fact>
    Public Sub OutOfProcessQueries()
        Dim strFile = NewDb()
        Dim dt As DataTable = Nothing
        Dim dtr As DataTableReader = Nothing
        Dim strMsg As String = ""
        Dim intAff As Integer
        PlaceEcSql()

        Assert.Equal("", EcSqlExec(strFile, "UPDATE Comuni SET Nome = ""Forlì"" || ' (FC)' WHERE Id = 1", intAff))
        Assert.Equal(1, intAff)
        Assert.Equal(eDataErr.daoNormal, EcForwardOnly(dt, "SELECT Id, Nome FROM Comuni ORDER BY Id", strFile, strMsg))
        Assert.Equal({"Forlì (FC)", "Cesena"}, dt.Rows.Cast(Of DataRow).Select(Function(r) r("Nome")).ToArray())
        Assert.Equal(GetType(Long), dt.Columns("Id").DataType)
        Assert.Equal(eDataErr.daoEmpty, EcForwardOnly(dtr, "SELECT Id FROM Comuni WHERE Id = 9", strFile, strMsg))
        Assert.False(dtr.Read())
        Assert.Equal(eDataErr.daoError, EcForwardOnly(dt, "SELECT * FROM Province", strFile, strMsg))
        Assert.StartsWith("EcSql.exe error: ERROR", strMsg)
        Assert.StartsWith("EcSql.exe error: ERROR", EcSqlExec(strFile, "DELETE FROM Province", intAff))
    End Sub

    <Fact>
    Public Sub StatementBuilder()
        Dim clsLoad As New DaoLoad()
        clsLoad.TableName = "Comuni"
        clsLoad.SqlLoad("Id", 3, VariantType.Integer)
        clsLoad.SqlLoad("Nome", "Sant'Agata")
        Assert.Equal(3, clsLoad.SqlLoad("Abitanti", 2000.5, VariantType.Double))
        Assert.Equal("INSERT INTO Comuni ([Id]," & vbCrLf & "[Nome]," & vbCrLf & "[Abitanti]) VALUES ( 3," & vbCrLf &
                     "'Sant''Agata'," & vbCrLf & "2000.5000)", clsLoad.SqlFormat())
        clsLoad.SqlFormatType = eDaoLoadSqlFormatType.eUpdate
        clsLoad.SqlUpdateWhere = " WHERE Id = 3"
        clsLoad.SqlChange("Id", 4, VariantType.Integer)
        Assert.Equal("UPDATE Comuni SET[Nome]='Sant''Agata'," & vbCrLf & "[Abitanti]=2000.5000," & vbCrLf & "[Id]= 4 WHERE Id = 3",
                     clsLoad.SqlFormat())

        Dim con = OpenCnn("SqlCe", NewDb())
        Dim cmd As New SqlCeCommand()
        Dim clsCe As New DaoLoad() With {.Command = cmd, .TableName = "Comuni"}
        clsCe.SqlLoad("Id", "3", VariantType.Integer)
        clsCe.SqlLoad("Nome", Nothing, VariantType.String)
        clsCe.SqlLoad("Abitanti", 1500.25, VariantType.Double)
        Assert.Equal("INSERT INTO Comuni ([Id]," & vbCrLf & "[Nome]," & vbCrLf & "[Abitanti]) VALUES (@Id," & vbCrLf & "@Nome," & vbCrLf & "@Abitanti)",
                     clsCe.SqlFormat())
        Assert.Equal({SqlDbType.Int, SqlDbType.NVarChar, SqlDbType.Float}, cmd.Parameters.Cast(Of SqlCeParameter).Select(Function(p) p.SqlDbType).ToArray())
        Assert.Equal("", EcSqlExec(con, clsCe.SqlFormat(), 1, DirectCast(cmd, DbCommand)))
        Assert.Equal("|1500.25", SqlField(con, "SELECT Nome || '|' || Abitanti FROM Comuni WHERE Id = 3"))
        clsCe.SqlFormatType = eDaoLoadSqlFormatType.eUpdate
        clsCe.SqlUpdateWhere = " WHERE Id = 3"
        clsCe.SqlChange("Nome", "Bertinoro", VariantType.String)
        Assert.Equal("", EcSqlExec(con, clsCe.SqlFormat(), 1, DirectCast(cmd, DbCommand)))
        Assert.Equal("Bertinoro", SqlField(con, "SELECT Nome FROM Comuni WHERE Id = 3"))
    End Sub
End Class
