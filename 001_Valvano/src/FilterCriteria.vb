''' <summary>
''' Holds one filter condition as it is assembled piece by piece: a property name, a value, its Type
''' and a test-type string. A pattern is kept as two parallel lists. Each AddOperator call moves the
''' pending PropertyValue, regex-escaped, into LikeChunks and appends the operator character to
''' LikeOperators, adding one entry to each list. A property path is built by assigning names that
''' end in a dot, which go to SubProperties. Assigning "Order." and then "Customer" leaves
''' SubProperties = ["Order"] and PropertyName = "Customer".
''' </summary>
Friend Class FilterCriteria
    Private mstrPropertyName As String
    Private mstrPropertyValue As String
    Private mtypValueType As Type
    Private mstrTestType As String
    Private mlstLikeOperators As List(Of Char) = New List(Of Char)
    Private mlstLikeChunks As List(Of String) = New List(Of String)
    Private mlstSubProperties As List(Of String) = New List(Of String)

    Public Sub AddOperator(ByVal operatore As Char)
        ' A missing or empty value still adds an empty chunk, so chunk i stays paired with
        ' operator i. A value such as "a.b" is stored as "a\.b".
        If Not PropertyValue Is Nothing AndAlso Not PropertyValue.Equals(String.Empty) Then
            mlstLikeChunks.Add(System.Text.RegularExpressions.Regex.Escape(PropertyValue))
        Else
            mlstLikeChunks.Add(String.Empty)
        End If
        ' Clearing the value makes the next text collected start a new chunk.
        PropertyValue = String.Empty
        mlstLikeOperators.Add(operatore)
    End Sub

    Public ReadOnly Property LikeOperators() As List(Of Char)
        Get
            Return mlstLikeOperators
        End Get
    End Property

    Public ReadOnly Property LikeChunks() As List(Of String)
        Get
            Return mlstLikeChunks
        End Get
    End Property

    Public Property PropertyName() As String
        Get
            Return mstrPropertyName
        End Get
        Set(ByVal value As String)
            mstrPropertyName = value
            If mstrPropertyName.EndsWith(".") Then
                ' TrimEnd strips every trailing dot, so "Order.." also becomes "Order".
                mstrPropertyName = mstrPropertyName.TrimEnd("."c)
                mlstSubProperties.Add(mstrPropertyName)
                mstrPropertyName = String.Empty
            End If
        End Set
    End Property

    Public Property PropertyValue() As String
        Get
            Return mstrPropertyValue
        End Get
        Set(ByVal value As String)
            mstrPropertyValue = value
        End Set
    End Property

    Public Property ValueType() As Type
        Get
            Return mtypValueType
        End Get
        Set(ByVal value As Type)
            mtypValueType = value
        End Set
    End Property

    Public Property TestType() As String
        Get
            Return mstrTestType
        End Get
        Set(ByVal value As String)
            mstrTestType = value
        End Set
    End Property

    Public ReadOnly Property SubProperties() As List(Of String)
        Get
            Return mlstSubProperties
        End Get
    End Property
End Class
