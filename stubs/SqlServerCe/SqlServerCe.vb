' Stand-in for SQL Server Compact (assembly System.Data.SqlServerCe), which is not available here.
' Only the members that Valvano calls, handing on to System.Data.SQLite: "Data Source" of the
' connection string is the SQLite file; Password and the other parts are read and left aside.
Namespace Global.System.Data.SqlServerCe

    Public Class SqlCeConnection
        Inherits SQLiteHandOnConnection

        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            Return New SqlCeTransaction(Me, Inner.BeginTransaction())
        End Function
        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New SqlCeCommand(String.Empty, Me)
        End Function
    End Class

    Public Class SqlCeTransaction
        Inherits SQLiteHandOnTransaction

        Friend Sub New(objCnn As SqlCeConnection, objInner As SQLiteTransaction)
            MyBase.New(objCnn, objInner)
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
        Inherits SQLiteHandOnReader

        Friend Sub New(objInner As DbDataReader)
            MyBase.New(objInner)
        End Sub
    End Class

End Namespace
