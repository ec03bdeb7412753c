' Stand-in for SQL Server Compact (assembly System.Data.SqlServerCe), which is not available here.
' Only the members that Valvano calls, handing on to System.Data.SQLite: "Data Source" of the
' connection string is the SQLite file; Password and the other parts are read and left aside.
Namespace Global.System.Data.SqlServerCe

    Public Class SqlCeConnection
        Inherits DbConnection
        Friend ReadOnly Inner As New SQLiteConnection()
        Private mstrCnn As String = ""

        Public Overrides Property ConnectionString As String
            Get
                Return mstrCnn
            End Get
            Set(value As String)
                Dim csb As New DbConnectionStringBuilder()
                Dim objSource As Object = Nothing
                csb.ConnectionString = value
                csb.TryGetValue("Data Source", objSource)
                ' Like the real engine, opening a file that does not exist fails.
                Inner.ConnectionString = New SQLiteConnectionStringBuilder With {
                    .DataSource = CStr(objSource), .FailIfMissing = True}.ConnectionString
                mstrCnn = value
            End Set
        End Property
        Public Overrides ReadOnly Property Database As String
            Get
                Return Inner.Database
            End Get
        End Property
        Public Overrides ReadOnly Property DataSource As String
            Get
                Return Inner.DataSource
            End Get
        End Property
        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return Inner.ServerVersion
            End Get
        End Property
        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property
        Public Overrides Sub ChangeDatabase(databaseName As String)
            Inner.ChangeDatabase(databaseName)
        End Sub
        Public Overrides Sub Open()
            Inner.Open()
        End Sub
        Public Overrides Sub Close()
            Inner.Close()
        End Sub
        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            Return New SqlCeTransaction(Me, Inner.BeginTransaction())
        End Function
        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New SqlCeCommand(String.Empty, Me)
        End Function
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Inner.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class SqlCeTransaction
        Inherits DbTransaction
        Friend ReadOnly Inner As SQLiteTransaction
        Private ReadOnly mobjCnn As SqlCeConnection

        Friend Sub New(objCnn As SqlCeConnection, objInner As SQLiteTransaction)
            mobjCnn = objCnn
            Inner = objInner
        End Sub
        Protected Overrides ReadOnly Property DbConnection As DbConnection
            Get
                Return mobjCnn
            End Get
        End Property
        Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
            Get
                Return Inner.IsolationLevel
            End Get
        End Property
        Public Overrides Sub Commit()
            Inner.Commit()
        End Sub
        Public Overrides Sub Rollback()
            Inner.Rollback()
        End Sub
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Inner.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class SqlCeCommand
        Inherits DbCommand
        Private ReadOnly mcolParams As New SqlCeParameterCollection()
        Private mobjCnn As DbConnection
        Private mobjTr As DbTransaction

        Public Sub New()
        End Sub
        Public Sub New(vstrSql As String, objCnn As SqlCeConnection)
            CommandText = vstrSql
            mobjCnn = objCnn
        End Sub
        Public Sub New(vstrSql As String, objCnn As SqlCeConnection, objTr As SqlCeTransaction)
            Me.New(vstrSql, objCnn)
            mobjTr = objTr
        End Sub

        Public Overrides Property CommandText As String
        Public Overrides Property CommandTimeout As Integer = 30
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource
        Protected Overrides Property DbConnection As DbConnection
            Get
                Return mobjCnn
            End Get
            Set(value As DbConnection)
                mobjCnn = value
            End Set
        End Property
        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return mobjTr
            End Get
            Set(value As DbTransaction)
                mobjTr = value
            End Set
        End Property
        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return mcolParams
            End Get
        End Property

        ' A SQLite command built afresh from this command's text, connection, transaction and
        ' parameters each time the command runs.
        Private Function NewInner() As SQLiteCommand
            If mobjCnn Is Nothing Then Throw New InvalidOperationException("The Connection property has not been set.")
            Dim cmd As New SQLiteCommand(CommandText, DirectCast(mobjCnn, SqlCeConnection).Inner)
            If mobjTr IsNot Nothing Then cmd.Transaction = DirectCast(mobjTr, SqlCeTransaction).Inner
            For Each prm As SqlCeParameter In mcolParams
                cmd.Parameters.Add(prm.ToSQLite())
            Next
            Return cmd
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Using cmd = NewInner()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function
        Public Overrides Function ExecuteScalar() As Object
            Using cmd = NewInner()
                Return cmd.ExecuteScalar()
            End Using
        End Function
        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            Return New SqlCeDataReader(NewInner().ExecuteReader(behavior))
        End Function
        Public Overrides Sub Cancel()
        End Sub
        Public Overrides Sub Prepare()
        End Sub
        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New SqlCeParameter()
        End Function
    End Class

    Public Class SqlCeDataAdapter
        Inherits DbDataAdapter
    End Class

    Public Class SqlCeParameter
        Inherits DbParameter

        Public Sub New()
        End Sub
        Public Sub New(vstrName As String, vintType As SqlDbType)
            ParameterName = vstrName
            SqlDbType = vintType
        End Sub

        Public Property SqlDbType As SqlDbType = SqlDbType.NVarChar
        Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable As Boolean
        Public Overrides Property ParameterName As String = ""
        Public Overrides Property Size As Integer
        Public Overrides Property SourceColumn As String = ""
        Public Overrides Property SourceColumnNullMapping As Boolean
        Public Overrides Property SourceVersion As DataRowVersion = DataRowVersion.Current
        Public Overrides Property Value As Object

        Public Overrides Property DbType As DbType
            Get
                Select Case SqlDbType
                    Case SqlDbType.Bit : Return DbType.Boolean
                    Case SqlDbType.TinyInt : Return DbType.Byte
                    Case SqlDbType.SmallInt : Return DbType.Int16
                    Case SqlDbType.Int : Return DbType.Int32
                    Case SqlDbType.BigInt : Return DbType.Int64
                    Case SqlDbType.Real : Return DbType.Single
                    Case SqlDbType.Float : Return DbType.Double
                    Case SqlDbType.Decimal, SqlDbType.Money : Return DbType.Decimal
                    Case SqlDbType.DateTime : Return DbType.DateTime
                    Case Else : Return DbType.String
                End Select
            End Get
            Set(value As DbType)
                Throw New NotSupportedException("Set SqlDbType instead.")
            End Set
        End Property
        Public Overrides Sub ResetDbType()
            SqlDbType = SqlDbType.NVarChar
        End Sub

        ' The value is converted to the parameter's type before it is bound, as a typed
        ' parameter does.
        Friend Function ToSQLite() As SQLiteParameter
            Dim prm As New SQLiteParameter(ParameterName, DbType)
            Dim vntValue As Object = Value
            If vntValue Is Nothing OrElse TypeOf vntValue Is DBNull Then
                prm.Value = DBNull.Value
            Else
                prm.Value = Convert.ChangeType(vntValue, DbTypeToTypeCode(DbType), Globalization.CultureInfo.CurrentCulture)
            End If
            Return prm
        End Function

        Private Shared Function DbTypeToTypeCode(vintType As DbType) As TypeCode
            Select Case vintType
                Case DbType.Boolean : Return TypeCode.Boolean
                Case DbType.Byte : Return TypeCode.Byte
                Case DbType.Int16 : Return TypeCode.Int16
                Case DbType.Int32 : Return TypeCode.Int32
                Case DbType.Int64 : Return TypeCode.Int64
                Case DbType.Single : Return TypeCode.Single
                Case DbType.Double : Return TypeCode.Double
                Case DbType.Decimal : Return TypeCode.Decimal
                Case DbType.DateTime : Return TypeCode.DateTime
                Case Else : Return TypeCode.String
            End Select
        End Function
    End Class

    Public Class SqlCeParameterCollection
        Inherits DbParameterCollection
        Private ReadOnly mcolItems As New List(Of SqlCeParameter)()

        Public Overloads Function Add(vstrName As String, vintType As SqlDbType) As SqlCeParameter
            Dim prm As New SqlCeParameter(vstrName, vintType)
            mcolItems.Add(prm)
            Return prm
        End Function
        Public Overrides Function Add(value As Object) As Integer
            mcolItems.Add(DirectCast(value, SqlCeParameter))
            Return mcolItems.Count - 1
        End Function
        Public Overrides Sub AddRange(values As Array)
            For Each value As Object In values
                Add(value)
            Next
        End Sub
        Public Overrides ReadOnly Property Count As Integer
            Get
                Return mcolItems.Count
            End Get
        End Property
        Public Overrides ReadOnly Property SyncRoot As Object
            Get
                Return DirectCast(mcolItems, ICollection).SyncRoot
            End Get
        End Property
        Public Overrides ReadOnly Property IsFixedSize As Boolean
            Get
                Return False
            End Get
        End Property
        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                Return False
            End Get
        End Property
        Public Overrides ReadOnly Property IsSynchronized As Boolean
            Get
                Return False
            End Get
        End Property
        Public Overrides Sub Clear()
            mcolItems.Clear()
        End Sub
        Public Overrides Function Contains(value As Object) As Boolean
            Return IndexOf(value) >= 0
        End Function
        Public Overrides Function Contains(value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function
        Public Overrides Sub CopyTo(array As Array, index As Integer)
            DirectCast(mcolItems, ICollection).CopyTo(array, index)
        End Sub
        Public Overrides Function GetEnumerator() As IEnumerator
            Return mcolItems.GetEnumerator()
        End Function
        Protected Overrides Function GetParameter(index As Integer) As DbParameter
            Return mcolItems(index)
        End Function
        Protected Overrides Function GetParameter(parameterName As String) As DbParameter
            Return mcolItems(IndexOf(parameterName))
        End Function
        Public Overrides Function IndexOf(value As Object) As Integer
            Return mcolItems.IndexOf(TryCast(value, SqlCeParameter))
        End Function
        Public Overrides Function IndexOf(parameterName As String) As Integer
            Return mcolItems.FindIndex(Function(p) String.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase))
        End Function
        Public Overrides Sub Insert(index As Integer, value As Object)
            mcolItems.Insert(index, DirectCast(value, SqlCeParameter))
        End Sub
        Public Overrides Sub Remove(value As Object)
            mcolItems.Remove(TryCast(value, SqlCeParameter))
        End Sub
        Public Overrides Sub RemoveAt(index As Integer)
            mcolItems.RemoveAt(index)
        End Sub
        Public Overrides Sub RemoveAt(parameterName As String)
            mcolItems.RemoveAt(IndexOf(parameterName))
        End Sub
        Protected Overrides Sub SetParameter(index As Integer, value As DbParameter)
            mcolItems(index) = DirectCast(value, SqlCeParameter)
        End Sub
        Protected Overrides Sub SetParameter(parameterName As String, value As DbParameter)
            mcolItems(IndexOf(parameterName)) = DirectCast(value, SqlCeParameter)
        End Sub
    End Class

    Public Class SqlCeDataReader
        Inherits DbDataReader
        Private ReadOnly r As DbDataReader

        Friend Sub New(objInner As DbDataReader)
            r = objInner
        End Sub

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return r.Depth
            End Get
        End Property
        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return r.FieldCount
            End Get
        End Property
        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return r.HasRows
            End Get
        End Property
        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return r.IsClosed
            End Get
        End Property
        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return r.RecordsAffected
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return r(ordinal)
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return r(name)
            End Get
        End Property
        Public Overrides Function Read() As Boolean
            Return r.Read()
        End Function
        Public Overrides Function NextResult() As Boolean
            Return r.NextResult()
        End Function
        Public Overrides Sub Close()
            r.Close()
        End Sub
        Public Overrides Function GetSchemaTable() As DataTable
            Return r.GetSchemaTable()
        End Function
        Public Overrides Function GetName(ordinal As Integer) As String
            Return r.GetName(ordinal)
        End Function
        Public Overrides Function GetOrdinal(name As String) As Integer
            Return r.GetOrdinal(name)
        End Function
        Public Overrides Function GetDataTypeName(ordinal As Integer) As String
            Return r.GetDataTypeName(ordinal)
        End Function
        Public Overrides Function GetFieldType(ordinal As Integer) As Type
            Return r.GetFieldType(ordinal)
        End Function
        Public Overrides Function GetValue(ordinal As Integer) As Object
            Return r.GetValue(ordinal)
        End Function
        Public Overrides Function GetValues(values() As Object) As Integer
            Return r.GetValues(values)
        End Function
        Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
            Return r.IsDBNull(ordinal)
        End Function
        Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
            Return r.GetBoolean(ordinal)
        End Function
        Public Overrides Function GetByte(ordinal As Integer) As Byte
            Return r.GetByte(ordinal)
        End Function
        Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
            Return r.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function
        Public Overrides Function GetChar(ordinal As Integer) As Char
            Return r.GetChar(ordinal)
        End Function
        Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
            Return r.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function
        Public Overrides Function GetDateTime(ordinal As Integer) As Date
            Return r.GetDateTime(ordinal)
        End Function
        Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
            Return r.GetDecimal(ordinal)
        End Function
        Public Overrides Function GetDouble(ordinal As Integer) As Double
            Return r.GetDouble(ordinal)
        End Function
        Public Overrides Function GetFloat(ordinal As Integer) As Single
            Return r.GetFloat(ordinal)
        End Function
        Public Overrides Function GetGuid(ordinal As Integer) As Guid
            Return r.GetGuid(ordinal)
        End Function
        Public Overrides Function GetInt16(ordinal As Integer) As Short
            Return r.GetInt16(ordinal)
        End Function
        Public Overrides Function GetInt32(ordinal As Integer) As Integer
            Return r.GetInt32(ordinal)
        End Function
        Public Overrides Function GetInt64(ordinal As Integer) As Long
            Return r.GetInt64(ordinal)
        End Function
        Public Overrides Function GetString(ordinal As Integer) As String
            Return r.GetString(ordinal)
        End Function
        Public Overrides Function GetEnumerator() As IEnumerator
            Return r.GetEnumerator()
        End Function
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then r.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
