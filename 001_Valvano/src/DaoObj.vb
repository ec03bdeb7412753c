Option Explicit On

Imports System.Data.OleDb
Imports System.Data.SqlServerCe
Imports System.IO
Imports System.Data.Common
Imports System.Globalization
Imports System.Data.SQLite
Imports System.Windows.Forms
Imports DAO = Microsoft.Office.Interop.Access.Dao

Public Module DaoObj

	''' <summary>
	''' Crea un campo in una Tabella Dao
	''' </summary>
	''' <param name="tbdTable">Tabella Dao</param>
	''' <param name="vstrName">Nome del nuovo Campo</param>
	''' <param name="vintType">Tipo del Campo: dbInteger, dbText...</param>
	''' <param name="vintLenght">Dimensione del Campo di Testo</param>
	''' <param name="vvntDefault">Valore Predefinito del Campo</param>
	''' <param name="vblnZeroLenght">True la Stringa può essere vuota</param>
	''' <param name="vblnRequired">True se Campo Obbligatorio</param>
	''' <returns>True se riuscito</returns>
	''' <remarks></remarks>
	Public Function AddField(tbdTable As DAO.TableDef, _
		vstrName As String, vintType As DAO.DataTypeEnum, vintLenght As Integer, _
		Optional vvntDefault As Object = Nothing, _
		Optional vblnZeroLenght As Boolean = True, _
		Optional vblnRequired As Boolean = False, _
        Optional vblnAutoIncr As Boolean = False) As Boolean

		' Returns True only when the field did not exist and has been appended. An existing field,
		' or any error on the way, gives False.
		Dim objField As DAO.Field
		Dim blnNotFound As Boolean

		Try
			AddField = False

			Try
				Dim objTest As DAO.Field

				blnNotFound = False
				' Looking up a missing name raises an error. That exception is the only signal
				' that the field is absent.
				objTest = tbdTable.Fields(vstrName)
			Catch ex As Exception
				'OK il Campo non Esiste
				blnNotFound = True
			End Try

			If blnNotFound Then
				' vintLenght is passed for every type, not only for text.
				objField = tbdTable.CreateField(vstrName, vintType, vintLenght)
				If Not vvntDefault Is Nothing Then
					objField.DefaultValue = vvntDefault
				End If
				' AllowZeroLength applies only to text and memo fields, so other types keep their
				' default.
				If vintType = DAO.DataTypeEnum.dbText Or _
						vintType = DAO.DataTypeEnum.dbMemo Then
					objField.AllowZeroLength = vblnZeroLenght
				End If
				objField.Required = vblnRequired

				If vblnAutoIncr Then
					' The assignment replaces every other attribute bit instead of adding to them.
					objField.Attributes = DAO.FieldAttributeEnum.dbAutoIncrField
				End If

				tbdTable.Fields.Append(objField)

				AddField = True
			End If
		Catch ex As Exception

		End Try

	End Function

	''' <summary>
	''' Crea/Apre il file database
	''' </summary>
	''' <param name="rconDati">Oggetto Connection Database</param>
	''' <param name="vstrProvider">Microsoft.ACE.OLEDB.16.0, Microsoft.ACE.OLEDB.15.0, Microsoft.ACE.OLEDB.14.0
	''' Microsoft.ACE.OLEDB.12.0, SQLOLEDB, SQLNCLI11, SQLNCLI10...</param>
	''' <param name="vstrDataSource">Sorgente dati (se solitario file di database)</param>
	''' <param name="vstrUser">Utente dati</param>
	''' <param name="vstrPassword">Password dati</param>
	''' <param name="vobjConnectionType">Tipo Connessione per OleDb</param>
	''' <param name="rstrMsg">Messaggio di Errore</param>
	''' <returns>eDbNormale o eDbErrore</returns>
	''' <remarks>Provider OLEDB obsoleto (Rimpiazzato da ACE)
	''' Microsoft.Jet.OLEDB.4.0
	''' Microsoft.Jet.OLEDB.3.51
	''' </remarks>
    Public Function EcDatabase(ByRef rconDati As DbConnection, _
        ByVal vstrProvider As String, _
        ByVal vstrDataSource As String, _
        ByVal vstrUser As String, _
        ByVal vstrPassword As String, _
        ByVal vobjConnectionType As eConnectionType, _
        ByRef rstrMsg As String) As eDataErr

        ' This overload always builds an OLE DB connection string, and rconDati must be an
        ' OleDbConnection. The cast in EcDatabaseInternalOLEDB throws for any other type.
        Return EcDatabaseInternalOLEDB(rconDati, vstrProvider, vstrDataSource, vstrUser, vstrPassword, rstrMsg)
    End Function

	''' <summary>
	''' Crea/Apre il file database
	''' </summary>
	''' <param name="rconDati">Oggetto Connection Database</param>
    ''' <param name="vstrProvider">Microsoft.ACE.OLEDB.16.0, Microsoft.ACE.OLEDB.15.0, Microsoft.ACE.OLEDB.14.0
    ''' Microsoft.ACE.OLEDB.12.0, SQLOLEDB, SQLNCLI11, SQLNCLI10...</param>
    ''' <param name="vstrDataSource">Sorgente dati (se solitario file di database)</param>
    ''' <param name="vstrUser">User IDl</param>
    ''' <param name="vstrPassword">Password</param>
	''' <param name="rstrMsg">Messaggio di Errore</param>
	''' <param name="vblnInitOnly">Inizializza soltanto connection string (senza apertura file) </param>
    ''' <returns>daoNormal o daoError</returns>
    ''' <remarks>Provider OLEDB obsoleto (Rimpiazzato da ACE)
    ''' Microsoft.Jet.OLEDB.4.0
    ''' Microsoft.Jet.OLEDB.3.51
    ''' </remarks>
    Public Function EcDatabase(ByRef rconDati As DbConnection, _
        ByVal vstrProvider As String, _
        ByVal vstrDataSource As String, _
        ByVal vstrUser As String, _
        ByVal vstrPassword As String, _
        ByRef rstrMsg As String, _
        ByVal vblnInitOnly As Boolean) As eDataErr

        ' OLE DB is tested first. The SqlCe and SQLite tests each build and dispose a throwaway
        ' connection on every call. Any other DbConnection type gets strDataErr01, and Nothing
        ' gets strDataErr02.
        If Not rconDati Is Nothing Then
            If TypeOf rconDati Is OleDbConnection Then
                Return EcDatabaseInternalOLEDB(rconDati, vstrProvider, vstrDataSource, vstrUser, vstrPassword, rstrMsg, vblnInitOnly)
            Else
                If IsSqlCeNativeConnection(rconDati) Then
                    Return EcDatabaseInternalSQLCE(rconDati, vstrDataSource, vstrPassword, rstrMsg, vblnInitOnly)
                ElseIf IsSQLiteConnection(rconDati) Then
                    Return EcDatabaseInternalSQLITE(rconDati, vstrDataSource, vstrPassword, rstrMsg, vblnInitOnly)
                Else
                    rstrMsg = String.Format(My.Resources.strDataErr01, rconDati.ToString)
                    Return eDataErr.daoError
                End If
            End If
        Else
            rstrMsg = My.Resources.strDataErr02
            Return eDataErr.daoError
        End If

    End Function

    ''' <summary>
    ''' Crea/Apre il file database
    ''' </summary>
    ''' <param name="rconDati">Oggetto Connection Database</param>
    ''' <param name="vstrProvider">Microsoft.ACE.OLEDB.16.0, Microsoft.ACE.OLEDB.15.0, Microsoft.ACE.OLEDB.14.0
    ''' Microsoft.ACE.OLEDB.12.0, SQLOLEDB, SQLNCLI11, SQLNCLI10...</param>
    ''' <param name="vstrDataSource">Sorgente dati (se solitario file di database)</param>
    ''' <param name="vstrUser">User IDl</param>
    ''' <param name="vstrPassword">Password</param>
    ''' <param name="rstrMsg">Messaggio di Errore</param>
    ''' <returns>daoNormal o daoError</returns>
    ''' <remarks>Provider OLEDB obsoleto (Rimpiazzato da ACE)
    ''' Microsoft.Jet.OLEDB.4.0
    ''' Microsoft.Jet.OLEDB.3.51
    ''' </remarks>
    Public Function EcDatabase(ByRef rconDati As DbConnection, _
        ByVal vstrProvider As String, _
        ByVal vstrDataSource As String, _
        ByVal vstrUser As String, _
        ByVal vstrPassword As String, _
        ByRef rstrMsg As String) As eDataErr

        Return EcDatabase(rconDati, vstrProvider, vstrDataSource, _
            vstrUser, vstrPassword, rstrMsg, False)
    End Function

    ''' <summary>
    ''' Crea/Apre il file database .mdb
    ''' </summary>
    ''' <param name="rconDati">Oggetto Connection Database</param>
    ''' <param name="vstrSource">Source File</param>
    ''' <param name="vstrUser">Utente</param>
    ''' <param name="vstrPassword">Password</param>
    ''' <param name="rstrMsg">Messaggio di Errore</param>
    ''' <returns>daoNormal o daoError</returns>
    ''' <remarks></remarks>
    Public Function EcDatabase(ByRef rconDati As OleDbConnection, _
        ByVal vstrSource As String, _
        ByVal vstrUser As String, _
        ByVal vstrPassword As String, _
        ByRef rstrMsg As String, _
        Optional ByVal vblnReadOnly As Boolean = True, _
        Optional ByVal vblnExclusive As Boolean = False) As eDataErr
        Dim enumTmp As eDataErr

        ' The provider is fixed to Jet 4.0.
        enumTmp = _
            EcDatabase(rconDati, _
            "Microsoft.Jet.OLEDB.4.0", _
            vstrSource, "", _
            vstrPassword, _
            rstrMsg)

        Return enumTmp
    End Function

    ''' <summary>
    ''' Crea/Apre il file database OLEDB
    ''' </summary>
    ''' <param name="rconDati">Oggetto Connection Database</param>
    ''' <param name="vstrProvider">Microsoft.Jet.OLEDB.4.0, Microsoft.Jet.OLEDB.3.51,
    ''' Microsoft.ACE.OLEDB.4.0, Microsoft.ACE.OLEDB.3.51, SQLOLEDB, SQLNCLI10...</param>
    ''' <param name="vstrDataSource">Sorgente dati (se solitario file di database)</param>
    ''' <param name="vstrUser">User IDl</param>
    ''' <param name="vstrPassword">Password</param>
    ''' <param name="rstrMsg">Messaggio di Errore</param>
    ''' <returns>daoNormal o daoError</returns>
    ''' <remarks></remarks>
    Public Function EcDatabase(ByRef rconDati As OleDbConnection, _
        ByVal vstrProvider As String, _
        ByVal vstrDataSource As String, _
        ByVal vstrUser As String, _
        ByVal vstrPassword As String, _
        ByRef rstrMsg As String) As eDataErr

        Return EcDatabase(rconDati, vstrProvider, vstrDataSource, _
            vstrUser, vstrPassword, rstrMsg, False)
    End Function

    ''' <summary>
    ''' Crea/Apre il file database OLEDB
    ''' </summary>
    ''' <param name="rconDati">Oggetto Connection Database</param>
    ''' <param name="vstrProvider">Microsoft.Jet.OLEDB.4.0, Microsoft.Jet.OLEDB.3.51,
    ''' Microsoft.ACE.OLEDB.4.0, Microsoft.ACE.OLEDB.3.51, SQLOLEDB, SQLNCLI10...</param>
    ''' <param name="vstrDataSource">Sorgente dati (se solitario file di database)</param>
    ''' <param name="vstrUser">User IDl</param>
    ''' <param name="vstrPassword">Password</param>
    ''' <param name="rstrMsg">Messaggio di Errore</param>
    ''' <param name="vblnInitOnly">Inizializza soltanto connection string (senza apertura file) </param>
    ''' <returns>daoNormal o daoError</returns>
    ''' <remarks></remarks>
    Public Function EcDatabase(ByRef rconDati As OleDbConnection, _
        ByVal vstrProvider As String, _
        ByVal vstrDataSource As String, _
        ByVal vstrUser As String, _
        ByVal vstrPassword As String, _
        ByRef rstrMsg As String, _
        ByVal vblnInitOnly As Boolean) As eDataErr
        Dim strConnectionString As String
        Dim enumTmp As eDataErr

        strConnectionString = String.Empty

        ' Builds a string of the form Provider=...;Data Source=..., then adds the user and
        ' password parts when they are given.
        strConnectionString = _
            "Provider=" & vstrProvider & _
            ";Data Source=" & vstrDataSource
        ' Length is read directly, so vstrUser and vstrPassword must not be Nothing. Pass the
        ' empty string to leave them out.
        If vstrUser.Length > 0 Then
            strConnectionString += ";User Id=" & vstrUser
        End If
        If vstrPassword.Length > 0 Then
            strConnectionString += ";"
            ' Jet and ACE take the database password under the Jet OLEDB: prefix, and the SQL
            ' Server Compact OLE DB provider takes it under SSCE:. The SQL Server providers take
            ' Password=, and any other provider gets a plain Database Password=. The match is on
            ' dotted parts, so Microsoft.ACE.OLEDB.12.0 qualifies.
            If vstrProvider.ToUpper.Contains(".JET.") Or _
                    vstrProvider.ToUpper.Contains(".ACE.") Then
                strConnectionString += "Jet OLEDB:Database Password=" & vstrPassword
            ElseIf vstrProvider.ToUpper.Contains(".SQLSERVER.CE.") Then
                strConnectionString += "SSCE:Database Password=" & vstrPassword
            ElseIf vstrProvider.ToUpper.StartsWith("SQLOLEDB") Or _
                    vstrProvider.ToUpper.StartsWith("SQLNCLI") Then
                strConnectionString += "Password=" & vstrPassword
            Else
                strConnectionString += "Database Password=" & vstrPassword
            End If
        End If

        enumTmp = eDataErr.daoError
        rstrMsg = ""

        Try
            ' ADO.NET does not allow the connection string to change while the connection is open,
            ' so the connection must be closed first. The failure comes back as daoError.
            rconDati.ConnectionString = strConnectionString

            ' With vblnInitOnly only the connection string is set. daoNormal then says nothing
            ' about whether the file can be opened.
            If Not vblnInitOnly Then
                rconDati.Open()
            End If

            enumTmp = eDataErr.daoNormal
        Catch ex As Exception
            rstrMsg = EcErr(Err)
            ' The data source is added to the message only when EcErr returned text.
            If rstrMsg <> "" Then
                rstrMsg = rstrMsg & vbCr & vstrDataSource
            End If
        End Try

        EcDatabase = enumTmp

    End Function

    ''' <summary>
    ''' Crea/Apre il file database SQLCE
    ''' </summary>
    ''' <param name="rconDati">Oggetto Connection Database</param>
    ''' <param name="vstrDataSource">Sorgente dati (se solitario file di database)</param>
    ''' <param name="vstrPassword">Password</param>
    ''' <param name="rstrMsg">Messaggio di Errore</param>
    ''' <param name="vblnInitOnly">Inizializza soltanto connection string (senza apertura file) </param>
    ''' <returns>daoNormal o daoError</returns>
    ''' <remarks></remarks>
    Public Function EcDatabase(ByRef rconDati As SqlCeConnection, _
        ByVal vstrDataSource As String, _
        ByVal vstrPassword As String, _
        ByRef rstrMsg As String, _
        ByVal vblnInitOnly As Boolean) As eDataErr
        Dim strConnectionString As String
        Dim enumTmp As eDataErr

        strConnectionString = String.Empty

        strConnectionString = _
            "Data Source=" & vstrDataSource
        If vstrPassword.Length > 0 Then
            strConnectionString += ";Password=" & vstrPassword
        End If

        enumTmp = eDataErr.daoError
        rstrMsg = ""

        Try
            rconDati.ConnectionString = strConnectionString

            If Not vblnInitOnly Then
                rconDati.Open()
            End If

            enumTmp = eDataErr.daoNormal
        Catch ex As Exception
            rstrMsg = EcErr(Err)
            If rstrMsg <> "" Then
                rstrMsg = rstrMsg & vbCr & vstrDataSource
            End If
        End Try

        Return enumTmp

    End Function

	''' <summary>
	''' Crea/Apre il file database SQLCE
	''' </summary>
	''' <param name="rconDati">Oggetto Connection Database</param>
	''' <param name="vstrDataSource">Sorgente dati (se solitario file di database)</param>
	''' <param name="vstrPassword">Password</param>
	''' <param name="rstrMsg">Messaggio di Errore</param>
	''' <returns>daoNormal o daoError</returns>
	''' <remarks></remarks>
    Public Function EcDatabase(ByRef rconDati As SqlCeConnection, _
        ByVal vstrDataSource As String, _
        ByVal vstrPassword As String, _
        ByRef rstrMsg As String) As eDataErr

        Return EcDatabase(rconDati, _
            vstrDataSource, vstrPassword, _
            rstrMsg, False)

    End Function

    ''' <summary>
    ''' Create/Open SQLite Database
    ''' </summary>
    ''' <param name="rconDati">Database Connection Object</param>
    ''' <param name="vstrDataSource">Data Source</param>
    ''' <param name="vstrPassword">Password</param>
    ''' <param name="rstrMsg">Error Message</param>
    ''' <param name="vblnInitOnly">Initialize only (no file opening) </param>
    ''' <returns>daoNormal o daoError</returns>
    ''' <remarks></remarks>
    Public Function EcDatabase(ByRef rconDati As SQLiteConnection, _
        ByVal vstrDataSource As String, _
        ByVal vstrPassword As String, _
        ByRef rstrMsg As String, _
        ByVal vblnInitOnly As Boolean) As eDataErr
        Dim strConnectionString As String
        Dim enumTmp As eDataErr

        enumTmp = eDataErr.daoError

        strConnectionString = String.Empty

        strConnectionString = _
            "Data Source=" & vstrDataSource
        If vstrPassword.Length > 0 Then
            strConnectionString += ";Password=" & vstrPassword
        End If
        ' Version=3 is always appended, after the optional password.
        strConnectionString += ";Version=3;"

        rstrMsg = ""

        Try
            rconDati.ConnectionString = strConnectionString

            If Not vblnInitOnly Then
                rconDati.Open()
            End If

            enumTmp = eDataErr.daoNormal

        Catch ex As Exception
            ' The SQLite variant builds its message from the exception and uses CR+LF before the
            ' data source. The OLE DB and SqlCe variants use a single CR.
            rstrMsg = ex.Message & vbCrLf & vstrDataSource
            enumTmp = eDataErr.daoError
        End Try

        EcDatabase = enumTmp
    End Function

    ''' <summary>
    ''' Create/Open SQLite Database
    ''' </summary>
    ''' <param name="rconDati">Database Connection Object</param>
    ''' <param name="vstrDataSource">Data Source</param>
    ''' <param name="vstrPassword">Password</param>
    ''' <param name="rstrMsg">Error Message</param>
    ''' <returns>daoNormal o daoError</returns>
    ''' <remarks></remarks>
    Public Function EcDatabase(ByRef rconDati As SQLiteConnection, _
        ByVal vstrDataSource As String, _
        ByVal vstrPassword As String, _
        ByRef rstrMsg As String) As eDataErr

        Return EcDatabase(rconDati, vstrDataSource, vstrPassword, rstrMsg, False)
    End Function

	''' <summary>
	''' Esegue la Query di Estrazione dati e restituisce un DataReader
	''' </summary>
	''' <param name="rdrDato">Recordset convertito in DataTableReader</param>
	''' <param name="vstrSql">Query di Estrazione Dati</param>
	''' <param name="vstrFilePath">Percorso file database .mdb/.ecg</param>
	''' <param name="rstrMsg">Messaggio di Errore</param>
	''' <param name="vstrPassword">Password file database .mdb/.ecg</param>
	''' <param name="vstrProvider">Microsoft.ACE.OLEDB.12.0</param>
	''' <returns>eDbNormale, eDbVuoto, eDbErrore</returns>
	''' <remarks></remarks>
    Public Function EcForwardOnly(ByRef rdrDato As DataTableReader, _
        ByVal vstrSql As String, _
        ByRef vstrFilePath As String, _
        ByRef rstrMsg As String, _
        Optional ByVal vstrPassword As String = "", _
        Optional ByVal vstrProvider As String = "Microsoft.ACE.OLEDB.12.0") As eDataErr
        Dim dtDati As DataTable
        Dim enumTmp As eDataErr

        dtDati = Nothing
        enumTmp = EcForwardOnly(dtDati, vstrSql, vstrFilePath, _
            rstrMsg, vstrPassword, vstrProvider)
        ' rdrDato is set for both daoNormal and daoEmpty. On error it keeps whatever value
        ' it had.
        If enumTmp <> eDataErr.daoError Then
            rdrDato = dtDati.CreateDataReader
        End If

        Return enumTmp
    End Function

    ''' <summary>
    ''' Esegue la Query di Estrazione dati e restituisce un DataTable
    ''' </summary>
    ''' <param name="rdtDato">Recordset adattato in DataTable</param>
    ''' <param name="vstrSql">Query di Estrazione Dati</param>
    ''' <param name="vstrFilePath">Persorso file database .mdb/.ecg</param>
    ''' <param name="rstrMsg">Messaggio di Errore</param>
    ''' <param name="vstrPassword">Password file database .mdb/.ecg</param>
    ''' <param name="vstrProvider">Microsoft.ACE.OLEDB.12.0</param>
    ''' <returns>eDbNormale, eDbVuoto, eDbErrore</returns>
    ''' <remarks></remarks>
    Public Function EcForwardOnly(ByRef rdtDato As DataTable, _
        ByVal vstrSql As String, _
        ByVal vstrFilePath As String, _
        ByRef rstrMsg As String, _
        Optional ByVal vstrPassword As String = "", _
        Optional ByVal vstrProvider As String = "Microsoft.ACE.OLEDB.12.0") As eDataErr

        Try
            Dim pPath As String
            Dim pArgs As String
            Dim pProcess As Process

            rstrMsg = ""

            ' The SQL travels inside a double-quoted command-line argument, so its own double
            ' quotes are replaced by the %DBL_QTS% token.
            vstrSql = vstrSql.Replace("""", "%DBL_QTS%")

            pPath = EcSystem.AddSlash(Application.StartupPath) & "EcSql.exe"

            If File.Exists(pPath) Then
                pProcess = New Process()
                Using pProcess
                pProcess.StartInfo.FileName = pPath

                ' The argument order is database path, SQL, provider, password, each in double
                ' quotes.
                pArgs = """" & vstrFilePath & """" & " " & _
                        """" & vstrSql & """" & " " & _
                        """" & vstrProvider & """" & " " & _
                        """" & vstrPassword & """"

                pProcess.StartInfo.Arguments = pArgs
                pProcess.StartInfo.UseShellExecute = False
                pProcess.StartInfo.CreateNoWindow = True
                pProcess.StartInfo.RedirectStandardOutput = True
                pProcess.Start()

                ' The wait lasts at most 60 seconds (60000 ms). A helper still running after that
                ' is killed, and the call reports a timeout.
                pProcess.WaitForExit(60000)
                If pProcess.HasExited Then
                    Dim strResult As String
                    strResult = pProcess.StandardOutput.ReadToEnd
                    If strResult.StartsWith("ERROR") Then
                        rstrMsg = "EcSql.exe error: " & strResult
                        Return eDataErr.daoError
                    Else
                        Dim pSplit() As String
                        ' The first path holds the XML schema and the second holds the data.
                        pSplit = strResult.Split({"|"}, StringSplitOptions.None)
                        rdtDato = New DataTable("MyTable")
                        ' A DataTable cannot infer its columns from XML data, so the schema must
                        ' be read before ReadXml.
                        rdtDato.ReadXmlSchema(pSplit(0))
                        rdtDato.ReadXml(pSplit(1))
                        ' Both files are removed after loading, so the caller never sees them.
                        File.Delete(pSplit(0))
                        File.Delete(pSplit(1))

                        ' A query that ran but returned no rows gives daoEmpty and still an
                        ' empty, typed table.
                        If rdtDato.Rows.Count > 0 Then
                            Return eDataErr.daoNormal
                        Else
                            Return eDataErr.daoEmpty
                        End If
                    End If
                Else
                    pProcess.Kill()
                    rstrMsg = "Timeout error"
                    Return eDataErr.daoError
                End If
                End Using

            Else
                rstrMsg = "EcSql.exe file not found"
                Return eDataErr.daoError
            End If

        Catch ex As Exception
            rstrMsg = ex.Message
            Return eDataErr.daoError
        End Try

    End Function

    Public Function EcForwardOnly(ByRef robjDataReader As DbDataReader, _
        ByVal vstrSql As String, _
        ByRef robjConnection As DbConnection, _
        ByRef rstrMsg As String, _
        ByVal vobjTr As DbTransaction) As eDataErr
        Dim enumTmp As eDataErr

        enumTmp = eDataErr.daoNormal

        If Not robjConnection Is Nothing Then
            If TypeOf robjConnection Is OleDbConnection Then
                enumTmp = EcForwardOnlyInternalOLEDB(robjDataReader, vstrSql, robjConnection, rstrMsg, vobjTr)
            Else
                If IsSqlCeNativeConnection(robjConnection) Then
                    enumTmp = EcForwardOnlyInternalSQLCE(robjDataReader, vstrSql, robjConnection, rstrMsg, vobjTr)
                ElseIf IsSQLiteConnection(robjConnection) Then
                    enumTmp = EcForwardOnlyInternalSQLITE(robjDataReader, vstrSql, robjConnection, rstrMsg, vobjTr)
                Else
                    rstrMsg = String.Format(My.Resources.strDataErr01, robjConnection.ToString)
                    enumTmp = eDataErr.daoError
                End If
            End If
        Else
            rstrMsg = My.Resources.strDataErr02
            enumTmp = eDataErr.daoError
        End If

        Return enumTmp
    End Function

    Public Function EcForwardOnly(ByRef robjDataReader As DbDataReader, _
        ByVal vstrSql As String, _
        ByRef robjConnection As DbConnection, _
        ByRef rstrMsg As String) As eDataErr
        Dim enumTmp As eDataErr

        enumTmp = eDataErr.daoNormal

        If Not robjConnection Is Nothing Then
            If TypeOf robjConnection Is OleDbConnection Then
                enumTmp = EcForwardOnlyInternalOLEDB(robjDataReader, vstrSql, robjConnection, rstrMsg)
            Else
                If IsSqlCeNativeConnection(robjConnection) Then
                    enumTmp = EcForwardOnlyInternalSQLCE(robjDataReader, vstrSql, robjConnection, rstrMsg)
                ElseIf IsSQLiteConnection(robjConnection) Then
                    enumTmp = EcForwardOnlyInternalSQLITE(robjDataReader, vstrSql, robjConnection, rstrMsg)
                Else
                    rstrMsg = String.Format(My.Resources.strDataErr01, robjConnection.ToString)
                    enumTmp = eDataErr.daoError
                End If
            End If
        Else
            rstrMsg = My.Resources.strDataErr02
            enumTmp = eDataErr.daoError
        End If

        Return enumTmp
    End Function

	''' <summary>
	''' Esegue la Query di Estrazione dati e restituisce un DataReader
	''' </summary>
	''' <param name="rdaoDato">DataReader che contiene i dati</param>
	''' <param name="vstrSql">Query di Estrazione Dati</param>
	''' <param name="rconDati">Oggetto Connessione Database</param>
	''' <param name="rstrMsg">Messaggio di Errore</param>
	''' <returns>eDbNormale, eDbVuoto, eDbErrore</returns>
	''' <remarks></remarks>
    Public Function EcForwardOnly(ByRef rdaoDato As OleDbDataReader, _
        ByVal vstrSql As String, _
        ByRef rconDati As OleDbConnection, _
        ByRef rstrMsg As String) As eDataErr

        ' The typed Nothing selects the overload that takes an OleDbTransaction.
        Return EcForwardOnly(rdaoDato, vstrSql, rconDati, rstrMsg, DirectCast(Nothing, OleDbTransaction))

    End Function

    ''' <summary>
    ''' Esegue la Query di Estrazione dati e restituisce un DataReader
    ''' </summary>
    ''' <param name="rdaoDato">DataReader che contiene i dati</param>
    ''' <param name="vstrSql">Query di Estrazione Dati</param>
    ''' <param name="rconDati">Oggetto Connessione Database</param>
    ''' <param name="rstrMsg">Messaggio di Errore</param>
    ''' <param name="vobjTr">Oggetto Transazione</param>
    ''' <returns>eDbNormale, eDbVuoto, eDbErrore</returns>
    ''' <remarks></remarks>
    Public Function EcForwardOnly(ByRef rdaoDato As OleDbDataReader, _
        ByVal vstrSql As String, _
        ByRef rconDati As OleDbConnection, _
        ByRef rstrMsg As String, _
        ByVal vobjTr As OleDbTransaction) As eDataErr
        Dim cmdSelect As OleDbCommand
        Dim enumTmp As eDataErr

        ' With handling off, an error while building the command reaches the caller. Only a
        ' failing ExecuteReader becomes a message.
        On Error GoTo 0

        If vobjTr Is Nothing Then
            cmdSelect = New OleDbCommand(vstrSql, rconDati)
        Else
            cmdSelect = New OleDbCommand(vstrSql, rconDati, vobjTr)
        End If

        enumTmp = eDataErr.daoError
        rstrMsg = ""

        On Error Resume Next
        ' The reader is left open for the caller, who closes it, for example with EcObjClose. If
        ' ExecuteReader fails, rdaoDato is not reassigned.
        rdaoDato = cmdSelect.ExecuteReader
        rstrMsg = EcErr(Err)
        On Error GoTo 0

        If rstrMsg = "" Then
            If rdaoDato.HasRows Then
                enumTmp = eDataErr.daoNormal
            Else
                enumTmp = eDataErr.daoEmpty
            End If
        Else
            rstrMsg = rstrMsg & vbCr & vstrSql
        End If

        EcForwardOnly = enumTmp
    End Function

	''' <summary>
	''' Esegue la Query di Estrazione dati e restituisce un DataReader
	''' </summary>
	''' <param name="rdaoDato">DataReader che contiene i dati SqlCe</param>
	''' <param name="vstrSql">Query di Estrazione Dati</param>
	''' <param name="rconDati">Oggetto Connessione Database SqlCe</param>
	''' <param name="rstrMsg">Messaggio di Errore</param>
	''' <returns>eDbNormale, eDbVuoto, eDbErrore</returns>
	''' <remarks></remarks>
    Public Function EcForwardOnly(ByRef rdaoDato As SqlCeDataReader, _
        ByVal vstrSql As String, _
        ByRef rconDati As SqlCeConnection, _
        ByRef rstrMsg As String) As eDataErr

        Return EcForwardOnly(rdaoDato, vstrSql, rconDati, rstrMsg, DirectCast(Nothing, SqlCeTransaction))

    End Function

	''' <summary>
	''' Esegue la Query di Estrazione dati e restituisce un DataReader
	''' </summary>
	''' <param name="rdaoDato">DataReader che contiene i dati SqlCe</param>
	''' <param name="vstrSql">Query di Estrazione Dati</param>
	''' <param name="rconDati">Oggetto Connessione Database SqlCe</param>
	''' <param name="rstrMsg">Messaggio di Errore</param>
	''' <param name="vobjTr">Oggetto Transazione SqlCe</param>
	''' <returns>eDbNormale, eDbVuoto, eDbErrore</returns>
	''' <remarks></remarks>
    Public Function EcForwardOnly(ByRef rdaoDato As SqlCeDataReader, _
        ByVal vstrSql As String, _
        ByRef rconDati As SqlCeConnection, _
        ByRef rstrMsg As String, _
        ByVal vobjTr As SqlCeTransaction) As eDataErr
        Dim cmdSelect As SqlCeCommand
        Dim enumTmp As eDataErr

        On Error GoTo 0

        If vobjTr Is Nothing Then
            cmdSelect = New SqlCeCommand(vstrSql, rconDati)
        Else
            cmdSelect = New SqlCeCommand(vstrSql, rconDati, vobjTr)
        End If

        enumTmp = eDataErr.daoError
        rstrMsg = ""

        On Error Resume Next
        rdaoDato = cmdSelect.ExecuteReader
        rstrMsg = EcErr(Err)
        On Error GoTo 0

        If rstrMsg = "" Then
            ' Success always gives daoNormal here, even when the query returns no rows. Callers
            ' must call Read to find out whether rows exist.
            enumTmp = eDataErr.daoNormal
        Else
            rstrMsg = rstrMsg & vbCr & vstrSql
        End If

        EcForwardOnly = enumTmp
    End Function


	''' <summary>
	''' Esegue la Query e restituisce un DataReader
	''' </summary>
	''' <param name="rdaoDato">DataReader che contiene i dati SQLite</param>
	''' <param name="vstrSql">Query SQL</param>
	''' <param name="rconDati">Oggetto Connessione Database SQLite</param>
	''' <param name="rstrMsg">Messaggio di Errore</param>
	''' <returns>eDbNormale, eDbVuoto, eDbErrore</returns>
	''' <remarks></remarks>
    Public Function EcForwardOnly(ByRef rdaoDato As SQLiteDataReader, _
        ByVal vstrSql As String, _
        ByRef rconDati As SQLiteConnection, _
        ByRef rstrMsg As String) As eDataErr

        Return EcForwardOnly(rdaoDato, vstrSql, rconDati, rstrMsg, DirectCast(Nothing, SQLiteTransaction))

    End Function

	''' <summary>
	''' Esegue la Query e restituisce un DataReader
	''' </summary>
	''' <param name="rdaoDato">DataReader che contiene i dati SQLite</param>
	''' <param name="vstrSql">Query di Estrazione Dati</param>
	''' <param name="rconDati">Oggetto Connessione Database SQLite</param>
	''' <param name="rstrMsg">Messaggio di Errore</param>
	''' <param name="vobjTr">Oggetto Transazione SQLite</param>
	''' <returns>eDbNormale, eDbVuoto, eDbErrore</returns>
	''' <remarks></remarks>
    Public Function EcForwardOnly(ByRef rdaoDato As SQLiteDataReader, _
        ByVal vstrSql As String, _
        ByRef rconDati As SQLiteConnection, _
        ByRef rstrMsg As String, _
        ByVal vobjTr As SQLiteTransaction) As eDataErr
        Dim enumTmp As eDataErr
        Dim cmdSelect As SQLiteCommand

        enumTmp = eDataErr.daoError

        ' Unlike the OLE DB and SqlCe variants, building the command is inside the Try as well.
        ' Any failure returns daoError with the SQL appended.
        Try
            rstrMsg = ""

            If vobjTr Is Nothing Then
                cmdSelect = New SQLiteCommand(vstrSql, rconDati)
            Else
                cmdSelect = New SQLiteCommand(vstrSql, rconDati, vobjTr)
            End If

            rdaoDato = cmdSelect.ExecuteReader

            If rdaoDato.HasRows Then
                enumTmp = eDataErr.daoNormal
            Else
                enumTmp = eDataErr.daoEmpty
            End If

        Catch ex As Exception
            rstrMsg = ex.Message & vbCrLf & vstrSql
        End Try

        EcForwardOnly = enumTmp

    End Function

	''' <summary>
	''' Esegue la Query sul database .mdb/.ecg e restituisce le righe interessate
	''' </summary>
	''' <param name="vstrFilePath">Percorso file database .mdb/.ecg</param>
	''' <param name="vstrSql">Query SQL di tipo Insert, Update, Delete</param>
	''' <param name="vlngAff">Numero di Righe Aggiornate</param>
	''' <param name="vstrPassword">Password file database .mdb/.ecg</param>
	''' <param name="vstrProvider">Microsoft.ACE.OLEDB.12.0</param>
	''' <returns>stringa vuota se nessun errore altrimenti messaggio di errore</returns>
	''' <remarks></remarks>
	Public Function EcSqlExec(ByVal vstrFilePath As String, ByVal vstrSql As String, ByRef vlngAff As Integer, _
			Optional ByVal vstrPassword As String = "", Optional ByVal vstrProvider As String = "Microsoft.ACE.OLEDB.12.0") As String
		Dim strErr As String

		Try
			Dim pPath As String
			Dim pArgs As String
			Dim pProcess As Process

			' The double quotes are replaced by the same token as in EcForwardOnly, because the
			' SQL travels inside a quoted argument.
			vstrSql = vstrSql.Replace("""", "%DBL_QTS%")

			pPath = EcSystem.AddSlash(Application.StartupPath) & "EcSql.exe"

			If File.Exists(pPath) Then
				pProcess = New Process()
				Using pProcess
				pProcess.StartInfo.FileName = pPath
				pArgs = """" & vstrFilePath & """" & " " & _
						"""" & vstrSql & """" & " " & _
						"""" & vstrProvider & """" & " " & _
						"""" & vstrPassword & """"
				pProcess.StartInfo.Arguments = pArgs
				pProcess.StartInfo.UseShellExecute = False
				pProcess.StartInfo.CreateNoWindow = True
				pProcess.StartInfo.RedirectStandardOutput = True
				pProcess.Start()

				' A helper still running after 60 seconds is killed, and the call returns the
				' timeout message.
				pProcess.WaitForExit(60000)
				If pProcess.HasExited Then
					Dim strResult As String
					strResult = pProcess.StandardOutput.ReadToEnd
					If strResult.StartsWith("ERROR") Then
						vlngAff = 0
						strErr = "EcSql.exe error: " & strResult
					Else
						If IsNumeric(strResult) Then
							vlngAff = Integer.Parse(strResult)
						End If
						strErr = ""
					End If
				Else
					pProcess.Kill()
					strErr = "Timeout error"
				End If
				End Using

			Else
				strErr = "EcSql.exe file not found"
			End If


		Catch ex As Exception
			strErr = ex.Message
		End Try

		Return strErr
	End Function

    ''' <summary>
    ''' Esegue la Query sul database e restituisce le righe interessate
    ''' </summary>
    ''' <param name="rconDati">Oggetto Connessione</param>
    ''' <param name="vstrSql">Query SQL di tipo Insert, Update, Delete</param>
    ''' <param name="vlngAff">Numero di Righe Aggiornate</param>
    ''' <returns>stringa vuota se nessun errore altrimenti messaggio di errore</returns>
    ''' <remarks></remarks>
    Public Function EcSqlExec(ByRef rconDati As DbConnection, _
        ByVal vstrSql As String, ByVal vlngAff As Integer, _
        ByVal vTrans As DbTransaction, _
        ByVal vobjCmd As DbCommand) As String
        ' vlngAff is the expected row count and is passed by value, so it is never written back. A
        ' value of 0 or less skips the check.
        Dim strEcSqlExec As String

        strEcSqlExec = ""

        If Not rconDati Is Nothing Then
            If TypeOf rconDati Is OleDbConnection Then
                ' An OLE DB connection runs here only when the command carries no parameters. With
                ' parameters, OLE DB fails both later tests, because each one excludes
                ' OleDbConnection, and the call returns strDataErr01 without running the SQL.
                If vobjCmd Is Nothing OrElse vobjCmd.Parameters.Count = 0 Then
                    strEcSqlExec = EcSqlExecInternalOLEDB(rconDati, vstrSql, vlngAff, vTrans)
                    Return strEcSqlExec
                End If
            End If
            If IsSqlCeNativeConnection(rconDati) Then
                strEcSqlExec = EcSqlExecInternalSQLCE(rconDati, vstrSql, vlngAff, vTrans, vobjCmd)
            ElseIf IsSQLiteConnection(rconDati) Then
                strEcSqlExec = EcSqlExecInternalSQLITE(rconDati, vstrSql, vlngAff, vTrans, vobjCmd)
            Else
                strEcSqlExec = String.Format(My.Resources.strDataErr01 _
                    , rconDati.ToString)
            End If
        Else
            strEcSqlExec = My.Resources.strDataErr02
        End If

        Return strEcSqlExec
    End Function

    ''' <summary>
    ''' Esegue la Query sul database e restituisce le righe interessate
    ''' </summary>
    ''' <param name="rconDati">Oggetto Connessione</param>
    ''' <param name="vstrSql">Query SQL di tipo Insert, Update, Delete</param>
    ''' <param name="vlngAff">Numero di Righe Aggiornate</param>
    ''' <returns>stringa vuota se nessun errore altrimenti messaggio di errore</returns>
    ''' <remarks></remarks>
    Public Function EcSqlExec(ByRef rconDati As DbConnection, _
        ByVal vstrSql As String, ByVal vlngAff As Integer, _
        ByVal vobjCmd As DbCommand) As String
        Dim strEcSqlExec As String

        strEcSqlExec = ""

        If Not rconDati Is Nothing Then
            If TypeOf rconDati Is OleDbConnection Then
                ' The same rule applies: parameters on an OLE DB command lead to strDataErr01 and
                ' no execution.
                If vobjCmd Is Nothing OrElse vobjCmd.Parameters.Count = 0 Then
                    strEcSqlExec = EcSqlExecInternalOLEDB(rconDati, vstrSql, vlngAff)
                    Return strEcSqlExec
                End If
            End If
            If IsSqlCeNativeConnection(rconDati) Then
                strEcSqlExec = EcSqlExecInternalSQLCE(rconDati, vstrSql, vlngAff, vobjCmd)
            ElseIf IsSQLiteConnection(rconDati) Then
                strEcSqlExec = EcSqlExecInternalSQLITE(rconDati, vstrSql, vlngAff, vobjCmd)
            Else
                strEcSqlExec = String.Format(My.Resources.strDataErr01 _
                    , rconDati.ToString)
            End If
        Else
            strEcSqlExec = My.Resources.strDataErr02
        End If

        Return strEcSqlExec
    End Function

    ''' <summary>
    ''' Esegue la Query sul database e restituisce le righe interessate
    ''' </summary>
    ''' <param name="rconDati">Oggetto Connessione</param>
    ''' <param name="vstrSql">Query SQL di tipo Insert, Update, Delete</param>
    ''' <param name="vlngAff">Numero di Righe Aggiornate</param>
    ''' <returns>stringa vuota se nessun errore altrimenti messaggio di errore</returns>
    ''' <remarks></remarks>
    Public Function EcSqlExec(ByRef rconDati As DbConnection, _
        ByVal vstrSql As String, ByVal vlngAff As Integer) As String
        Dim strEcSqlExec As String

        strEcSqlExec = ""

        If Not rconDati Is Nothing Then
            If TypeOf rconDati Is OleDbConnection Then
                strEcSqlExec = EcSqlExecInternalOLEDB(rconDati, vstrSql, vlngAff)
            Else
                If IsSqlCeNativeConnection(rconDati) Then
                    strEcSqlExec = EcSqlExecInternalSQLCE(rconDati, vstrSql, vlngAff)
                ElseIf IsSQLiteConnection(rconDati) Then
                    strEcSqlExec = EcSqlExecInternalSQLITE(rconDati, vstrSql, vlngAff)
                Else
                    strEcSqlExec = String.Format(My.Resources.strDataErr01 _
                        , rconDati.ToString)
                End If
            End If
        Else
            strEcSqlExec = My.Resources.strDataErr02
        End If

        Return strEcSqlExec
    End Function

    ''' <summary>
    ''' Esegue la Query sul database e restituisce le righe interessate
    ''' </summary>
    ''' <param name="rconDati">Oggetto Connessione</param>
    ''' <param name="vstrSql">Query SQL di tipo Insert, Update, Delete</param>
    ''' <param name="vlngAff">Numero di Righe Aggiornate</param>
    ''' <param name="vTrans">Oggetto Transazione</param>
    ''' <returns>stringa vuota se nessun errore altrimenti messaggio di errore</returns>
    ''' <remarks></remarks>
    Public Function EcSqlExec(ByRef rconDati As DbConnection, _
        ByVal vstrSql As String, ByVal vlngAff As Integer, _
        ByVal vTrans As DbTransaction) As String
        Dim strErr As String

        strErr = ""

        If Not rconDati Is Nothing Then
            If TypeOf rconDati Is OleDbConnection Then
                strErr = EcSqlExecInternalOLEDB(rconDati, vstrSql, vlngAff, vTrans)
            Else
                If IsSqlCeNativeConnection(rconDati) Then
                    strErr = EcSqlExecInternalSQLCE(rconDati, vstrSql, vlngAff, vTrans)
                ElseIf IsSQLiteConnection(rconDati) Then
                    strErr = EcSqlExecInternalSQLITE(rconDati, vstrSql, vlngAff, vTrans)
                Else
                    strErr = String.Format(My.Resources.strDataErr01 _
                        , rconDati.ToString)
                End If
            End If
        Else
            strErr = My.Resources.strDataErr02
        End If

        Return strErr
    End Function


    ''' <summary>
    ''' Esegue la Query sul database e restituisce il messaggio di errore
    ''' </summary>
    ''' <param name="rconDati">Oggetto Connessione</param>
    ''' <param name="vstrSql">Query SQL di tipo Insert, Update, Delete</param>
    ''' <param name="vlngAff">Numero di Righe Aggiornate (0 per non effettuare il confronto)</param>
    ''' <returns>stringa vuota se nessun errore altrimenti messaggio di errore</returns>
    ''' <remarks></remarks>
    Public Function EcSqlExec(ByRef rconDati As OleDbConnection, _
        ByVal vstrSql As String, Optional ByVal vlngAff As Integer = 0) As String

        Return EcSqlExec(rconDati, vstrSql, vlngAff, DirectCast(Nothing, OleDbTransaction))
    End Function

	''' <summary>
	''' Esegue la Query sul database e restituisce il messaggio di errore e le Righe aggiornate
	''' </summary>
	''' <param name="rconDati">Oggetto Connessione</param>
	''' <param name="vstrSql">Query SQL di tipo Insert, Update, Delete</param>
	''' <param name="vlngAff">Numero di Righe Aggiornate (0 per non effettuare il confronto)</param>
	''' <param name="vTrans">Oggetto Transazione</param>
	''' <returns>stringa vuota se nessun errore altrimenti messaggio di errore</returns>
	''' <remarks></remarks>
    Public Function EcSqlExec(ByRef rconDati As OleDbConnection, _
        ByVal vstrSql As String, ByVal vlngAff As Integer, _
        ByVal vTrans As OleDbTransaction) As String
        Dim lngAff As Integer
        Dim strError As String
        Dim cmdManage As OleDbCommand

        strError = ""
        cmdManage = New OleDbCommand(vstrSql, rconDati)
        ' Resume Next covers both the transaction assignment and the execution. On failure lngAff
        ' stays 0, and the text from EcErr(Err) decides success: an empty text means none.
        On Error Resume Next
        If Not vTrans Is Nothing Then
            cmdManage.Transaction = vTrans
        End If
        lngAff = cmdManage.ExecuteNonQuery
        strError = EcErr(Err)
        On Error GoTo 0

        If strError = "" Then
            If lngAff <> vlngAff And vlngAff > 0 Then
                strError = ECStringFormat(My.Resources.strDataErr03 _
                    , CStr(lngAff), CStr(vlngAff), vstrSql)
            End If
        Else
            strError = strError & vbCr & vstrSql
        End If

        EcSqlExec = strError
    End Function

	''' <summary>
	''' Esegue la Query sul database e restituisce il messaggio di errore
	''' </summary>
	''' <param name="rconDati">Oggetto Connessione</param>
	''' <param name="vstrSql">Query SQL di tipo Insert, Update, Delete</param>
	''' <param name="vlngAff">Numero di Righe Aggiornate (0 per non effettuare il confronto)</param>
	''' <returns>stringa vuota se nessun errore altrimenti messaggio di errore</returns>
	''' <remarks></remarks>
    Public Function EcSqlExec(ByRef rconDati As SqlCeConnection, _
        ByVal vstrSql As String, ByVal vlngAff As Integer) As String

        Return EcSqlExec(rconDati, vstrSql, vlngAff, DirectCast(Nothing, SqlCeTransaction))

    End Function

	''' <summary>
	''' Esegue la Query sul database e restituisce il messaggio di errore e le Righe aggiornate
	''' </summary>
	''' <param name="rconDati">Oggetto Connessione</param>
	''' <param name="vstrSql">Query SQL di tipo Insert, Update, Delete</param>
	''' <param name="vlngAff">Numero di Righe Aggiornate (0 per non effettuare il confronto)</param>
	''' <param name="vTrans">Oggetto Transazione</param>
	''' <returns>stringa vuota se nessun errore altrimenti messaggio di errore</returns>
	''' <remarks></remarks>
    Public Function EcSqlExec(ByRef rconDati As SqlCeConnection, _
        ByVal vstrSql As String, ByVal vlngAff As Integer, _
        ByVal vTrans As SqlCeTransaction) As String

        Return EcSqlExec(rconDati, vstrSql, vlngAff, vTrans, DirectCast(Nothing, DbCommand))

    End Function

    ''' <summary>
    ''' Esegue la Query sul database e restituisce il messaggio di errore e le Righe aggiornate
    ''' </summary>
    ''' <param name="rconDati">Oggetto Connessione</param>
    ''' <param name="vstrSql">Query SQL di tipo Insert, Update, Delete</param>
    ''' <param name="vlngAff">Numero di Righe Aggiornate (0 per non effettuare il confronto)</param>
    ''' <param name="vobjCmd">Oggetto Command</param>
    ''' <returns>stringa vuota se nessun errore altrimenti messaggio di errore</returns>
    ''' <remarks></remarks>
    Public Function EcSqlExec(ByRef rconDati As SqlCeConnection, _
        ByVal vstrSql As String, ByVal vlngAff As Integer, _
        ByVal vobjCmd As DbCommand) As String

        Return EcSqlExec(rconDati, vstrSql, vlngAff, DirectCast(Nothing, SqlCeTransaction), vobjCmd)

    End Function

    ''' <summary>
    ''' Esegue la Query sul database e restituisce il messaggio di errore e le Righe aggiornate
    ''' </summary>
    ''' <param name="rconDati">Oggetto Connessione</param>
    ''' <param name="vstrSql">Query SQL di tipo Insert, Update, Delete</param>
    ''' <param name="vlngAff">Numero di Righe Aggiornate (0 per non effettuare il confronto)</param>
    ''' <param name="vTrans">Oggetto Transazione</param>
    ''' <param name="vobjCmd">Oggetto Command</param>
    ''' <returns>stringa vuota se nessun errore altrimenti messaggio di errore</returns>
    ''' <remarks></remarks>
    Public Function EcSqlExec(ByRef rconDati As SqlCeConnection, _
        ByVal vstrSql As String, ByVal vlngAff As Integer, _
        ByVal vTrans As SqlCeTransaction, _
        ByVal vobjCmd As DbCommand) As String
        Dim lngAff As Integer
        Dim strError As String
        Dim cFinalCmd As SqlCeCommand

        strError = ""

        ' The caller's command is reused so that its Parameters collection is kept. Its
        ' CommandType, CommandText and Connection are overwritten, so it no longer holds its
        ' previous SQL afterwards. A command of another type is ignored, and a new command without
        ' parameters is built.
        If Not vobjCmd Is Nothing AndAlso TypeOf vobjCmd Is SqlCeCommand Then
            cFinalCmd = CType(vobjCmd, SqlCeCommand)
            cFinalCmd.CommandType = CommandType.Text
            cFinalCmd.CommandText = vstrSql
            cFinalCmd.Connection = rconDati
        Else
            cFinalCmd = New SqlCeCommand(vstrSql, rconDati)
        End If
        Try
            ' The transaction is assigned inside the Try, so a transaction from another connection
            ' comes back as a message and not as an exception.
            If Not vTrans Is Nothing Then
                cFinalCmd.Transaction = vTrans
            End If
            lngAff = cFinalCmd.ExecuteNonQuery
        Catch ex As Exception
            strError = ex.Message
        End Try

        If strError = "" Then
            ' With vlngAff 3 and 2 rows affected, the result is strDataErr03 filled with 2, 3 and
            ' the SQL. A vlngAff of 0 or less skips the comparison.
            If lngAff <> vlngAff And vlngAff > 0 Then
                strError = ECStringFormat(My.Resources.strDataErr03 _
                    , CStr(lngAff), CStr(vlngAff), vstrSql)
            End If
        Else
            strError = strError & vbCr & vstrSql
        End If

        EcSqlExec = strError
    End Function

	''' <summary>
	''' Esegue la Query sul database e restituisce il messaggio di errore e le Righe aggiornate
	''' </summary>
	''' <param name="rconDati">Oggetto Connessione</param>
	''' <param name="vstrSql">Query SQL di tipo Insert, Update, Delete</param>
	''' <param name="vlngAff">Numero di Righe Aggiornate (0 per non effettuare il confronto)</param>
	''' <returns>stringa vuota se nessun errore altrimenti messaggio di errore</returns>
	''' <remarks></remarks>
    Public Function EcSqlExec(ByRef rconDati As SQLiteConnection, _
        ByVal vstrSql As String, ByVal vlngAff As Integer) As String

        Return EcSqlExec(rconDati, vstrSql, vlngAff, DirectCast(Nothing, SQLiteTransaction))

    End Function

	''' <summary>
	''' Esegue la Query sul database e restituisce il messaggio di errore e le Righe aggiornate
	''' </summary>
	''' <param name="rconDati">Oggetto Connessione</param>
	''' <param name="vstrSql">Query SQL di tipo Insert, Update, Delete</param>
	''' <param name="vlngAff">Numero di Righe Aggiornate (0 per non effettuare il confronto)</param>
	''' <param name="vTrans">Oggetto Transazione</param>
	''' <returns>stringa vuota se nessun errore altrimenti messaggio di errore</returns>
	''' <remarks></remarks>
    Public Function EcSqlExec(ByRef rconDati As SQLiteConnection, _
        ByVal vstrSql As String, ByVal vlngAff As Integer, _
        ByVal vTrans As SQLiteTransaction) As String

        Return EcSqlExec(rconDati, vstrSql, vlngAff, vTrans, DirectCast(Nothing, DbCommand))

    End Function

    ''' <summary>
    ''' Esegue la Query sul database e restituisce il messaggio di errore e le Righe aggiornate
    ''' </summary>
    ''' <param name="rconDati">Oggetto Connessione</param>
    ''' <param name="vstrSql">Query SQL di tipo Insert, Update, Delete</param>
    ''' <param name="vlngAff">Numero di Righe Aggiornate (0 per non effettuare il confronto)</param>
    ''' <param name="vobjCmd">Oggetto Command</param>
    ''' <returns>stringa vuota se nessun errore altrimenti messaggio di errore</returns>
    ''' <remarks></remarks>
    Public Function EcSqlExec(ByRef rconDati As SQLiteConnection, _
        ByVal vstrSql As String, ByVal vlngAff As Integer, _
        ByVal vobjCmd As DbCommand) As String

        Return EcSqlExec(rconDati, vstrSql, vlngAff, DirectCast(Nothing, SQLiteTransaction), vobjCmd)

    End Function

    ''' <summary>
    ''' Esegue la Query sul database e restituisce il messaggio di errore e le Righe aggiornate
    ''' </summary>
    ''' <param name="rconDati">Oggetto Connessione</param>
    ''' <param name="vstrSql">Query SQL di tipo Insert, Update, Delete</param>
    ''' <param name="vlngAff">Numero di Righe Aggiornate (0 per non effettuare il confronto)</param>
    ''' <param name="vTrans">Oggetto Transazione</param>
    ''' <param name="vobjCmd">Oggetto Command</param>
    ''' <returns>stringa vuota se nessun errore altrimenti messaggio di errore</returns>
    ''' <remarks></remarks>
    Public Function EcSqlExec(ByRef rconDati As SQLiteConnection, _
        ByVal vstrSql As String, ByVal vlngAff As Integer, _
        ByVal vTrans As SQLiteTransaction, _
        ByVal vobjCmd As DbCommand) As String
        Dim lngAff As Integer
        Dim strError As String
        Dim cFinalCmd As SQLiteCommand

        strError = ""
        ' This works like the SqlCe variant: a SQLiteCommand is reused with its parameters, its
        ' text, type and connection are replaced, and any other command is ignored.
        If Not vobjCmd Is Nothing AndAlso TypeOf vobjCmd Is SQLiteCommand Then
            cFinalCmd = CType(vobjCmd, SQLiteCommand)
            cFinalCmd.CommandType = CommandType.Text
            cFinalCmd.CommandText = vstrSql
            cFinalCmd.Connection = rconDati
        Else
            cFinalCmd = New SQLiteCommand(vstrSql, rconDati)
        End If

        Try
            If Not vTrans Is Nothing Then
                cFinalCmd.Transaction = vTrans
            End If
            lngAff = cFinalCmd.ExecuteNonQuery
        Catch ex As Exception
            strError = ex.Message
        End Try

        If strError = "" Then
            ' The expected count is checked only when it is positive. A mismatch is reported with
            ' both counts and the SQL.
            If lngAff <> vlngAff And vlngAff > 0 Then
                strError = ECStringFormat(My.Resources.strDataErr03 _
                    , CStr(lngAff), CStr(vlngAff), vstrSql)
            End If
        Else
            strError = strError & vbCr & vstrSql
        End If

        Return strError
    End Function

    ''' <summary>
    ''' Restituisce il primo campo del dataset oppure Nothing
    ''' </summary>
    ''' <remarks></remarks>
    Public Function SqlField(ByVal vconData As DbConnection, _
            ByVal vstrSql As String, _
            ByVal vintField As Short, _
            ByVal vintType As VariantType, _
            ByVal vobjTr As DbTransaction) As Object

        If Not vconData Is Nothing Then
            If TypeOf vconData Is OleDbConnection Then
                Return SqlFieldInternalOLEDB(vconData, vstrSql, vintField, vintType, vobjTr)
            Else
                If IsSqlCeNativeConnection(vconData) Then
                    Return SqlFieldInternalSQLCE(vconData, vstrSql, vintField, vintType, vobjTr)
                ElseIf IsSQLiteConnection(vconData) Then
                    Return SqlFieldInternalSQLITE(vconData, vstrSql, vintField, vintType, vobjTr)
                End If
            End If
        End If

        Return Convert.DBNull

    End Function

    ''' <summary>
    ''' Restituisce il primo campo del dataset oppure Nothing
    ''' </summary>
    ''' <remarks></remarks>
    Public Function SqlField(ByVal vconData As DbConnection, _
            ByVal vstrSql As String, _
            Optional ByVal vintField As Short = 0, _
            Optional ByVal vintType As VariantType = VariantType.String) As Object

        Return SqlField(vconData, vstrSql, vintField, vintType, DirectCast(Nothing, DbTransaction))

    End Function

    ''' <summary>
    ''' Restituisce il primo campo del dataset oppure Nothing
    ''' </summary>
    ''' <remarks></remarks>
    Public Function SqlField(ByVal vconData As OleDbConnection, _
            ByVal vstrSql As String, _
            Optional ByVal vintField As Short = 0, _
            Optional ByVal vintType As VariantType = VariantType.String) As Object

        Return SqlField(vconData, vstrSql, vintField, vintType, DirectCast(Nothing, OleDbTransaction))

    End Function

    ''' <summary>
    ''' Restituisce il primo campo del dataset oppure Nothing
    ''' </summary>
    ''' <remarks></remarks>
    Public Function SqlField(ByVal vconData As OleDbConnection, _
        ByVal vstrSql As String, _
        ByVal vintField As Short, _
            ByVal vintType As VariantType, _
        ByVal vobjTr As OleDbTransaction) As Object
        ' Reads column vintField, a zero-based ordinal, of the first row and converts it to the
        ' requested kind. Query errors are swallowed: strError is dropped, and the value is
        ' converted as DBNull.
        Dim objValore As Object
        Dim rstTmp As OleDbDataReader
        Dim strError As String = String.Empty

        objValore = Convert.DBNull

        rstTmp = Nothing
        ' Only daoNormal leads to Read. An empty result keeps DBNull before conversion.
        If EcForwardOnly(rstTmp, vstrSql, vconData, strError, vobjTr) = eDataErr.daoNormal Then
            If rstTmp.Read Then
                objValore = rstTmp.Item(CInt(vintField))
            End If
        End If

        ' The reader is closed before the conversion, so the connection is free again whatever the
        ' conversion does.
        EcObjClose(rstTmp)

        Select Case vintType
            Case VariantType.String
                objValore = CStr(NullDef(objValore, ""))
            ' All integer kinds come back as Long and all decimal kinds as Double. Boolean comes
            ' back as the Integer 1 or 0. VariantType.Null always gives DBNull, and unlisted kinds
            ' return the raw value.
            Case VariantType.Short, VariantType.Integer, VariantType.Long, VariantType.Byte
                objValore = CLng(NullDef(objValore, 0))
            Case VariantType.Single, VariantType.Double, VariantType.Currency, VariantType.Decimal
                objValore = CDbl(NullDef(objValore, 0))
            Case VariantType.Date
                objValore = CDate(NullDef(objValore, Date.FromOADate(0)))
            Case VariantType.Null
                objValore = Convert.DBNull
            Case VariantType.Boolean
                objValore = IIf(CBool(NullDef(objValore, 0)), 1, 0)
        End Select

        Return objValore

    End Function

    ''' <summary>
    ''' Restituisce il primo campo del dataset oppure Nothing
    ''' </summary>
    ''' <remarks></remarks>
    Public Function SqlField(ByVal vconData As SqlCeConnection, _
            ByVal vstrSql As String, _
            Optional ByVal vintField As Short = 0, _
            Optional ByVal vintType As VariantType = VariantType.String) As Object

        Return SqlField(vconData, vstrSql, vintField, vintType, DirectCast(Nothing, SqlCeTransaction))

    End Function

    ''' <summary>
    ''' Restituisce il primo campo del dataset oppure Nothing
    ''' </summary>
    ''' <remarks></remarks>
    Public Function SqlField(ByVal vconData As SqlCeConnection, _
        ByVal vstrSql As String, _
        ByVal vintField As Short, _
        ByVal vintType As VariantType, _
        ByVal vobjTr As SqlCeTransaction) As Object
        Dim objValore As Object
        Dim rstTmp As SqlCeDataReader
        Dim strError As String = String.Empty

        objValore = Convert.DBNull

        rstTmp = Nothing
        ' The SqlCe variant of EcForwardOnly never reports daoEmpty, so here Read alone decides
        ' whether a row exists.
        If EcForwardOnly(rstTmp, vstrSql, vconData, strError, vobjTr) = eDataErr.daoNormal Then
            If rstTmp.Read Then
                objValore = rstTmp.Item(CInt(vintField))
            End If
        End If

        EcObjClose(rstTmp)

        Select Case vintType
            Case VariantType.String
                objValore = CStr(NullDef(objValore, ""))
            Case VariantType.Short, VariantType.Integer, VariantType.Long, VariantType.Byte
                objValore = CLng(NullDef(objValore, 0))
            Case VariantType.Single, VariantType.Double, VariantType.Currency, VariantType.Decimal
                objValore = CDbl(NullDef(objValore, 0))
            Case VariantType.Date
                objValore = CDate(NullDef(objValore, Date.FromOADate(0)))
            Case VariantType.Null
                objValore = Convert.DBNull
            Case VariantType.Boolean
                objValore = IIf(CBool(NullDef(objValore, 0)), 1, 0)
        End Select

        Return objValore

    End Function

    ''' <summary>
    ''' Restituisce il primo campo del dataset oppure Nothing
    ''' </summary>
    ''' <remarks></remarks>
    Public Function SqlField(ByVal vconData As SQLiteConnection, _
            ByVal vstrSql As String, _
            Optional ByVal vintField As Short = 0, _
            Optional ByVal vintType As VariantType = VariantType.String) As Object

        Return SqlField(vconData, vstrSql, vintField, vintType, DirectCast(Nothing, SQLiteTransaction))

    End Function

    ''' <summary>
    ''' Restituisce il primo campo del dataset oppure Nothing
    ''' </summary>
    ''' <remarks></remarks>
    Public Function SqlField(ByVal vconData As SQLiteConnection, _
        ByVal vstrSql As String, _
        ByVal vintField As Short, _
        ByVal vintType As VariantType, _
        ByVal vobjTr As SQLiteTransaction) As Object
        Dim objValore As Object
        Dim rstTmp As SQLiteDataReader
        Dim strError As String = String.Empty

        objValore = Convert.DBNull

        rstTmp = Nothing
        If EcForwardOnly(rstTmp, vstrSql, vconData, strError, vobjTr) = eDataErr.daoNormal Then
            If rstTmp.Read Then
                objValore = rstTmp.Item(CInt(vintField))
            End If
        End If

        EcObjClose(rstTmp)

        Select Case vintType
            Case VariantType.String
                objValore = CStr(NullDef(objValore, ""))
            Case VariantType.Short, VariantType.Integer, VariantType.Long, VariantType.Byte
                objValore = CLng(NullDef(objValore, 0))
            Case VariantType.Single, VariantType.Double, VariantType.Currency, VariantType.Decimal
                objValore = CDbl(NullDef(objValore, 0))
            Case VariantType.Date
                objValore = CDate(NullDef(objValore, Date.FromOADate(0)))
            Case VariantType.Null
                objValore = Convert.DBNull
            Case VariantType.Boolean
                objValore = IIf(CBool(NullDef(objValore, 0)), 1, 0)
        End Select

        Return objValore

    End Function

    ''' <summary>
    ''' Aggiunge una colonna al database, se esiste già restituisce il messaggio di errore
    ''' </summary>
    ''' <param name="vconDb">Connessione database</param>
    ''' <param name="vstrTable">Nome Tabella</param>
    ''' <param name="vstrName">Nome Colonna</param>
    ''' <param name="vintType">Tipo Colonna</param>
    ''' <param name="vintLenght">Lunghezza Colonna</param>
    ''' <param name="vblnRequired">Colonna Obbligatoria</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ColumnDbAdd(ByVal vconDb As OleDbConnection, _
        ByVal vstrTable As String, ByVal vstrName As String, _
        ByVal vintType As VariantType, _
        Optional ByVal vintLenght As Integer = 0, _
        Optional ByVal vblnRequired As Boolean = False) As String
        Dim strSql As String

        On Error GoTo L0

        ' Names are wrapped in square brackets, so Jet and ACE SQL accept spaces and reserved
        ' words. A string column of length 50 marked required gives ALTER TABLE [T] ADD COLUMN [C]
        ' VARCHAR(50) NOT NULL.
        strSql = "ALTER TABLE [" & vstrTable & "] ADD COLUMN [" & vstrName & "] "
        ColumnDbAdd = ""
        ' Switch takes the first true pair, so the order matters. A String with a positive length
        ' becomes VARCHAR, and one without a length falls through to MEMO.
        strSql += Interaction.Switch(vintType = VariantType.Short, "SHORT", _
            vintType = VariantType.Integer, "LONG", _
            vintType = VariantType.Single, "SINGLE", _
            vintType = VariantType.Double, "DOUBLE", _
            vintType = VariantType.Byte, "BYTE", _
            vintType = VariantType.Boolean, "BIT", _
            vintType = VariantType.String And vintLenght > 0, "VARCHAR", _
            vintType = VariantType.String, "MEMO").ToString
        ' The length is appended whenever it is nonzero, whatever the type.
        If vintLenght <> 0 Then
            strSql += "(" & CStr(vintLenght) & ")"
        End If
        If vblnRequired Then
            strSql += " NOT NULL"
        End If
        ' The expected count is 0 because a schema change has no affected rows to compare.
        ColumnDbAdd = _
            EcSqlExec(vconDb, strSql, 0)
        Exit Function

L0:
        ColumnDbAdd = EcErr(Err)
    End Function

    ''' <summary>
    ''' Aggiorna una colonna al database, se esiste già restituisce il messaggio di errore
    ''' </summary>
    ''' <param name="vconDb">Connessione database</param>
    ''' <param name="vstrTable">Nome Tabella</param>
    ''' <param name="vstrName">Nome Colonna</param>
    ''' <param name="vintType">Tipo Colonna</param>
    ''' <param name="vintLenght">Lunghezza Colonna</param>
    ''' <param name="vblnRequired">Colonna Obbligatoria</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ColumnDbUpd(ByVal vconDb As OleDbConnection, _
        ByVal vstrTable As String, ByVal vstrName As String, _
        ByVal vintType As VariantType, _
        Optional ByVal vintLenght As Integer = 0, _
        Optional ByVal vblnRequired As Boolean = False) As String
        Dim strSql As String

        On Error GoTo L0

        ' This uses the same type mapping as ColumnDbAdd, but never adds a NOT NULL clause.
        strSql = "ALTER TABLE [" & vstrTable & "] ALTER COLUMN [" & vstrName & "] "
        ColumnDbUpd = ""
        strSql += Interaction.Switch(vintType = VariantType.Short, "SHORT", _
            vintType = VariantType.Integer, "LONG", _
            vintType = VariantType.Single, "SINGLE", _
            vintType = VariantType.Double, "DOUBLE", _
            vintType = VariantType.Byte, "BYTE", _
            vintType = VariantType.Boolean, "BIT", _
            vintType = VariantType.String And vintLenght > 0, "VARCHAR", _
            vintType = VariantType.String, "MEMO").ToString
        If vintLenght <> 0 Then
            strSql += "(" & CStr(vintLenght) & ")"
        End If
        ColumnDbUpd = _
            EcSqlExec(vconDb, strSql, 0)
        Exit Function

L0:
        ColumnDbUpd = EcErr(Err)
    End Function

    ''' <summary>
    ''' Restituisce se è possibile usare il provider SqlCe
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CanUseSqlCeNative() As Boolean
        ' The provider object is created and disposed only as a probe. Any exception while
        ' creating it gives False instead of reaching the caller.
        Try
            NewSqlCeConnection.Dispose()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Determina se la connection è un SqlCeConnection
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsSqlCeNativeConnection(ByVal vobjCnn As DbConnection) As Boolean
        ' CanUseSqlCeNative runs before the type test. When the SqlCe provider cannot be created,
        ' IsSqlCeNativeCnnInternal is never called.
        Return (Not TypeOf vobjCnn Is OleDbConnection) AndAlso _
            CanUseSqlCeNative() AndAlso _
            IsSqlCeNativeCnnInternal(vobjCnn)
    End Function

    ''' <summary>
    ''' Determina se il command è un SqlCeCommand
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsSqlCeNativeCommand(ByVal vobjCommand As DbCommand) As Boolean
        Return (Not TypeOf vobjCommand Is OleDbCommand) AndAlso _
            CanUseSqlCeNative() AndAlso _
            IsSqlCeNativeCommandInternal(vobjCommand)
    End Function

    ''' <summary>
    ''' Crea un nuovo SqlCeConnection
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function NewSqlCeConnection() As DbConnection
        Return New SqlCeConnection()
    End Function

    Public Function NewSqlCeCommand() As DbCommand
        Return New SqlCeCommand()
    End Function

    Public Function CanUseSQLite() As Boolean
        Try
            NewSQLiteConnection.Dispose()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function IsSQLiteConnection(ByVal vobjCnn As DbConnection) As Boolean
        ' OLE DB is excluded first, then the probe runs, then the type test. Each call builds and
        ' disposes a throwaway SQLiteConnection.
        Return (Not TypeOf vobjCnn Is OleDbConnection) AndAlso _
            CanUseSQLite() AndAlso _
            IsSQLiteCnnInternal(vobjCnn)
    End Function

    Public Function IsSQLiteCommand(ByVal vobjCommand As DbCommand) As Boolean
        Return (Not TypeOf vobjCommand Is OleDbCommand) AndAlso _
            CanUseSQLite() AndAlso _
            IsSQLiteCommandInternal(vobjCommand)
    End Function

    Public Function NewSQLiteConnection() As DbConnection
        Return New SQLiteConnection()
    End Function

    Public Function NewSQLiteCommand() As DbCommand
        Return New SQLiteCommand()
    End Function

    ''' <summary>
    ''' Chiude un Recordset e alloca la memoria
    ''' </summary>
    ''' <param name="objTmp">Recordset da Chiudere</param>
    '''<remarks></remarks>
    Public Sub EcObjClose(ByRef objTmp As Object)

        ' Close is late-bound, so any object with a Close method can be passed. Errors, including
        ' those from a Nothing argument, are ignored. The parameter is ByRef, so the caller's
        ' variable ends up as Nothing.
        On Error Resume Next
        objTmp.Close()
        objTmp = Nothing

    End Sub

    ''' <summary>
    ''' Esegue la query d'azione e restituisce il numero di righe interessate
    ''' </summary>
    ''' <param name="rconDati">Connessione Database</param>
    ''' <param name="vstrSql">Query SQL</param>
    ''' <param name="rlngAff">Numero di righe interessate</param>
    ''' <returns>Messaggio di errore</returns>
    ''' <remarks></remarks>
    Public Function EcSqlExecAff(ByRef rconDati As OleDbConnection, _
        ByVal vstrSql As String, ByRef rlngAff As Integer) As String
        ' rlngAff is both input and output. On entry it is the expected count, and 0 skips the
        ' check. On return it always holds the actual count, which is 0 after an error.
        Dim lngAff As Integer
        Dim strErr As String
        Dim cmdManage As OleDbCommand

        strErr = ""
        cmdManage = New OleDbCommand(vstrSql, rconDati)
        On Error Resume Next
        lngAff = cmdManage.ExecuteNonQuery
        strErr = EcErr(Err)
        On Error GoTo 0

        If strErr = "" Then
            If lngAff <> rlngAff And rlngAff > 0 Then
                strErr = ECStringFormat(My.Resources.strDataErr03 _
                    , CStr(lngAff), CStr(rlngAff), vstrSql)
            End If
        Else
            strErr = strErr & vbCr & vstrSql
        End If

        rlngAff = lngAff
        EcSqlExecAff = strErr
    End Function

    ''' <summary>
    ''' Restituisce il comando di estrazione dei campi previsti nella griglia
    ''' </summary>
    ''' <param name="vstrGrid">Nome Griglia</param>
    ''' <param name="vconCfg">Connessione del database di Configurazione (Nicol, Proge, Spese)</param>
    ''' <param name="rstrMsg">Messaggio di Errore</param>
    ''' <returns>Comando di selezione UPD</returns>
    ''' <remarks></remarks>
    Public Function FieldSqlSel(ByVal vstrGrid As String, ByVal vconCfg As OleDbConnection, ByRef rstrMsg As String) As String
        ' Builds the column list for a grid from GridCols, following [Order]. The rows (T1, A, no
        ' alias) and (no table, B, X) give SELECT T1.A,B AS X FROM, and the caller appends the
        ' table name. When the query fails or finds no rows, the fallback SELECT Valore FROM is
        ' returned and rstrMsg is set. On success rstrMsg is not cleared.
        Dim strSql As String
        Dim rstTmp As OleDbDataReader
        Dim strRet As String
        Dim strMsg As String = ""

        rstTmp = Nothing
        ' The grid name has its quotes doubled to stay inside the SQL literal. Order is bracketed
        ' because it is an SQL keyword.
        If EcForwardOnly(rstTmp, "SELECT * FROM GridCols" & _
                " WHERE Grid='" & Replace(vstrGrid, "'", "''") & "' ORDER BY [Order]", vconCfg, strMsg) = eDataErr.daoNormal Then
            strSql = ""
            While rstTmp.Read
                strSql += ","
                If rstTmp.Item("Table").ToString <> "" Then
                    strSql += rstTmp.Item("Table").ToString & "."
                End If
                strSql += rstTmp.Item("Field").ToString
                If rstTmp.Item("Alias").ToString <> "" Then
                    strSql += " AS " & rstTmp.Item("Alias").ToString
                End If
            End While
            ' Every column was added with a leading comma, and Mid from position 2 drops the first
            ' one.
            strRet = "SELECT " & Mid(strSql, 2) & " FROM "
        Else
            rstrMsg = ECStringFormat(My.Resources.strDataErr04, _
                vstrGrid, strMsg)
            strRet = "SELECT Valore FROM "
        End If

        EcObjClose(rstTmp)

        Return strRet
    End Function

    ''' <summary>
    ''' Restituisce la selezione dati relativa al comando SQL specificato
    ''' </summary>
    ''' <param name="vstrSql">Comando SQL di estrazione</param>
    ''' <param name="vconDati">Connnessione Database</param>
    ''' <param name="rstrMsg">Messaggio di errore</param>
    ''' <returns>Tabella Selezionata</returns>
    ''' <remarks></remarks>
    Public Function LoadRows(ByVal vstrSql As String, ByVal vconDati As OleDbConnection, ByRef rstrMsg As String) As DataTable
        Dim cmdSelect As OleDbCommand
        Dim adpTabella As OleDbDataAdapter
        Dim dtTabella As DataTable

        ' Returns Nothing on error and a table, possibly empty, on success. Fill opens a closed
        ' connection itself and closes it again afterwards.
        cmdSelect = New OleDbCommand(vstrSql, vconDati)
        adpTabella = New OleDbDataAdapter
        dtTabella = New DataTable
        rstrMsg = ""

        adpTabella.SelectCommand = cmdSelect
        On Error Resume Next
        adpTabella.Fill(dtTabella)
        rstrMsg = EcErr(Err)
        On Error GoTo 0
        If rstrMsg = "" Then
            Return dtTabella
        Else
            rstrMsg = rstrMsg & vbCr & vstrSql
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Restituisce la selezione dati relativa al comando SQL specificato
    ''' </summary>
    ''' <param name="vstrSql">Comando SQL di estrazione</param>
    ''' <param name="vconDati">Connnessione Database</param>
    ''' <param name="rstrMsg">Messaggio di errore</param>
    ''' <returns>Tabella Selezionata</returns>
    ''' <remarks></remarks>
    Public Function LoadRows(ByVal vstrSql As String, ByVal vconDati As SqlCeConnection, ByRef rstrMsg As String) As DataTable
        Dim cmdSelect As SqlCeCommand
        Dim adpTabella As SqlCeDataAdapter
        Dim dtTabella As DataTable

        ' The SqlCe version follows the same contract: Nothing on error, the filled table
        ' otherwise.
        cmdSelect = New SqlCeCommand(vstrSql, vconDati)
        adpTabella = New SqlCeDataAdapter
        dtTabella = New DataTable
        rstrMsg = ""

        adpTabella.SelectCommand = cmdSelect
        On Error Resume Next
        adpTabella.Fill(dtTabella)
        rstrMsg = EcErr(Err)
        On Error GoTo 0
        If rstrMsg = "" Then
            Return dtTabella
        Else
            rstrMsg = rstrMsg & vbCr & vstrSql
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Restituisce il valore formattato per l'SQL
    ''' </summary>
    ''' <param name="vvntField">Campo</param>
    ''' <param name="vintType">Tipo specificato</param>
    ''' <returns>Formattazione SQL</returns>
    ''' <remarks></remarks>
    Public Function SqlFormatField(ByVal vvntField As Object, Optional ByVal vintType As VariantType = VariantType.Empty) As String
        ' Turns a value into SQL text. An explicit vintType overrides the runtime type, so the
        ' string 12 passed as Integer comes out as a bare number. Types not listed give the empty
        ' string. This includes Nothing passed without a type, because VarType reports it as
        ' Object.
        Dim strTmp As String
        Dim intType As VariantType

        strTmp = ""
        intType = vintType
        If vintType = VariantType.Empty Then
            intType = VarType(vvntField)
        End If
        Select Case intType
            Case VariantType.String, VariantType.Char
                vvntField = NullDef(vvntField, "")
                ' Text that is already a complete quoted literal is used as is. Anything else is
                ' escaped and wrapped in single quotes.
                If IsSqlStringLiteral(CStr(vvntField)) Then
                    strTmp = vvntField.ToString
                Else
                    strTmp = "'" & SqlFormatString(CStr(vvntField)) & "'"
                End If
            Case VariantType.Short, VariantType.Integer, VariantType.Byte, VariantType.Long
                vvntField = NullDef(vvntField, "0")
                If IsNumeric(vvntField) Then
                    ' Str puts a leading space before non-negative numbers, so 5 becomes " 5".
                    ' CLng rounds halves to even, so 2.5 becomes 2. Text that is not numeric
                    ' becomes 0.
                    strTmp = Str(CLng(vvntField))
                Else
                    strTmp = "0"
                End If
            Case VariantType.Single, VariantType.Double, VariantType.Currency, VariantType.Decimal
                vvntField = NullDef(vvntField, "0")
                If IsNumeric(vvntField) Then
                    ' Decimals go through SqlFormatNumber, so the separator is always a period
                    ' whatever the culture.
                    strTmp = SqlFormatNumber(vvntField)
                Else
                    strTmp = "0"
                End If
            Case VariantType.Date
                strTmp = SqlFormatDate(CDate(vvntField), eDtmTipo.DataOra)
            Case VariantType.Null
                ' DBNull gives the bare null keyword, without quotes.
                strTmp = "null"
            Case VariantType.Boolean
                ' Booleans are written as 1 and 0.
                strTmp = IIf(CBool(vvntField), "1", "0")
        End Select

        SqlFormatField = strTmp
    End Function

    ''' <summary>
    ''' Restituisce il valore formattato per il file csv
    ''' </summary>
    ''' <param name="vobjField">Campo</param>
    ''' <returns>Formattazione CSV</returns>
    ''' <remarks></remarks>
    Public Function CSVFormatField(vobjField As Object) As String
        ' Nothing and DBNull become an unquoted null. Text that parses as a number under the
        ' current culture is written bare. Any other text is quoted, with inner double quotes
        ' doubled: say "hi" becomes "say ""hi""".
        Dim strTmp As String

        strTmp = ""

        If vobjField Is Nothing OrElse TypeOf vobjField Is DBNull Then
            strTmp = "null"
        ElseIf TypeOf vobjField Is String OrElse TypeOf vobjField Is Char Then
            strTmp = vobjField.ToString()
            Dim outValue As Double
            ' NumberStyles.Any also accepts group separators and currency symbols. Under a culture
            ' whose group separator is a period, the text 1.5 parses and is written as 1,5 after
            ' the replace.
            If Double.TryParse(strTmp, NumberStyles.Any, CultureInfo.CurrentCulture, outValue) Then
                strTmp = strTmp.Replace(".", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
            Else
                strTmp = """" & strTmp.Replace("""", """""") & """"
            End If
        ElseIf TypeOf vobjField Is DateTime Then
            ' Dates are written without quotes, as date and time.
            strTmp = CSVFormatDate(CDate(vobjField), eDtmTipo.DataOra)
        ElseIf TypeOf vobjField Is Boolean Then
            strTmp = IIf(CBool(vobjField), "1", "0")
        Else
            ' Other values, numbers included, use ToString under the current culture, so decimals
            ' carry that culture's separator.
            strTmp = vobjField.ToString()
        End If

        Return strTmp
    End Function

    ''' <summary>
    ''' Joins the fields of one CSV line with the current culture's list separator. No arguments, or
    ''' Nothing, give the empty string.
    ''' </summary>
    Public Function CSVFormatRow(ParamArray args As Object()) As String
        Dim strTmp As String
        strTmp = ""
        If Not (args Is Nothing OrElse args.Length = 0) Then
            For Each objField As Object In args
                strTmp += CSVFormatField(objField) & _
                    CultureInfo.CurrentCulture.TextInfo.ListSeparator
            Next
        End If
        ' TrimEnd removes every trailing copy of the separator's first character, not only the
        ' copy added after the last field.
        Return strTmp.TrimEnd(CChar(CultureInfo.CurrentCulture.TextInfo.ListSeparator))
    End Function

    Public Enum eConnectionType
        ReadOnlyAccess
        ExclusiveAcccess
        SharedReadAccess
        ReadWriteAccess
	End Enum

	''' <summary>
	''' Data writes the date with a midnight time and DataOra writes date and time. Ora writes the
	''' time only, and is handled only by the CSV formatting; SQL formatting turns it into null.
	''' </summary>
	Public Enum eDtmTipo
		Data
		DataOra
		Ora
	End Enum

	''' <summary>
	''' daoNormal means success, with rows where a provider reports them. daoEmpty means the
	''' query ran but found no rows; the SqlCe reader never reports it. daoError means the
	''' message parameter holds the reason.
	''' </summary>
	Public Enum eDataErr
        daoNormal
        daoEmpty
        daoError
	End Enum


    ''' <summary>
    ''' These private helpers cast to the provider type and are reached only after the public
    ''' overloads have checked the type. A Nothing transaction casts to Nothing.
    ''' </summary>
    Private Function EcDatabaseInternalOLEDB(ByRef rconDati As DbConnection, _
        ByVal vstrProvider As String, _
        ByVal vstrDataSource As String, _
        ByVal vstrUser As String, _
        ByVal vstrPassword As String, _
        ByRef rstrMsg As String) As eDataErr

        Return EcDatabase(DirectCast(rconDati, OleDbConnection), _
            vstrProvider, vstrDataSource, vstrUser, vstrPassword, rstrMsg)
    End Function

    Private Function EcDatabaseInternalOLEDB(ByRef rconDati As DbConnection, _
        ByVal vstrProvider As String, _
        ByVal vstrDataSource As String, _
        ByVal vstrUser As String, _
        ByVal vstrPassword As String, _
        ByRef rstrMsg As String, _
        ByVal vblnInitOnly As Boolean) As eDataErr

        Return EcDatabase(DirectCast(rconDati, OleDbConnection), _
            vstrProvider, vstrDataSource, vstrUser, vstrPassword, rstrMsg, vblnInitOnly)
    End Function

    Private Function EcDatabaseInternalSQLCE(ByRef rconDati As DbConnection, _
        ByVal vstrDataSource As String, _
        ByVal vstrPassword As String, _
        ByRef rstrMsg As String, _
        ByVal vblnInitOnly As Boolean) As eDataErr

        Return EcDatabase(DirectCast(rconDati, SqlCeConnection), _
            vstrDataSource, vstrPassword, rstrMsg, vblnInitOnly)
    End Function

    Private Function EcDatabaseInternalSQLCE(ByRef rconDati As DbConnection, _
    ByVal vstrDataSource As String, _
    ByVal vstrPassword As String, _
    ByRef rstrMsg As String) As eDataErr

        Return EcDatabase(DirectCast(rconDati, SqlCeConnection), _
            vstrDataSource, vstrPassword, rstrMsg)
    End Function

    Private Function EcDatabaseInternalSQLITE(ByRef rconDati As DbConnection, _
    ByVal vstrDataSource As String, _
    ByVal vstrPassword As String, _
    ByRef rstrMsg As String, _
    ByVal vblnInitOnly As Boolean) As eDataErr

        Return EcDatabase(DirectCast(rconDati, SQLiteConnection), _
            vstrDataSource, vstrPassword, rstrMsg, vblnInitOnly)
    End Function

    Private Function EcDatabaseInternalSQLITE(ByRef rconDati As DbConnection, _
    ByVal vstrDataSource As String, _
    ByVal vstrPassword As String, _
    ByRef rstrMsg As String) As eDataErr

        Return EcDatabase(DirectCast(rconDati, SQLiteConnection), _
            vstrDataSource, vstrPassword, rstrMsg)
    End Function

    Private Function EcForwardOnlyInternalOLEDB(ByRef robjDataReader As DbDataReader, _
        ByVal vstrSql As String, _
        ByRef robjConnection As DbConnection, _
        ByRef rstrMsg As String) As eDataErr
        Dim oleDr As OleDbDataReader = Nothing
        Dim retInt As eDataErr = EcForwardOnly(oleDr, _
            vstrSql, DirectCast(robjConnection, OleDbConnection), rstrMsg)
        robjDataReader = oleDr
        Return retInt
    End Function

    Private Function EcForwardOnlyInternalOLEDB(ByRef robjDataReader As DbDataReader, _
        ByVal vstrSql As String, _
        ByRef robjConnection As DbConnection, _
        ByRef rstrMsg As String, _
        ByVal vobjTr As DbTransaction) As eDataErr
        Dim oleDr As OleDbDataReader = Nothing
        Dim retInt As eDataErr = EcForwardOnly(oleDr, _
            vstrSql, DirectCast(robjConnection, OleDbConnection), rstrMsg, _
            DirectCast(vobjTr, OleDbTransaction))
        robjDataReader = oleDr
        Return retInt
    End Function

    Private Function EcForwardOnlyInternalSQLCE(ByRef robjDataReader As DbDataReader, _
        ByVal vstrSql As String, _
        ByRef robjConnection As DbConnection, _
        ByRef rstrMsg As String) As eDataErr
        Dim ceDr As SqlCeDataReader = Nothing
        Dim retInt As eDataErr = EcForwardOnly(ceDr, _
            vstrSql, DirectCast(robjConnection, SqlCeConnection), rstrMsg)
        robjDataReader = ceDr
        Return retInt
    End Function

    Private Function EcForwardOnlyInternalSQLCE(ByRef robjDataReader As DbDataReader, _
        ByVal vstrSql As String, _
        ByRef robjConnection As DbConnection, _
        ByRef rstrMsg As String, _
        ByVal vobjTr As DbTransaction) As eDataErr
        Dim ceDr As SqlCeDataReader = Nothing
        Dim retInt As eDataErr = EcForwardOnly(ceDr, _
            vstrSql, DirectCast(robjConnection, SqlCeConnection), rstrMsg, _
            DirectCast(vobjTr, SqlCeTransaction))
        robjDataReader = ceDr
        Return retInt
    End Function

    Private Function EcForwardOnlyInternalSQLITE(ByRef robjDataReader As DbDataReader, _
        ByVal vstrSql As String, _
        ByRef robjConnection As DbConnection, _
        ByRef rstrMsg As String) As eDataErr
        Dim slDr As SQLiteDataReader = Nothing
        Dim retInt As eDataErr = EcForwardOnly(slDr, _
            vstrSql, DirectCast(robjConnection, SQLiteConnection), rstrMsg)
        robjDataReader = slDr
        Return retInt
    End Function

    Private Function EcForwardOnlyInternalSQLITE(ByRef robjDataReader As DbDataReader, _
        ByVal vstrSql As String, _
        ByRef robjConnection As DbConnection, _
        ByRef rstrMsg As String, _
        ByVal vobjTr As DbTransaction) As eDataErr
        Dim slDr As SQLiteDataReader = Nothing
        Dim retInt As eDataErr = EcForwardOnly(slDr, _
            vstrSql, DirectCast(robjConnection, SQLiteConnection), rstrMsg, _
            DirectCast(vobjTr, SQLiteTransaction))
        robjDataReader = slDr
        Return retInt
    End Function

    Private Function EcSqlExecInternalOLEDB(ByRef rconDati As DbConnection, _
        ByVal vstrSql As String, ByVal vlngAff As Integer) As String

        Return EcSqlExec(DirectCast(rconDati, OleDbConnection), _
            vstrSql, vlngAff)

    End Function

    Private Function EcSqlExecInternalOLEDB(ByRef rconDati As DbConnection, _
        ByVal vstrSql As String, ByVal vlngAff As Integer, _
        ByVal vTrans As DbTransaction) As String

        Return EcSqlExec(DirectCast(rconDati, OleDbConnection), _
            vstrSql, vlngAff, DirectCast(vTrans, OleDbTransaction))

    End Function

    Private Function EcSqlExecInternalSQLCE(ByRef rconDati As DbConnection, _
        ByVal vstrSql As String, ByVal vlngAff As Integer) As String

        Return EcSqlExec(DirectCast(rconDati, SqlCeConnection), _
            vstrSql, vlngAff)

    End Function

    Private Function EcSqlExecInternalSQLCE(ByRef rconDati As DbConnection, _
        ByVal vstrSql As String, ByVal vlngAff As Integer, _
        ByVal vTrans As DbTransaction) As String

        Return EcSqlExec(DirectCast(rconDati, SqlCeConnection), _
            vstrSql, vlngAff, DirectCast(vTrans, SqlCeTransaction))

    End Function

    Private Function EcSqlExecInternalSQLCE(ByRef rconDati As DbConnection, _
        ByVal vstrSql As String, ByVal vlngAff As Integer, _
        ByVal vobjCmd As DbCommand) As String

        ' The inner DirectCast throws InvalidCastException for a command of another provider,
        ' while Nothing passes through. The outer cast selects the overload that takes a
        ' DbCommand.
        Return EcSqlExec(DirectCast(rconDati, SqlCeConnection), _
            vstrSql, vlngAff, DirectCast(DirectCast(vobjCmd, SqlCeCommand), DbCommand))

    End Function

    Private Function EcSqlExecInternalSQLCE(ByRef rconDati As DbConnection, _
        ByVal vstrSql As String, ByVal vlngAff As Integer, _
        ByVal vTrans As DbTransaction, _
        ByVal vobjCmd As DbCommand) As String

        Return EcSqlExec(DirectCast(rconDati, SqlCeConnection), _
            vstrSql, vlngAff, _
            DirectCast(vTrans, SqlCeTransaction), DirectCast(DirectCast(vobjCmd, SqlCeCommand), DbCommand))

    End Function

    Private Function EcSqlExecInternalSQLITE(ByRef rconDati As DbConnection, _
        ByVal vstrSql As String, ByVal vlngAff As Integer) As String

        Return EcSqlExec(DirectCast(rconDati, SQLiteConnection), _
            vstrSql, vlngAff)

    End Function

    Private Function EcSqlExecInternalSQLITE(ByRef rconDati As DbConnection, _
        ByVal vstrSql As String, ByVal vlngAff As Integer, _
        ByVal vTrans As DbTransaction) As String

        Return EcSqlExec(DirectCast(rconDati, SQLiteConnection), _
            vstrSql, vlngAff, DirectCast(vTrans, SQLiteTransaction))

    End Function

    Private Function EcSqlExecInternalSQLITE(ByRef rconDati As DbConnection, _
        ByVal vstrSql As String, ByVal vlngAff As Integer, _
        ByVal vobjCmd As DbCommand) As String

        ' The inner cast throws for a command of another provider and lets Nothing through. The
        ' outer cast selects the DbCommand overload.
        Return EcSqlExec(DirectCast(rconDati, SQLiteConnection), _
            vstrSql, vlngAff, DirectCast(DirectCast(vobjCmd, SQLiteCommand), DbCommand))

    End Function

    Private Function EcSqlExecInternalSQLITE(ByRef rconDati As DbConnection, _
        ByVal vstrSql As String, ByVal vlngAff As Integer, _
        ByVal vTrans As DbTransaction, _
        ByVal vobjCmd As DbCommand) As String

        Return EcSqlExec(DirectCast(rconDati, SQLiteConnection), _
            vstrSql, vlngAff, _
            DirectCast(vTrans, SQLiteTransaction), DirectCast(DirectCast(vobjCmd, SQLiteCommand), DbCommand))

    End Function


    Private Function SqlFieldInternalOLEDB(ByVal vconData As DbConnection, _
                                           ByVal vstrSql As String, _
                                           Optional ByVal vintField As Short = 0, _
                                           Optional ByVal vintType As VariantType = VariantType.String) As Object

        Return SqlField(DirectCast(vconData, OleDbConnection), vstrSql, vintField, vintType)

    End Function

    Private Function SqlFieldInternalOLEDB(ByVal vconData As DbConnection, _
                                           ByVal vstrSql As String, _
                                           ByVal vintField As Short, _
                                           ByVal vintType As VariantType, _
                                           ByVal vobjTr As DbTransaction) As Object

        Return SqlField(DirectCast(vconData, OleDbConnection), vstrSql, vintField, vintType, _
            DirectCast(vobjTr, OleDbTransaction))

    End Function

    Private Function SqlFieldInternalSQLCE(ByVal vconData As DbConnection, _
                                           ByVal vstrSql As String, _
                                           Optional ByVal vintField As Short = 0, _
                                           Optional ByVal vintType As VariantType = VariantType.String) As Object

        Return SqlField(DirectCast(vconData, SqlCeConnection), vstrSql, vintField, vintType)

    End Function

    Private Function SqlFieldInternalSQLCE(ByVal vconData As DbConnection, _
                                           ByVal vstrSql As String, _
                                           ByVal vintField As Short, _
                                           ByVal vintType As VariantType, _
                                           ByVal vobjTr As DbTransaction) As Object

        Return SqlField(DirectCast(vconData, SqlCeConnection), vstrSql, vintField, vintType, _
            DirectCast(vobjTr, SqlCeTransaction))

    End Function

    Private Function SqlFieldInternalSQLITE(ByVal vconData As DbConnection, _
        ByVal vstrSql As String, _
        Optional ByVal vintField As Short = 0, _
        Optional ByVal vintType As VariantType = VariantType.String) As Object

        Return SqlField(DirectCast(vconData, SQLiteConnection), vstrSql, vintField, vintType)

    End Function

    Private Function SqlFieldInternalSQLITE(ByVal vconData As DbConnection, _
        ByVal vstrSql As String, _
        ByVal vintField As Short, _
        ByVal vintType As VariantType, _
        ByVal vobjTr As DbTransaction) As Object

        Return SqlField(DirectCast(vconData, SQLiteConnection), vstrSql, vintField, vintType, _
            DirectCast(vobjTr, SQLiteTransaction))

    End Function


    ''' <summary>
    ''' The SqlCe type is tested only here, behind CanUseSqlCeNative, so callers that check
    ''' availability first never reach it when the provider cannot be created.
    ''' </summary>
    Private Function IsSqlCeNativeCnnInternal(ByVal vobjCnn As DbConnection) As Boolean
        If TypeOf vobjCnn Is SqlCeConnection Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function IsSqlCeNativeCommandInternal(ByVal vobjCommand As DbCommand) As Boolean
        If TypeOf vobjCommand Is SqlCeCommand Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function IsSQLiteCnnInternal(ByVal vobjCnn As DbConnection) As Boolean
        If TypeOf vobjCnn Is SQLiteConnection Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function IsSQLiteCommandInternal(ByVal vobjCommand As DbCommand) As Boolean
        If TypeOf vobjCommand Is SQLiteCommand Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Adds a column to an in-memory DataTable. It returns False when IsKey finds the name already
    ''' present, or on any error.
    ''' </summary>
    Private Function AddFieldDb(ByVal tbdTable As DataTable, _
        ByVal vstrName As String, ByVal vintType As System.Type, _
        Optional ByVal vintLenght As Integer = 0, _
        Optional ByRef vvntDefault As Object = Nothing, _
        Optional ByVal vblnZeroLenght As Boolean = True, _
        Optional ByVal vblnRequired As Boolean = False) As Boolean
        Dim objField As DataColumn

        On Error GoTo L0
        AddFieldDb = False

        If Not IsKey(tbdTable.Columns, vstrName) Then
            objField = _
                tbdTable.Columns.Add(vstrName, vintType)
            ' MaxLength is set only when a length is given. Zero leaves the DataTable default.
            If vintLenght <> 0 Then
                objField.MaxLength = vintLenght
            End If
            If Not vvntDefault Is Nothing Then
                objField.DefaultValue = vvntDefault
            End If
            ' A required column refuses DBNull. An optional one accepts it.
            objField.AllowDBNull = Not vblnRequired
            AddFieldDb = True
        End If
L0:
    End Function

    ''' <summary>
    ''' Builds a SQL date literal. Both handled kinds produce exactly 19 characters, so the length
    ''' test wraps them in single quotes. Ora and any other kind leave the four-character word null,
    ''' which stays unquoted so it reads as the SQL null keyword.
    ''' </summary>
    Private Function SqlFormatDate(ByVal vdtData As Date, ByVal veTipoData As eDtmTipo) As String
        Dim strTmp As String

        strTmp = "null"
        Select Case veTipoData
            Case eDtmTipo.Data
                ' The backslash escapes stop the colons from being replaced by the culture's time
                ' separator. The time part is always the literal midnight.
                strTmp = Format(vdtData, "yyyy\-MM\-dd 00\:00\:00")
            Case eDtmTipo.DataOra
                strTmp = Format(vdtData, "yyyy\-MM\-dd HH\:mm\:ss")
        End Select
        If Len(strTmp) > 18 Then strTmp = "'" & strTmp & "'"
        SqlFormatDate = strTmp

    End Function

    ''' <summary>
    ''' Uses the same patterns as SqlFormatDate, but never adds quotes. Ora gives only the time, and
    ''' any other kind gives the empty string.
    ''' </summary>
    Private Function CSVFormatDate(ByVal vdtData As Date, ByVal veTipoData As eDtmTipo) As String
        Dim strTmp As String
        strTmp = ""

        Select Case veTipoData
            Case eDtmTipo.Data
                strTmp = Format(vdtData, "yyyy\-MM\-dd 00\:00\:00")
            Case eDtmTipo.DataOra
                strTmp = Format(vdtData, "yyyy\-MM\-dd HH\:mm\:ss")
            Case eDtmTipo.Ora
                strTmp = Format(vdtData, "HH\:mm\:ss")
        End Select
        Return strTmp
    End Function

    ''' <summary>
    ''' Writes a number for SQL with a period as decimal separator and a number of decimals that
    ''' depends on its size. Small values keep more decimals and large ones are rounded to integers,
    ''' so results come out at roughly seven or eight significant digits.
    ''' </summary>
    Private Function SqlFormatNumber(ByVal vntNumber As Object) As String
        Dim lngPot As Integer
        Dim strSep As String
        Dim strTmp As String

        strSep = GetUserLocaleInfo(eGlobalization.glDecimalSep)
        strTmp = CStr(vntNumber)
        ' CStr writes the culture's decimal separator, but Val reads only a period. The separator
        ' is swapped first; without this, 1,5 under a comma culture would be read as 1.
        strTmp = _
            Replace(strTmp, strSep, ".")
        ' Zero has no logarithm, so it takes the exponent 7 and is written as the integer 0.
        If Math.Abs(Val(strTmp)) = 0 Then
            lngPot = 7
        Else
            ' The exponent is the rounded Log10 of the magnitude minus 7, and it never goes below
            ' -15. When Log10 gives about 3.09 for 1234.5678, the exponent is 3 - 7 = -4 and the
            ' value is written with four decimals. For 0.001234 Log10 gives about -2.91, which
            ' rounds to -3, so the exponent is -10 and there are ten decimals. Any value whose
            ' rounded Log10 is -8 or less stays at 15 decimals.
            lngPot = Math.Max(CInt(Log10(Math.Abs(Val(strTmp)))) - 7, -15)
        End If

        ' A positive exponent appears once the rounded Log10 reaches 8. The fraction is then
        ' dropped entirely, so 123456789.4 is written as 123456789.
        If lngPot > 0 Then
            strTmp = Format(Math.Round(Val(strTmp), 0), "0")
        Else
            strTmp = Format(Math.Round(Val(strTmp), -lngPot), "0." & New String("0"c, -lngPot))
        End If
        ' Format uses the culture's decimal separator again, and SQL needs a period.
        strTmp = Replace(strTmp, strSep, ".")

        SqlFormatNumber = strTmp
    End Function

    ''' <summary>
    ''' True only for text wrapped in single quotes whose inner quotes all come in doubled pairs,
    ''' such as 'it''s'. SqlFormatField passes such text through unchanged instead of escaping and
    ''' wrapping it a second time. 'a'b' is rejected: removing the doubled pairs from a'b still
    ''' leaves a quote.
    ''' </summary>
    Private Function IsSqlStringLiteral(ByVal vstrValue As String) As Boolean
        ' A lone quote is shorter than two characters and is never taken as a literal.
        If Len(vstrValue) < 2 Then Return False
        If Left(vstrValue, 1) <> "'" Or Right(vstrValue, 1) <> "'" Then Return False
        Return Not Mid(vstrValue, 2, Len(vstrValue) - 2).Replace("''", "").Contains("'")
    End Function

    ''' <summary>
    ''' Doubles every single quote that is not already doubled, so the text can sit between SQL
    ''' quotes. For a'b the quote at position 2 is followed by b, so a second quote is inserted and
    ''' the result is a''b. For a''b the pair is left as it is, so text that already holds escaped
    ''' quotes is not escaped twice.
    ''' </summary>
    Private Function SqlFormatString(ByVal vntString As String) As String
        Dim intStart As Integer
        Dim intPos As Integer
        Dim strTmp As String

        strTmp = vntString
        ' Len of Nothing is 0, so a Nothing argument comes back as the empty string instead of
        ' Nothing.
        If Len(strTmp) = 0 Then strTmp = ""

        If Len(strTmp) > 0 Then
            intStart = 1
            Do While InStr(intStart, strTmp, "'") > 0
                intPos = InStr(intStart, strTmp, "'")
                ' A quote that is already followed by a second quote counts as an escaped pair and
                ' is not touched.
                If Mid(strTmp, intPos + 1, 1) <> "'" Then
                    strTmp = Mid(strTmp, 1, intPos) & "'" & Mid(strTmp, intPos + 1)
                End If
                ' Moving two characters ahead skips both the quote just found and its partner,
                ' whether that partner was already there or was just inserted. The next search
                ' then starts after the pair and cannot find the same quote again.
                intStart = intPos + 2
            Loop
        End If

        SqlFormatString = strTmp

    End Function

End Module
