Imports Valvano

''' <summary>
''' A host program's use of the Valvano library: settings in an INI file, an expression, an
''' interpolation and a small SQLite archive read and written through DaoObj.
''' </summary>
Module Example
    Sub Main()
        Dim dblVal As Double
        Dim strMsg As String = ""
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "ValvanoExample.db")
        Dim conDati As New System.Data.SQLite.SQLiteConnection
        Dim rdrDati As System.Data.SQLite.SQLiteDataReader = Nothing

        EcSystem.IniSet("Ec-Menu", "Options", "Example", "1")
        Console.WriteLine("Ec-Menu [Options] Example = " & EcSystem.IniGet("Ec-Menu", "Options", "Example"))

        Console.WriteLine("ExprEval(""2*-3"") = " & ExprEval("2*-3", dblVal) & ", value " & dblVal)
        Console.WriteLine("Interpola(2.5, 2, 3, 10, 20) = " & Interpola(2.5, 2, 3, 10, 20))

        System.Data.SQLite.SQLiteConnection.CreateFile(strFile)
        If EcDatabase(conDati, strFile, "", strMsg) <> DaoObj.eDataErr.daoNormal Then
            Console.WriteLine(strMsg)
            Return
        End If
        EcSqlExec(conDati, "CREATE TABLE Comuni (Comune TEXT, Provincia TEXT)", 0)
        EcSqlExec(conDati, "INSERT INTO Comuni VALUES (" & SqlFormatField("Forli'", VariantType.String) & ", 'FC')", 1)
        Console.WriteLine("Comuni: " & SqlField(conDati, "SELECT COUNT(*) FROM Comuni", 0S, VariantType.Integer))
        If EcForwardOnly(rdrDati, "SELECT * FROM Comuni", conDati, strMsg) = DaoObj.eDataErr.daoNormal Then
            While rdrDati.Read()
                Console.WriteLine(rdrDati("Comune") & " (" & rdrDati("Provincia") & ")")
            End While
        End If
        EcObjClose(rdrDati)
        EcObjClose(conDati)
    End Sub
End Module
