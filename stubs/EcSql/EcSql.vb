' Stand-in for EcSql.exe, the maker's helper program that DaoObj.EcForwardOnly and
' DaoObj.EcSqlExec start from the startup folder to run one SQL statement on a database file
' out of process. Here the file is a SQLite database (System.Data.SQLite).
' Arguments: file, SQL (its double quotes come as %DBL_QTS%), provider, password; the provider and
' the password are read and left aside.
' Written to standard output, without a line end:
'   a statement that gives columns: "schema|data", two temporary files written by
'     DataTable.WriteXmlSchema and DataTable.WriteXml of the result table "MyTable" (the caller
'     reads them back into its DataTable("MyTable") and deletes them);
'   any other statement: the number of rows it changed;
'   a failure: "ERROR: " and the message (exit code 1).
Module EcSql

    ' DaoObj starts this program as <startup folder>\EcSql.exe. Under Mono (MONO_IOMAP=all)
    ' that path still finds the file, but the folder above becomes the application base, so the
    ' assemblies beside this file are loaded from here.
    Function Main(ByVal args() As String) As Integer
        AddHandler AppDomain.CurrentDomain.AssemblyResolve,
            Function(sender, e) Reflection.Assembly.LoadFrom(Path.Combine(
                Path.GetDirectoryName(GetType(EcSql).Assembly.Location.Replace("\"c, "/"c)), New Reflection.AssemblyName(e.Name).Name & ".dll"))
        Return Run(args)
    End Function

    Private Function Run(ByVal args() As String) As Integer
        Try
            Dim strFile As String = args(0)
            Dim strSql As String = args(1).Replace("%DBL_QTS%", """")
            Dim strProvider As String = args(2)
            Dim strPassword As String = args(3)
            Dim csb As New SQLiteConnectionStringBuilder()

            csb.DataSource = strFile
            csb.FailIfMissing = True
            Using con As New SQLiteConnection(csb.ConnectionString)
                con.Open()
                Using cmd As New SQLiteCommand(strSql, con)
                    Using rdr As SQLiteDataReader = cmd.ExecuteReader()
                        If rdr.FieldCount > 0 Then
                            Dim dt As New DataTable("MyTable")
                            Dim avntRow(rdr.FieldCount - 1) As Object
                            For i As Integer = 0 To rdr.FieldCount - 1
                                dt.Columns.Add(rdr.GetName(i), rdr.GetFieldType(i))
                            Next
                            While rdr.Read()
                                rdr.GetValues(avntRow)
                                dt.Rows.Add(avntRow)
                            End While
                            Dim strSchema As String = Path.GetTempFileName()
                            Dim strData As String = Path.GetTempFileName()
                            dt.WriteXmlSchema(strSchema)
                            dt.WriteXml(strData)
                            Console.Write(strSchema & "|" & strData)
                        Else
                            Console.Write(rdr.RecordsAffected)
                        End If
                    End Using
                End Using
            End Using
            Return 0
        Catch ex As Exception
            Console.Write("ERROR: " & ex.Message)
            Return 1
        End Try
    End Function

End Module
