' Base for the model's data elements: each carries an integer key, a DataRowState change state, a
' parent link and property-change notification. Setters call SetModified, and the Set* methods
' move the state only within their rules: Detached is kept, and Added is not turned into Modified.
' IsToSave, SetUnchanged(True) and SetParents walk the object graph by reflection. ElementType
' classifies a value as an element, a list or other, and IsSubItem picks the properties that lead
' to children, skipping Parent and MySelf so the walk never climbs back up. Clone makes a shallow
' copy with a chosen state, while CopyFrom copies scalar properties only.
Imports System.ComponentModel
Imports System.Collections
Imports System.Xml.Serialization
Public MustInherit Class ElementoGenerico
    Implements INotifyPropertyChanged
    Implements ICloneable

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private mintKey As Integer = -1
    ''' <summary>
    ''' New elements start as Modified, so a freshly built element counts as needing a save until
    ''' SetUnchanged or SetAdded is called.
    ''' </summary>
    Private mintState As DataRowState = DataRowState.Modified
    ''' <summary>
    ''' State given to copies made by Clone; by default a clone is treated as a new record.
    ''' </summary>
    Private mintCloneState As DataRowState = DataRowState.Added
    Protected WithEvents mobjParent As ElementoGenerico
    Private mblnUnused As Boolean = False
    Private mblnIsClone As Boolean = False

    Protected Sub NotifyPropertyChanged(ByVal vstrPropName As String)
        Dim ltypeArgs As Type()

        'se non è dichiarata, significa che sono cambiare tantissime proprietà
        If vstrPropName = "" Then Exit Sub
        If State = DataRowState.Detached Then Exit Sub

        'controllo ke esista veramente la proprietà
        ltypeArgs = New Type() {}
        ' An empty Type array asks for a property with no index parameters. A misspelled name
        ' therefore only produces a Debug message and no event.
        If Me.GetType().GetProperty(vstrPropName, ltypeArgs) Is Nothing Then
            Debug.WriteLine("Property " + vstrPropName + " not found !")
            Exit Sub
        End If
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(vstrPropName))
    End Sub
    Public Sub NotifyPropertyChangedPublic(ByVal vstrPropName As String)
        NotifyPropertyChanged(vstrPropName)
    End Sub
    Protected Sub NotifyPropertyChanged()
        ' An empty property name tells listeners that any property may have changed; unlike the
        ' named overload, this one does not check State.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(""))
    End Sub

    <XmlIgnore()> _
    Public Overridable Property Parent() As ElementoGenerico
        Get
            Return Me.mobjParent
        End Get
        Set(ByVal value As ElementoGenerico)
            Me.mobjParent = value
            SetModified()
        End Set
    End Property


    Public Sub SetDetached()
        mintState = DataRowState.Detached
    End Sub
    Public Sub UnSetDetached()
        mintState = DataRowState.Unchanged
    End Sub
    Public Overridable Sub SetAdded()
        If State <> DataRowState.Detached Then mintState = DataRowState.Added
    End Sub
    ''' <summary>
    ''' Together these setters keep two rules: a Detached element stays Detached until
    ''' UnSetDetached, and an Added element stays Added when edited. Example: Unchanged then
    ''' SetModified gives Modified, while Added then SetModified stays Added.
    ''' </summary>
    Public Sub SetModified()
        If State <> DataRowState.Detached AndAlso State <> DataRowState.Added Then mintState = DataRowState.Modified
    End Sub
    Public Sub SetUnchanged()
        If State <> DataRowState.Detached Then mintState = DataRowState.Unchanged
    End Sub
    ''' <summary>
    ''' Starts from the parent, not from this element. It returns the first ancestor whose type is
    ''' vType or derives from it, or Nothing when the chain ends first.
    ''' </summary>
    Public Function GrandFather(ByVal vType As Type) As ElementoGenerico
        Dim lObj As ElementoGenerico = Me.Parent

        Do While Not lObj Is Nothing
            If lObj.GetType.Equals(vType) OrElse lObj.GetType.IsSubclassOf(vType) Then
                Exit Do
            ElseIf TypeOf lObj Is ElementoGenerico Then
                lObj = lObj.Parent
            Else
                lObj = Nothing
            End If
        Loop
        Return lObj
    End Function

    Private Enum eElemType
        Other
        Generic
        List
    End Enum

    Private Function ElementType(ByVal element As Object, ByVal name As String) As eElemType
        ' Values reached through Parent or MySelf fall to Other. This keeps the recursive walks
        ' from climbing to the owner or revisiting the same element, which would recurse without
        ' end.
        If TypeOf element Is ElementoGenerico AndAlso name <> "Parent" AndAlso name <> "MySelf" Then
            'devo esserre obbligatoriamente un ElementoGenerico ed un di quelli che sto salvando o cancellando
            Return eElemType.Generic
        ElseIf TypeOf element Is IEnumerable AndAlso Not TypeOf element Is String Then
            'è una lista di elementi -> devo scandirla per controllare se è da salvare
            Return eElemType.List
        End If

        Return eElemType.Other
    End Function
    Private Function IsSubItem(ByVal propInfo As System.Reflection.PropertyInfo) As Boolean
        ' Only writable, reference-typed, non-string properties lead to children, so read-only
        ' collections or elements are not visited by the recursive walks.
        If Not propInfo.CanWrite Then Return False

        If propInfo.PropertyType Is GetType(ElementoGenerico) OrElse propInfo.PropertyType.IsSubclassOf(GetType(ElementoGenerico)) Then
            Select Case propInfo.Name
                Case "Parent", "MySelf"
                    Return False
            End Select
        End If

        If propInfo.PropertyType Is GetType(String) Then Return False
        Return Not (propInfo.PropertyType.IsValueType)
    End Function

    Public Function IsToSave() As Boolean
        Return IsToSave(Me, "")
    End Function
    ''' <summary>
    ''' Returns True as soon as any element reachable through sub-item properties or lists is
    ''' Modified or Added. Example: an Unchanged root whose list property holds one Added item goes
    ''' Generic, no match, then List, then the item is Generic and Added, so the result is True.
    ''' </summary>
    Private Function IsToSave(ByVal element As Object, ByVal name As String) As Boolean
        If element Is Nothing Then Return False

        Select Case ElementType(element, name)
            Case eElemType.Generic
                'è un elemento generico da controllare
                If CType(element, ElementoGenerico).State = DataRowState.Modified OrElse _
                    CType(element, ElementoGenerico).State = DataRowState.Added Then Return True

                ' A Detached or Unchanged element does not count itself, but its children are
                ' still inspected.
                For Each pi As System.Reflection.PropertyInfo In element.GetType.GetProperties
                    If IsSubItem(pi) AndAlso IsToSave(pi.GetValue(element, Nothing), pi.Name) Then
                        Return True
                    End If
                Next
            Case eElemType.List
                For Each o As Object In CType(element, IEnumerable)
                    If IsToSave(o, "") Then Return True
                Next
            Case Else
                Return False
        End Select
        Return False
    End Function
    Public Sub SetUnchanged(ByVal recursive As Boolean)
        If recursive Then
            SetUnchanged(Me, "")
        Else
            SetUnchanged()
        End If
    End Sub
    ''' <summary>
    ''' Detached elements keep their state because SetUnchanged() skips them, yet their children are
    ''' still visited.
    ''' </summary>
    Private Sub SetUnchanged(ByVal element As Object, ByVal name As String)
        If element Is Nothing Then Exit Sub

        Select Case ElementType(element, name)
            Case eElemType.Generic
                'è un elemento generico da mettere a unchanced
                CType(element, ElementoGenerico).SetUnchanged()

                For Each pi As System.Reflection.PropertyInfo In element.GetType.GetProperties
                    If IsSubItem(pi) Then
                        SetUnchanged(pi.GetValue(element, Nothing), pi.Name)
                    End If
                Next
            Case eElemType.List
                For Each o As Object In CType(element, IEnumerable)
                    SetUnchanged(o, "")
                Next
        End Select
    End Sub
    Public Sub SetParents()
        SetParents(Me, Nothing, "")
    End Sub
    ''' <summary>
    ''' The root keeps its own Parent, since Nothing is passed for it. Each child element gets the
    ''' element holding the property, and list items get the element that owns the list. Because the
    ''' Parent setter calls SetModified, this pass turns Unchanged children into Modified.
    ''' </summary>
    Private Sub SetParents(ByVal element As Object, ByVal parent As ElementoGenerico, ByVal name As String)
        If element Is Nothing Then Exit Sub

        Select Case ElementType(element, name)
            Case eElemType.Generic
                'è un elemento generico da controllare
                If parent IsNot Nothing Then
                    CType(element, ElementoGenerico).Parent = parent
                End If

                For Each pi As System.Reflection.PropertyInfo In element.GetType.GetProperties
                    If IsSubItem(pi) Then
                        SetParents(pi.GetValue(element, Nothing), CType(element, ElementoGenerico), pi.Name)
                    End If
                Next
            Case eElemType.List
                For Each o As Object In CType(element, IEnumerable)
                    SetParents(o, parent, "")
                Next
        End Select
    End Sub


    Public Overridable Sub CopyFrom(ByVal vobjItem As ElementoGenerico)
        CopyFrom(vobjItem, "")
    End Sub

    ''' <summary>
    ''' Passes to EcSystem.SetObjValue only properties that IsSubItem rejects, such as value types,
    ''' strings, read-only properties and Parent. It does so only when this object has a property of
    ''' the same name. Nested elements and lists are left untouched, so between two subclasses only
    ''' shared scalar members move.
    ''' </summary>
    Private Sub CopyFrom(ByVal element As ElementoGenerico, ByVal name As String)
        If element Is Nothing Then Exit Sub

        Select Case ElementType(element, name)
            Case eElemType.Generic
                For Each pi As System.Reflection.PropertyInfo In element.GetType.GetProperties
                    If Not (IsSubItem(pi)) Then
                        If Me.GetType().GetProperty(pi.Name) IsNot Nothing Then
                            EcSystem.SetObjValue(Me, pi.Name, EcSystem.GetObjValue(element, pi.Name, Nothing), Nothing)
                        End If
                    End If
                Next
        End Select
    End Sub

    Public Sub New(Optional ByVal vobjParent As ElementoGenerico = Nothing)
        Me.mobjParent = vobjParent
    End Sub

    Public Overridable Function Clone() As Object Implements System.ICloneable.Clone
        ' MemberwiseClone is shallow: the copy shares its parent and every nested element or list
        ' with the original.
        Dim obj As ElementoGenerico = CType(MemberwiseClone(), ElementoGenerico)
        ' Clears the copied event delegate, so handlers subscribed to the original are not called
        ' when the clone changes.
        obj.PropertyChangedEvent = Nothing

        ' The copy inherits the source's state first, and the setters keep their guards. A clone
        ' of a Detached element therefore stays Detached whatever CloneState says, and with
        ' CloneState Modified a clone of an Added element stays Added.
        If CloneState = System.Data.DataRowState.Detached Then obj.SetDetached()
        If CloneState = System.Data.DataRowState.Added Then obj.SetAdded()
        If CloneState = System.Data.DataRowState.Modified Then obj.SetModified()
        If CloneState = System.Data.DataRowState.Unchanged Then obj.SetUnchanged()
        obj.IsClone = True
        Return obj
    End Function

#Region " Properties "

    Public Overridable Property Key() As Integer
        Get
            Key = Me.mintKey
        End Get
        Set(ByVal Value As Integer)
            ' No equality check here: assigning the same key still marks the element Modified.
            Me.mintKey = Value
            SetModified()
        End Set
    End Property
    Public ReadOnly Property State() As DataRowState
        Get
            ' This shared flag overrides every element's state. While it is True, SetModified
            ' changes nothing, because each element already reads as Added.
            If ForceAllStatusAdded Then Return DataRowState.Added
            Return mintState
        End Get
    End Property
    <XmlIgnore()> _
    Public Overridable Property CloneState() As DataRowState
        Get
            Return mintCloneState
        End Get
        Set(ByVal Value As DataRowState)
            mintCloneState = Value
        End Set
    End Property

    Public ReadOnly Property MySelf() As ElementoGenerico
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property Unused() As Boolean
        Get
            Return Me.mblnUnused
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnUnused = Value
            SetModified()
        End Set
    End Property
    <XmlIgnore()> _
    Public Overridable Property IsClone() As Boolean
        Get
            Return Me.mblnIsClone
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnIsClone = Value
        End Set
    End Property

    <XmlIgnore()> _
    Public Shared Property ForceAllStatusAdded As Boolean = False


#Region " To be serialized only if necessary "

    ''' <summary>
    ''' XmlSerializer treats a public Boolean named after a member plus "Specified" as the switch
    ''' for writing that member. Both default to True, so Key and Unused are written unless a caller
    ''' clears them.
    ''' </summary>
    Private _KeySpecified As Boolean = True
    <XmlIgnore()> _
    Public Overridable Property KeySpecified() As Boolean
        Get
            Return _KeySpecified
        End Get
        Set(ByVal value As Boolean)
            _KeySpecified = value
        End Set
    End Property

    Private _UnusedSpecified As Boolean = True
    <XmlIgnore()> _
    Public Overridable Property UnusedSpecified() As Boolean
        Get
            Return _UnusedSpecified
        End Get
        Set(ByVal value As Boolean)
            _UnusedSpecified = value
        End Set
    End Property

#End Region

#End Region

End Class
