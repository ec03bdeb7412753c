Imports System.ComponentModel
Imports Valvano

' Data items, EcBindingList / EcList (each list test runs on both), SortComparer and
' StringNaturalComparer.
Public Class ListsTests

    Public Class Part
        Public Property Name As String
        Public Property Qty As Integer
        Public Property Price As Double
        Public Property Made As Date
        Public Property Maker As Part
    End Class

    Private Shared ReadOnly Props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(GetType(Part))

    ' a..e: Qty 1 2 3 0 5, Price 1.5 2.5 1.5 0.5 2.5, made 10, 13 ... 22 Jan 2024, makers m1 m2 m1 m2 m1.
    Private Shared Function NewList(ByVal vstrKind As String) As IBindingListView
        Dim objList As IBindingListView = If(vstrKind = "EcList", CType(New EcList(Of Part), IBindingListView), New EcBindingList(Of Part))
        Dim aobjMaker() As Part = {New Part With {.Name = "m1"}, New Part With {.Name = "m2"}}
        Dim aintQty() As Integer = {1, 2, 3, 0, 5}, adblPrice() As Double = {1.5, 2.5, 1.5, 0.5, 2.5}
        For i As Integer = 0 To 4
            objList.Add(New Part With {.Name = ChrW(97 + i), .Qty = aintQty(i), .Price = adblPrice(i), .Made = New Date(2024, 1, 10 + 3 * i), .Maker = aobjMaker(i Mod 2)})
        Next
        Return objList
    End Function

    Private Shared Function Names(ByVal vobjList As IEnumerable) As String
        Return String.Join(",", vobjList.Cast(Of Part).Select(Function(p) p.Name))
    End Function

    Private Shared Function Sorts(ByVal ParamArray vobjSorts() As Object) As ListSortDescriptionCollection
        Return New ListSortDescriptionCollection(Enumerable.Range(0, vobjSorts.Length \ 2).Select(Function(i) New ListSortDescription(Props(CStr(vobjSorts(2 * i))), CType(vobjSorts(2 * i + 1), ListSortDirection))).ToArray)
    End Function

    <Theory, InlineData("EcBindingList"), InlineData("EcList")>
    Public Sub FilterSyntax(ByVal vstrKind As String)
        Dim objList As IBindingListView = NewList(vstrKind)
        For Each objCase In {Tuple.Create("Qty>1 & Price<3.0", "b,c,e"), Tuple.Create("Qty=1 | Name='e'", "a,e"),
                             Tuple.Create("(Qty>2 | Price<1.0) & Name<>'c'", "e,d"), Tuple.Create("Qty >= 2, Qty <= 3", "b,c"),
                             Tuple.Create("Name LIKE 'b%' | Name like '?'", "b,a,c,d,e"), Tuple.Create("Name LIKE 'x%'", ""),
                             Tuple.Create("Made>#01/15/2024 00:00:00#", "c,d,e"), Tuple.Create("Maker.Name='m2'", "b,d"),
                             Tuple.Create("Qty<-1", "")}
            objList.Filter = objCase.Item1
            Assert.Equal(objCase.Item2, Names(objList))
            Assert.Equal(objCase.Item1, objList.Filter)
        Next
        objList.RemoveFilter()
        Assert.Equal("a,b,c,d,e", Names(objList))
        Assert.Equal("", objList.Filter)
        Dim objErr = Assert.ThrowsAny(Of Exception)(Sub() objList.Filter = "Qty>>1")
        Assert.Equal("Filtro non valido: carattere '1' non atteso alla posizione 5.", objErr.Message)
        Assert.Equal("a,b,c,d,e", Names(objList))
        objList.Add(New Part With {.Name = "f", .Qty = 7})
        objList.Filter = "Qty>1"
        Assert.Equal("b,c,e,f", Names(objList))
    End Sub

    <Theory, InlineData("EcBindingList"), InlineData("EcList")>
    Public Sub SortByOneOrManyAndRemoveTheSort(ByVal vstrKind As String)
        Dim objList As IBindingListView = NewList(vstrKind)
        objList.ApplySort(Props("Qty"), ListSortDirection.Descending)
        Assert.Equal("e,c,b,a,d", Names(objList))
        Assert.True(objList.IsSorted)
        objList.Add(New Part With {.Name = "f", .Qty = 4})
        Assert.Equal("e,f,c,b,a,d", Names(objList))
        objList.RemoveSort()
        Assert.Equal("a,b,c,d,e,f", Names(objList))
        objList.Add(New Part With {.Name = "g", .Qty = 9})
        Assert.Equal("a,b,c,d,e,f,g", Names(objList))

        objList.ApplySort(Sorts("Price", ListSortDirection.Ascending, "Qty", ListSortDirection.Descending))
        Assert.Equal("g,f,d,c,a,e,b", Names(objList))
        objList.Filter = "Qty>2"
        Assert.Equal("g,f,c,e", Names(objList))
        objList.RemoveSort()
        Assert.Equal("c,e,f,g", Names(objList))
        objList.RemoveFilter()
        Assert.Equal("a,b,c,d,e,f,g", Names(objList))
    End Sub

    <Theory, InlineData("EcBindingList"), InlineData("EcList")>
    Public Sub RemoveSortOnAnUnsortedListLeavesTheNextFilterWorking(ByVal vstrKind As String)
        Dim objList As IBindingListView = NewList(vstrKind)
        objList.Filter = "Qty>1"
        objList.RemoveSort()
        objList.Add(New Part With {.Name = "f", .Qty = 7})
        Assert.Equal("b,c,e,f", Names(objList))
        objList.RemoveFilter()
        Assert.Equal("a,b,c,d,e,f", Names(objList))
        objList.RemoveSort()
        objList.Filter = "Qty<2"
        Assert.Equal("a,d", Names(objList))
        Dim objFresh As IBindingListView = NewList(vstrKind)
        objFresh.RemoveSort()
        objFresh.Filter = "Qty<2"
        Assert.Equal("a,d", Names(objFresh))
    End Sub

    <Theory, InlineData("EcBindingList"), InlineData("EcList")>
    Public Sub InsertRejectedByTheFilterStaysRejected(ByVal vstrKind As String)
        Dim objList As IBindingListView = NewList(vstrKind)
        objList.Filter = "Qty>1"
        Dim objErr = Assert.Throws(Of ItemNotInsertedException)(Sub() objList.Add(New Part With {.Name = "x", .Qty = 0}))
        Assert.Equal("L'elemento non soddisfa il filtro corrente e non è stato inserito.", objErr.Message)
        Assert.Throws(Of ItemNotInsertedException)(Sub() objList.Add(New Part With {.Name = "y", .Qty = 1}))
        objList.Add(New Part With {.Name = "z", .Qty = 9})
        Assert.Equal("b,c,e,z", Names(objList))
        objList.RemoveFilter()
        Assert.Equal("a,b,c,d,e,z", Names(objList))
        objList = NewList(vstrKind)
        objList.Filter = "Maker.Name='m2'"
        Assert.Throws(Of NullReferenceException)(Sub() objList.Add(New Part With {.Name = "x"}))
        Assert.Equal("b,d", Names(objList))
        objList.RemoveFilter()
        Assert.Equal("a,b,c,d,e", Names(objList))
    End Sub

    <Theory, InlineData("EcBindingList"), InlineData("EcList")>
    Public Sub RemovedItemsMoveAtAndGetCopy(ByVal vstrKind As String)
        Dim objList As Object = NewList(vstrKind)
        CType(objList, IBindingList).ApplySort(Props("Name"), ListSortDirection.Descending)
        objList.MoveAt(0, 2)
        Assert.Equal("e,d,c,b,a", Names(objList))
        CType(objList, IBindingList).RemoveSort()
        objList.SaveRemovedItems = True
        Dim objA As Part = objList(0)
        objList.RemoveAt(0)
        Assert.Equal("a", Names(objList.RemovedItems))
        objList.MoveAt(0, 2)
        Assert.Equal("c,d,b,e", Names(objList))
        Dim objCopy As EcBindingList(Of Part) = objList.GetCopy()
        Assert.Equal("c,d,b,e", Names(objCopy))
        objCopy.RemoveAt(0)
        Assert.Equal(4, objList.Count)
        objList.Add(objA)
        Assert.Empty(objList.RemovedItems)
        objList.Clear()
        Assert.Equal("a,b,c,d,e", Names(CType(objList.RemovedItems, List(Of Part)).OrderBy(Function(p) p.Name)))

        objList = NewList(vstrKind)
        objList.SaveRemovedItems = True
        CType(objList, IBindingList).ApplySort(Props("Qty"), ListSortDirection.Descending)
        CType(objList, IBindingList).RemoveSort()
        Assert.Equal("a,b,c,d,e", Names(objList))
        Assert.Empty(objList.RemovedItems)
        CType(objList, IBindingList).ApplySort(Props("Qty"), ListSortDirection.Descending)
        CType(objList, IList).Clear()
        Assert.Equal("e,c,b,a,d", Names(objList.RemovedItems))
    End Sub

    <Fact>
    Public Sub NewRowCommittedAtTheTopRaisesAfterUpdate()
        Dim objUpdated As New List(Of Object)
        Dim objBindingList As New EcBindingList(Of Part)
        AddHandler objBindingList.AfterUpdate, Sub(sender, e) objUpdated.Add(sender)
        Dim objList As New EcList(Of Part)
        AddHandler objList.AfterUpdate, Sub(objItem, e) objUpdated.Add(objItem)
        For Each objEmpty As IBindingList In {objBindingList, objList}
            Dim cm = CType(New BindingContext().Item(objEmpty), CurrencyManager)
            cm.AddNew()
            cm.EndCurrentEdit()
            Assert.Same(objEmpty(0), objUpdated.Last)
        Next
        Assert.Equal(2, objUpdated.Count)
    End Sub

    <Theory, InlineData("EcBindingList"), InlineData("EcList")>
    Public Sub SortWithMissingValuesPutsThemFirst(ByVal vstrKind As String)
        Dim objList As IBindingListView = NewList(vstrKind)
        CType(objList(1), Part).Name = Nothing
        CType(objList(3), Part).Name = Nothing
        objList.ApplySort(Props("Name"), ListSortDirection.Ascending)
        Assert.Equal(",,a,c,e", Names(objList))
        objList.ApplySort(Props("Name"), ListSortDirection.Descending)
        Assert.Equal("e,c,a,,", Names(objList))
    End Sub

    <Fact>
    Public Sub StringNaturalComparerOrdersNumbersByValue()
        Dim objCmp As New StringNaturalComparer
        Assert.True(objCmp.Compare("a2", "a10") < 0)
        Assert.True(objCmp.Compare("A10", "a9") > 0)
        Dim objNames As New List(Of String) From {"v10", "v2", "V1b", "v1a", "", "u20"}
        objNames.Sort(objCmp)
        Assert.Equal({"", "u20", "v1a", "V1b", "v2", "v10"}, objNames)
    End Sub

    Public Class Room
        Inherits ElementoGenerico
        Private mstrName As String
        Public Property Name As String
            Get
                Return mstrName
            End Get
            Set(ByVal value As String)
                mstrName = value
                SetModified()
            End Set
        End Property
    End Class

    Public Class Project
        Inherits BaseDataModel
        Public Property Main As Room
        Public Property Rooms As New List(Of Room)
    End Class

    <Fact>
    Public Sub DataItemsTrackTheirStateThroughTheTree()
        Dim objPrj As New Project With {.Main = New Room With {.Name = "Centrale"}}
        objPrj.Rooms.Add(New Room With {.Name = "Cucina"})
        Assert.Equal(DataRowState.Modified, objPrj.State)
        objPrj.SetParents()
        objPrj.SetUnchanged(True)
        Assert.False(objPrj.IsToSave())
        Assert.Same(objPrj, objPrj.Main.Parent)
        Assert.Same(objPrj, objPrj.Rooms(0).Parent)
        Assert.Same(objPrj, objPrj.Rooms(0).GrandFather(GetType(BaseDataModel)))

        Dim objChanged As New List(Of String)
        AddHandler objPrj.PropertyChanged, Sub(s, e) objChanged.Add(e.PropertyName)
        objPrj.NomeStudio = ""
        Assert.False(objPrj.IsToSave())
        objPrj.Rooms(0).Name = "Bagno"
        Assert.True(objPrj.IsToSave())
        Assert.Equal(DataRowState.Unchanged, objPrj.State)
        objPrj.SetUnchanged(True)
        objPrj.NomeStudio = "Studio"
        Assert.Equal({"NomeStudio"}, objChanged)
        Assert.Equal(DataRowState.Modified, objPrj.State)
        objPrj.SetAdded()
        objPrj.SetModified()
        Assert.Equal(DataRowState.Added, objPrj.State)
        objPrj.SetDetached()
        objPrj.NomeEdificio = "Villa"
        Assert.Equal({"NomeStudio"}, objChanged)
        Assert.Equal(DataRowState.Detached, objPrj.State)
        objPrj.UnSetDetached()
        Assert.Equal(DataRowState.Unchanged, objPrj.State)
    End Sub

    <Fact>
    Public Sub CloneAndCopyFrom()
        Dim objPrj As New Project With {.NomeStudio = "Studio", .Version = 3, .Main = New Room With {.Name = "Centrale"}}
        objPrj.SetUnchanged()
        Dim objSenders As New List(Of Object)
        AddHandler objPrj.PropertyChanged, Sub(s, e) objSenders.Add(s)
        Dim objClone As Project = objPrj.Clone()
        objClone.NomeStudio = "Altro"
        Assert.Empty(objSenders)
        Assert.True(objClone.IsClone)
        Assert.Equal(DataRowState.Added, objClone.State)
        Assert.Same(objPrj.Main, objClone.Main)
        objPrj.CloneState = DataRowState.Unchanged
        Assert.Equal(DataRowState.Unchanged, CType(objPrj.Clone(), Project).State)

        Dim objCopy As New Project
        objCopy.SetUnchanged()
        objCopy.CopyFrom(objPrj)
        Assert.Equal("Studio", objCopy.NomeStudio)
        Assert.Equal(3, objCopy.Version)
        Assert.Null(objCopy.Main)
        Assert.Equal(DataRowState.Modified, objCopy.State)
    End Sub
End Class
