''' <summary>
''' Routes typed messages to registered callbacks through one shared instance. Each registration is
''' stored under a key made of recipient, optional context and message type. Register adds it,
''' Unregister removes it by an equal key, and Send runs every action whose context matches and
''' whose delegate fits Action(Of T). A recipient must register before a Send to receive it.
''' </summary>
Public Class Messenger
    Private Shared _instance As Messenger
    Private Shared ReadOnly CreationLock As Object = New Object
    ''' <summary>
    ''' The value is stored as Object so that actions for different message types share one
    ''' dictionary.
    ''' </summary>
    Private Shared ReadOnly Dictionary As New Dictionary(Of MessengerKey, Object)

    Public Shared ReadOnly Property [Default]() As Messenger
        Get
            ' The outer check skips locking once the instance exists. The inner check stops two
            ' threads that both passed the outer one from creating two instances.
            If _instance Is Nothing Then
                SyncLock CreationLock
                    If _instance Is Nothing Then
                        _instance = New Messenger()
                    End If
                End SyncLock
            End If

            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' Private, so Default is the only way to obtain an instance.
    ''' </summary>
    Private Sub New()
    End Sub
    Public Sub Register(Of T)(recipient As Object, action As Action(Of T))
        Register(Of T)(recipient, action, Nothing)
    End Sub
    Public Sub Register(Of T)(recipient As Object, action As Action(Of T), context As Object)
        Dim key As New MessengerKey(recipient, context, GetType(T))
        ' Dictionary.Add throws ArgumentException if the same recipient, context and type are
        ' already registered.
        Dictionary.Add(key, action)
    End Sub
    Public Sub Unregister(Of T)(recipient As Object)
        Unregister(Of T)(recipient, Nothing)
    End Sub
    Public Sub Unregister(Of T)(recipient As Object, context As Object)
        Dim key As New MessengerKey(recipient, context, GetType(T))
        ' Removing a missing key does nothing. A freshly built key works because keys compare by
        ' value.
        Dictionary.Remove(key)
    End Sub
    Public Sub Send(Of T)(message As T)
        Send(Of T)(message, Nothing)
    End Sub
    Public Sub Send(Of T)(message As T, context As Object)
        Dim targets As IEnumerable(Of KeyValuePair(Of MessengerKey, Object))

        ' Sending without a context reaches only registrations made without one. Recipients are
        ' not filtered, so every matching recipient is called.
        If context Is Nothing Then
            targets = From k In Dictionary _
                      Where k.Key.Context Is Nothing _
                      Select k
        Else
            targets = From k In Dictionary _
                      Where k.Key.Context IsNot Nothing AndAlso k.Key.Context.Equals(context) _
                      Select k
        End If

        ' OfType drops actions of other message types. Action(Of T) is contravariant, so an action
        ' taking a base type of T also runs.
        For Each action In targets.Select(Function(x) x.Value).OfType(Of Action(Of T))()
            action(message)
        Next
    End Sub

    Public Class MessengerKey
        Implements IEquatable(Of MessengerKey)

        Private _Recipient As Object
        Private _Context As Object
        Private _Type As Type

        Public ReadOnly Property Recipient As Object
            Get
                Return _Recipient
            End Get
        End Property

        Public ReadOnly Property Context As Object
            Get
                Return _Context
            End Get
        End Property

        Public ReadOnly Property Type As Type
            Get
                Return _Type
            End Get
        End Property

        Public Sub New(recipient As Object, context As Object, type As Type)
            _Recipient = recipient
            _Context = context
            _Type = type
        End Sub

        Public Overloads Function Equals(other As MessengerKey) As Boolean Implements IEquatable(Of MessengerKey).Equals
            If ReferenceEquals(Nothing, other) Then Return False
            If ReferenceEquals(Me, other) Then Return True
            ' Object.Equals treats two Nothing parts as equal and one Nothing part as unequal.
            Return Object.Equals(Recipient, other.Recipient) AndAlso Object.Equals(Context, other.Context) AndAlso Object.Equals(Type, other.Type)
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If ReferenceEquals(Nothing, obj) Then Return False
            If ReferenceEquals(Me, obj) Then Return True
            ' Requires the exact same runtime type, so a subclass key never equals a base key.
            If obj.GetType() IsNot Me.GetType() Then Return False
            Return Equals(CType(obj, MessengerKey))
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Parts that are Nothing hash as 0. Equal parts always give equal hashes, which keeps
            ' this consistent with Equals.
            Return (If(Recipient?.GetHashCode, 0)) Xor (If(Context?.GetHashCode, 0)) Xor (If(Type?.GetHashCode, 0))
        End Function

        ''' <summary>
        ''' Object.Equals handles Nothing operands and then calls the overridden Equals.
        ''' </summary>
        Public Shared Operator =(left As MessengerKey, right As MessengerKey) As Boolean
            Return Object.Equals(left, right)
        End Operator

        Public Shared Operator <>(left As MessengerKey, right As MessengerKey) As Boolean
            Return Object.Equals(left, right) = False
        End Operator
    End Class
End Class
