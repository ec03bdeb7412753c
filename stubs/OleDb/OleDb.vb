' Stand-in for the OLE DB provider (System.Data.OleDb with the Jet/ACE engine), whose Mono build
' throws NotImplementedException. Compiled into Valvano; only the members that Valvano and
' SyncComuniAceSqlCE call, handing on to System.Data.SQLite. "Data Source" of the connection
' string is the SQLite file; Provider, User Id and the password parts are read and left aside.
' As a stand-in for the Access engine it turns the Access forms of the code's own SQL into
' SQLite's: DELETE * FROM, and ALTER TABLE ... ALTER COLUMN / ADD COLUMN ... NOT NULL.
Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Inherits Global.Valvano.SQLiteHandOnConnection

        Public Shadows Function BeginTransaction() As OleDbTransaction
            Return New OleDbTransaction(Me, Inner.BeginTransaction())
        End Function
        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As Common.DbTransaction
            Return BeginTransaction()
        End Function
        Protected Overrides Function CreateDbCommand() As Common.DbCommand
            Return New OleDbCommand(String.Empty, Me)
        End Function
    End Class

    Public Class OleDbTransaction
        Inherits Global.Valvano.SQLiteHandOnTransaction

        Friend Sub New(objCnn As OleDbConnection, objInner As SQLite.SQLiteTransaction)
            MyBase.New(objCnn, objInner)
        End Sub
    End Class

    Public Class OleDbCommand
        Inherits Common.DbCommand
        Private ReadOnly mcmdInner As New SQLite.SQLiteCommand()
        Private mobjCnn As Common.DbConnection
        Private mobjTr As Common.DbTransaction

        Public Sub New()
        End Sub
        Public Sub New(vstrSql As String, objCnn As OleDbConnection)
            CommandText = vstrSql
            mobjCnn = objCnn
        End Sub
        Public Sub New(vstrSql As String, objCnn As OleDbConnection, objTr As OleDbTransaction)
            Me.New(vstrSql, objCnn)
            mobjTr = objTr
        End Sub

        Public Overrides Property CommandText As String
        Public Overrides Property CommandTimeout As Integer = 30
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource
        Protected Overrides Property DbConnection As Common.DbConnection
            Get
                Return mobjCnn
            End Get
            Set(value As Common.DbConnection)
                mobjCnn = value
            End Set
        End Property
        Protected Overrides Property DbTransaction As Common.DbTransaction
            Get
                Return mobjTr
            End Get
            Set(value As Common.DbTransaction)
                mobjTr = value
            End Set
        End Property
        Protected Overrides ReadOnly Property DbParameterCollection As Common.DbParameterCollection
            Get
                Return mcmdInner.Parameters
            End Get
        End Property

        ' Readies the SQLite command with this command's connection, transaction and text, the
        ' Access form DELETE * FROM turned into SQLite's DELETE FROM.
        Private Function Ready(vstrSql As String) As SQLite.SQLiteCommand
            If mobjCnn Is Nothing Then Throw New InvalidOperationException("The Connection property has not been set.")
            mcmdInner.Connection = DirectCast(mobjCnn, OleDbConnection).Inner
            mcmdInner.Transaction = If(mobjTr Is Nothing, Nothing, DirectCast(mobjTr, OleDbTransaction).Inner)
            mcmdInner.CommandText = Text.RegularExpressions.Regex.Replace(vstrSql, "^(\s*DELETE)\s+\*\s+(FROM\b)", "$1 $2",
                Text.RegularExpressions.RegexOptions.IgnoreCase)
            Return mcmdInner
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Dim m = Text.RegularExpressions.Regex.Match(CommandText, "^\s*ALTER\s+TABLE\s+(\[[^\]]+\]|\S+)\s+(ADD|ALTER)\s+COLUMN\s+(\[[^\]]+\]|\S+)\s+(.+?)\s*;?\s*$",
                Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.Singleline)
            If m.Success AndAlso (m.Groups(2).Value.ToUpper = "ALTER" OrElse
                    Text.RegularExpressions.Regex.IsMatch(m.Groups(4).Value, "\bNOT\s+NULL\b", Text.RegularExpressions.RegexOptions.IgnoreCase)) Then
                RebuildTable(m.Groups(1).Value.Trim("["c, "]"c), m.Groups(3).Value.Trim("["c, "]"c), m.Groups(4).Value, m.Groups(2).Value.ToUpper = "ADD")
                Return 0
            End If
            Return Ready(CommandText).ExecuteNonQuery()
        End Function
        Public Overrides Function ExecuteScalar() As Object
            Return Ready(CommandText).ExecuteScalar()
        End Function
        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As Common.DbDataReader
            Return New OleDbDataReader(Ready(CommandText).ExecuteReader(behavior))
        End Function
        Public Overrides Sub Cancel()
            mcmdInner.Cancel()
        End Sub
        Public Overrides Sub Prepare()
        End Sub
        Protected Overrides Function CreateDbParameter() As Common.DbParameter
            Return mcmdInner.CreateParameter()
        End Function

        ' SQLite cannot change a column's type, nor add a NOT NULL column to a table. As SQLite's
        ' documentation describes for such changes, the table is made anew with the column
        ' changed or added, the rows are copied over and the indexes are made again.
        Private Sub RebuildTable(vstrTable As String, vstrColumn As String, vstrDecl As String, vblnAdd As Boolean)
            Dim colDefs As New List(Of String), colNames As New List(Of String), colIdx As New List(Of String)
            Dim colKeys As New SortedList(Of Integer, String)
            Dim blnFound As Boolean
            Dim trLocal As SQLite.SQLiteTransaction = Nothing
            Dim cmd = Ready("PRAGMA table_info(" & Q(vstrTable) & ")")
            Using rdr = cmd.ExecuteReader()
                While rdr.Read()
                    Dim strName As String = rdr.GetString(1)
                    colNames.Add(Q(strName))
                    If Not vblnAdd AndAlso String.Equals(strName, vstrColumn, StringComparison.OrdinalIgnoreCase) Then
                        colDefs.Add(Q(strName) & " " & vstrDecl)
                        blnFound = True
                    Else
                        colDefs.Add(Q(strName) & " " & CStr(rdr(2)) & If(CLng(rdr(3)) <> 0, " NOT NULL", "") &
                            If(rdr.IsDBNull(4), "", " DEFAULT " & CStr(rdr(4))))
                    End If
                    If CLng(rdr(5)) > 0 Then colKeys.Add(CInt(rdr(5)), Q(strName))
                End While
            End Using
            If colNames.Count = 0 Then Throw New SQLite.SQLiteException("no such table: " & vstrTable)
            If vblnAdd Then
                If colNames.Contains(Q(vstrColumn)) Then Throw New SQLite.SQLiteException("duplicate column name: " & vstrColumn)
                colDefs.Add(Q(vstrColumn) & " " & vstrDecl)
            ElseIf Not blnFound Then
                Throw New SQLite.SQLiteException("no such column: " & vstrColumn)
            End If
            If colKeys.Count > 0 Then colDefs.Add("PRIMARY KEY (" & String.Join(", ", colKeys.Values) & ")")
            cmd.CommandText = "SELECT sql FROM sqlite_master WHERE type = 'index' AND tbl_name = @table AND sql IS NOT NULL"
            cmd.Parameters.Add(New SQLite.SQLiteParameter("@table", vstrTable))
            Using rdr = cmd.ExecuteReader()
                While rdr.Read()
                    colIdx.Add(rdr.GetString(0))
                End While
            End Using
            cmd.Parameters.Clear()
            If cmd.Transaction Is Nothing Then
                trLocal = cmd.Connection.BeginTransaction()
                cmd.Transaction = trLocal
            End If
            Try
                Dim strCols = String.Join(", ", colNames)
                Dim strNew = Q(vstrTable & "_rebuild")
                For Each strSql In New List(Of String) From {
                        "CREATE TABLE " & strNew & " (" & String.Join(", ", colDefs) & ")",
                        "INSERT INTO " & strNew & " (" & strCols & ") SELECT " & strCols & " FROM " & Q(vstrTable),
                        "DROP TABLE " & Q(vstrTable),
                        "ALTER TABLE " & strNew & " RENAME TO " & Q(vstrTable)}.Concat(colIdx)
                    cmd.CommandText = strSql
                    cmd.ExecuteNonQuery()
                Next
                If trLocal IsNot Nothing Then trLocal.Commit()
            Finally
                If trLocal IsNot Nothing Then trLocal.Dispose()
            End Try
        End Sub

        Private Shared Function Q(vstrName As String) As String
            Return """" & vstrName.Replace("""", """""") & """"
        End Function
    End Class

    Public Class OleDbDataAdapter
        Inherits Common.DbDataAdapter
    End Class

    Public Class OleDbDataReader
        Inherits Global.Valvano.SQLiteHandOnReader

        Friend Sub New(objInner As Common.DbDataReader)
            MyBase.New(objInner)
        End Sub
    End Class

End Namespace
