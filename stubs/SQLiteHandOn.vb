' Shared by the OLE DB and SQL Server Compact stand-ins (stubs/OleDb, stubs/SqlServerCe), and
' compiled into each: the connection, transaction and data reader that hand every call on to
' System.Data.SQLite. "Data Source" of the connection string is the SQLite file; the other parts
' are read and left aside.

Public MustInherit Class SQLiteHandOnConnection
    Inherits Global.System.Data.Common.DbConnection
    Friend ReadOnly Inner As New Global.System.Data.SQLite.SQLiteConnection()
    Private mstrCnn As String = ""

    Public Overrides Property ConnectionString As String
        Get
            Return mstrCnn
        End Get
        Set(value As String)
            Dim csb As New Global.System.Data.Common.DbConnectionStringBuilder()
            Dim objSource As Object = Nothing
            csb.ConnectionString = value
            csb.TryGetValue("Data Source", objSource)
            ' Like the engines stood in for, opening a file that does not exist fails.
            Inner.ConnectionString = New Global.System.Data.SQLite.SQLiteConnectionStringBuilder With {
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
    Public Overrides ReadOnly Property State As Global.System.Data.ConnectionState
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
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then Inner.Dispose()
        MyBase.Dispose(disposing)
    End Sub
End Class

Public MustInherit Class SQLiteHandOnTransaction
    Inherits Global.System.Data.Common.DbTransaction
    Friend ReadOnly Inner As Global.System.Data.SQLite.SQLiteTransaction
    Private ReadOnly mobjCnn As Global.System.Data.Common.DbConnection

    Protected Sub New(objCnn As Global.System.Data.Common.DbConnection, objInner As Global.System.Data.SQLite.SQLiteTransaction)
        mobjCnn = objCnn
        Inner = objInner
    End Sub
    Protected Overrides ReadOnly Property DbConnection As Global.System.Data.Common.DbConnection
        Get
            Return mobjCnn
        End Get
    End Property
    Public Overrides ReadOnly Property IsolationLevel As Global.System.Data.IsolationLevel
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

Public MustInherit Class SQLiteHandOnReader
    Inherits Global.System.Data.Common.DbDataReader
    Private ReadOnly r As Global.System.Data.Common.DbDataReader

    Protected Sub New(objInner As Global.System.Data.Common.DbDataReader)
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
    Public Overrides Function GetSchemaTable() As Global.System.Data.DataTable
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
