' Stand-in for the Access DAO interop assembly (Microsoft.Office.Interop.Access.Dao), which is
' not available here. An in-memory table definition with only the members Valvano's AddField
' calls: TableDef.Fields(name), Fields.Append, TableDef.CreateField and the Field properties.

Public Enum DataTypeEnum
    dbLong = 4
    dbText = 10
    dbMemo = 12
End Enum

Public Enum FieldAttributeEnum
    dbAutoIncrField = 16
End Enum

Public Class Field
    Public ReadOnly Property Name As String
    Public ReadOnly Property Type As DataTypeEnum
    Public ReadOnly Property Size As Integer
    Public Property DefaultValue As Object
    Public Property AllowZeroLength As Boolean
    Public Property Required As Boolean
    Public Property Attributes As Integer

    Friend Sub New(vstrName As String, vintType As DataTypeEnum, vintSize As Integer)
        Name = vstrName
        Type = vintType
        Size = vintSize
    End Sub
End Class

Public Class Fields
    Private ReadOnly mcolFields As New Dictionary(Of String, Field)(StringComparer.OrdinalIgnoreCase)

    ' Looking up a name that is not in the table throws, as the caller expects.
    Default Public ReadOnly Property Item(vstrName As String) As Field
        Get
            If Not mcolFields.ContainsKey(vstrName) Then
                Throw New IndexOutOfRangeException("Item not found in this collection: " & vstrName)
            End If
            Return mcolFields(vstrName)
        End Get
    End Property

    Public Sub Append(objField As Object)
        Dim fld As Field = DirectCast(objField, Field)
        If mcolFields.ContainsKey(fld.Name) Then
            Throw New ArgumentException("Field already exists: " & fld.Name)
        End If
        mcolFields.Add(fld.Name, fld)
    End Sub
End Class

Public Class TableDef
    Public ReadOnly Property Fields As New Fields

    Public Function CreateField(vstrName As String, vintType As DataTypeEnum, vintSize As Integer) As Field
        Return New Field(vstrName, vintType, vintSize)
    End Function
End Class
