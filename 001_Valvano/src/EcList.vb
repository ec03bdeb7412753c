Imports System.ComponentModel
''' <summary>
''' A BindingList that also implements IBindingListView. Besides the visible items it keeps shadow
''' lists: the unsorted order, the unfiltered items, all items, and the removed items. These let a
''' sort or filter be removed and let an insert respect both. creationStatus records how the lists
''' relate at any moment.
''' </summary>
Public Class EcList(Of T)
    Inherits BindingList(Of T)
    Implements IBindingListView

    '   Dichiarazioni variabili
    Private mblnSorted As Boolean = False
    Private mSortDirection As ListSortDirection = ListSortDirection.Ascending
    Private mSortProperty As PropertyDescriptor = Nothing

    ''' <summary>
    ''' Order of the visible items before the first sort, which RemoveSortCore restores. Later sorts
    ''' keep this snapshot, so removing a sort goes back to the order before any sort, not the order
    ''' of the previous sort.
    ''' </summary>
    Private mlstCollectionNotSorted As New List(Of T)
    ''' <summary>
    ''' The items a filter is evaluated against, which RemoveFilter puts back into view. In
    ''' sorted-then-filtered states they are stored in sorted order.
    ''' </summary>
    Private mlstCollectionNotFiltered As New List(Of T)
    ''' <summary>
    ''' Every item regardless of filter or sort. It is filled from the visible items on the first
    ''' sort or filter applied to a None list. OriginalList returns it in every state except None.
    ''' </summary>
    Private mlstPlainCollection As New List(Of T)
    ''' <summary>
    ''' Filled only while mblnSaveRemovedItems is True. An item that is added again is taken back
    ''' out by ClearFromRemovedList.
    ''' </summary>
    Private mlstRemovedItems As New List(Of T)

    Private mstrFilter As String = ""
    ''' <summary>
    ''' Hashtable key under which ParseExpressionsString stores the postfix string. It cannot
    ''' collide with the expression keys, which are "1", "2" and so on.
    ''' </summary>
    Private Const STRINGA_OPERAZIONI As String = "operazioni"
    Private Const ESCAPE As Char = "\"c

    Private mblnAdvancedSorting As Boolean = False
    Private mlstSortDesc As ListSortDescriptionCollection

    Private menuListStatus As creationStatus = creationStatus.None
    Private mhtbExpressions As Hashtable
    Private menuCurrentOperation As currentStatus = currentStatus.Idle

    Private mblnSaveRemovedItems As Boolean = False

    ''' <summary>
    ''' Receives a ListChangedEventArgs of type ItemAdded with the index, passed as EventArgs.
    ''' </summary>
    Public Event AfterAddNew(ByVal Item As T, ByVal e As System.EventArgs)
    Public Event AfterUpdate(ByVal Item As T, ByVal e As System.EventArgs)
    Public Event BeforeDelete(ByVal Item As T, ByVal e As System.ComponentModel.CancelEventArgs) 'Event remove prop vuota sfasata
    Public Event Moved(ByVal sender As Valvano.EcList(Of T), ByVal e As System.ComponentModel.ListChangedEventArgs)

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal vblnSaveRemovedItems As Boolean)
        mblnSaveRemovedItems = vblnSaveRemovedItems
    End Sub

    '   Ricerca standard (senza opzioni)
    Protected Overrides ReadOnly Property SupportsSearchingCore() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Returns the index of the first item whose property equals objValue. It returns -1 when there
    ''' is no match or when objPropDesc is Nothing. Items whose runtime type is neither the
    ''' descriptor's component type nor derived from it are skipped, so the descriptor is never read
    ''' from an unrelated type. The test is objValue.Equals(property value), so the search value's
    ''' own Equals decides the match.
    ''' </summary>
    Protected Overrides Function FindCore(ByVal objPropDesc As System.ComponentModel.PropertyDescriptor, ByVal objValue As Object) As Integer
        '   Dichiarazione variabili
        Dim intOutput As Integer = -1 'meglio -1 poichè ad un indice di 0 corrisponde un oggetto trovato
        '   Ricerca della proprietà specificata nella lista
        If objPropDesc IsNot Nothing Then
            For i As Integer = 0 To Me.Items.Count - 1
                '   Se la proprietà è dell'item specificato allora la si valuta
                If Me.Items(i).GetType Is objPropDesc.ComponentType OrElse _
                    Me.Items(i).GetType.IsSubclassOf(objPropDesc.ComponentType) = True Then
                    If objValue.Equals(objPropDesc.GetValue(Me.Items(i))) = True Then
                        intOutput = i
                        Exit For
                    End If
                End If
            Next
        End If
        Return intOutput
    End Function

    '   Proprietà di ordinamento
    Protected Overrides ReadOnly Property SupportsSortingCore() As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property IsSortedCore() As Boolean
        Get
            Return mblnSorted
        End Get
    End Property

    Protected Overrides ReadOnly Property SortDirectionCore() As System.ComponentModel.ListSortDirection
        Get
            Return mSortDirection
        End Get
    End Property

    Protected Overrides ReadOnly Property SortPropertyCore() As System.ComponentModel.PropertyDescriptor
        Get
            Return mSortProperty
        End Get
    End Property

    '   Ordinamento
    'Applica un ordinamento standard alla lista
    Protected Overrides Sub ApplySortCore(ByVal [property] As System.ComponentModel.PropertyDescriptor, ByVal direction As System.ComponentModel.ListSortDirection)
        ' Set to PlainSorting so ApplySortInternal picks the plain sorted states. The previous
        ' value is restored afterwards because this also runs nested inside InsertItem, Filter and
        ' RemoveFilter.
        Dim initialStatus As currentStatus = menuCurrentOperation
        menuCurrentOperation = currentStatus.PlainSorting
        mblnAdvancedSorting = False
        mSortDirection = direction
        mSortProperty = [property]
        Dim comparer As SortComparer(Of T) = New SortComparer(Of T)([property], direction)
        ApplySortInternal(comparer)
        menuCurrentOperation = initialStatus
    End Sub

    'Rimuove l'ordinamento a seconda dello stato della lista
    Protected Overrides Sub RemoveSortCore()
        'Salvo lo stato attuale in una variabile per poterlo cambiare
        Dim currentListStatus As creationStatus = menuListStatus
        ' Puts back the order saved in mlstCollectionNotSorted. In sorted-then-filtered states
        ' that snapshot holds all items as they were before the sort, so the filter is applied
        ' again over it. In filtered-then-sorted states it holds only the filtered items, so the
        ' filter is kept and the state becomes Filtered.
        Dim status As creationStatus = menuListStatus
        Dim opStatus As currentStatus = menuCurrentOperation
        menuCurrentOperation = currentStatus.RemovingSort
        menuListStatus = creationStatus.ShutUpAndWork

        Select Case status
            Case creationStatus.PlainSorted, creationStatus.AdvanceSorted
                Me.Clear()
                For Each Item As T In mlstCollectionNotSorted
                    MyBase.Add(Item)
                Next
                currentListStatus = creationStatus.None
            Case creationStatus.AdvanceSortedThenFiltered, creationStatus.PlainSortedThenFiltered
                'Divido in due operazioni:
                '1)Rimuovere l'ordinamento
                '2)Applicare il filtro
                Me.Clear()
                For Each Item As T In mlstCollectionNotSorted
                    MyBase.Add(Item)
                Next
                mlstCollectionNotFiltered.Clear()
                If Me.Count > 0 Then
                    mlstCollectionNotFiltered.AddRange(Me)
                End If
                ' menuListStatus is ShutUpAndWork at this point, so the Filter setter only filters
                ' mlstCollectionNotFiltered into view.
                Me.Filter = mstrFilter
                currentListStatus = creationStatus.Filtered

            Case creationStatus.FilteredThenAdvanceSorted, creationStatus.FilteredThenPlainSorted
                'Rimuovo esclusivamente l'ordinamento e tengo conto della filtro
                Me.Clear()
                For Each Item As T In mlstCollectionNotSorted
                    MyBase.Add(Item)
                Next
                currentListStatus = creationStatus.Filtered
            Case creationStatus.Filtered, creationStatus.None
                'Non devo fare nulla
        End Select
        menuCurrentOperation = opStatus
        menuListStatus = currentListStatus
        mblnAdvancedSorting = False
    End Sub

    '   Ins/Canc
    'Cancella i valori a seconda dello stato della lista
    Protected Overrides Sub ClearItems()
        ' Bookkeeping runs only when no operation is in progress. Filter, sort and removal code
        ' clear the visible list only to rebuild it, and must not drop items from the shadow lists
        ' or record them as removed.
        If menuCurrentOperation = currentStatus.Idle Then
            Select Case menuListStatus
                ' A filtered view holds only part of the items, so only the visible ones leave the
                ' shadow lists. Items hidden by the filter stay in mlstCollectionNotFiltered and
                ' mlstPlainCollection.
                Case creationStatus.Filtered
                    '   Cancellazione lista filtrata
                    For Each objItem As T In Me
                        '   Mantengo in memoria gli oggetti eliminati dalla lista
                        mlstCollectionNotFiltered.Remove(objItem)
                        mlstPlainCollection.Remove(objItem)
                        If mblnSaveRemovedItems = True Then
                            mlstRemovedItems.Add(objItem)
                        End If
                    Next
                Case creationStatus.AdvanceSortedThenFiltered, creationStatus.FilteredThenAdvanceSorted, creationStatus.FilteredThenPlainSorted, creationStatus.PlainSortedThenFiltered
                    '   Cancellazione lista non ordinata
                    '   Cancellazione lista filtrata
                    '   Cancellazione lista non filtrata
                    For Each objItem As T In Me
                        '   Mantengo in memoria gli oggetti eliminati dalla lista
                        mlstCollectionNotFiltered.Remove(objItem)
                        mlstPlainCollection.Remove(objItem)
                        mlstCollectionNotSorted.Remove(objItem)
                        If mblnSaveRemovedItems = True Then
                            mlstRemovedItems.Add(objItem)
                        End If
                    Next
                Case Else
                    '   Cancellazione lista filtrata
                    '   Cancellazione lista non ordinata
                    mlstCollectionNotFiltered.Clear()
                    mlstCollectionNotSorted.Clear()
                    mlstPlainCollection.Clear()
                    If mblnSaveRemovedItems = True Then
                        mlstRemovedItems.AddRange(Me)
                    End If
            End Select
        End If
        MyBase.ClearItems()
    End Sub

    ''' <summary>
    ''' Committing a new row raises AfterUpdate, at index 0 too.
    ''' </summary>
    Public Overrides Sub EndNew(ByVal vintIndex As Integer)
        MyBase.EndNew(vintIndex) 'Mette null prop vuota
        If vintIndex >= 0 Then
            Dim e As New System.EventArgs
            RaiseEvent AfterUpdate(Me.Items(vintIndex), e)
        End If
    End Sub

    Protected Overrides Sub RemoveItem(ByVal vintIndex As Integer)
        ' A BeforeDelete handler can cancel the removal; the item then stays and nothing is
        ' recorded. Every read of the item by vintIndex happens before MyBase.RemoveItem, which
        ' shifts later items down. The shadow lists use List.Remove, which drops the first equal
        ' entry, so with duplicates it may not be the same entry as the one at vintIndex.
        Dim e As New System.ComponentModel.CancelEventArgs
        RaiseEvent BeforeDelete(Me.Items(vintIndex), e)
        If e.Cancel = False Then 'remove prop vuota sfasata
            'Elimino l'item dalle previste liste
            Select Case menuListStatus
                Case creationStatus.Filtered
                    If mlstCollectionNotFiltered.Contains(MyBase.Item(vintIndex)) = True Then
                        mlstCollectionNotFiltered.Remove(MyBase.Item(vintIndex))
                    End If
                Case creationStatus.AdvanceSorted, creationStatus.PlainSorted
                    If mlstCollectionNotSorted.Contains(MyBase.Item(vintIndex)) = True Then
                        mlstCollectionNotSorted.Remove(MyBase.Item(vintIndex))
                    End If
                ' In the None state the shadow lists are not relied on, so only the visible list
                ' matters here.
                Case creationStatus.None
                    'Non faccio nulla perchè voglio che risulti pienamente compatibile con la canc della List<T>
                Case Else
                    If mlstCollectionNotSorted.Contains(MyBase.Item(vintIndex)) = True Then
                        mlstCollectionNotSorted.Remove(MyBase.Item(vintIndex))
                    End If
                    If mlstCollectionNotFiltered.Contains(MyBase.Item(vintIndex)) = True Then
                        mlstCollectionNotFiltered.Remove(MyBase.Item(vintIndex))
                    End If
            End Select
            '   Mantengo in memoria gli oggetti eliminati dalla lista
            If mblnSaveRemovedItems = True Then
                mlstRemovedItems.Add(MyBase.Item(vintIndex))
            End If

            mlstPlainCollection.Remove(MyBase.Item(vintIndex))
            'Notifico l'eliminazione alla lista
            MyBase.RemoveItem(vintIndex)
        End If
    End Sub

    'Inserisce un item a seconda dello stato della lista
    Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As T)
        'Aggiungo l'oggetto a seconda dello stato della lista
        Dim originalStatus As creationStatus = menuListStatus
        Dim status As creationStatus = menuListStatus
        Dim initialStatus As currentStatus = menuCurrentOperation
        Dim intialFilter As String = mstrFilter
        ' Only an Idle operation does the state-aware insert. Internal rebuilds (filter, sort,
        ' remove filter, CheckInsertion) call InsertItem, MyBase.Add or MyBase.Insert while
        ' menuCurrentOperation holds another value. Those calls fall into Case Else as a plain
        ' insert that leaves the shadow lists alone.
        Select Case menuCurrentOperation
            Case currentStatus.Idle
                ' menuListStatus is parked at ShutUpAndWork while inserting. The Filter, ApplySort
                ' and RemoveFilter calls made below then match none of their state cases and only
                ' do their raw work. The saved status is put back at the end.
                menuCurrentOperation = currentStatus.Inserting
                menuListStatus = creationStatus.ShutUpAndWork
                Try
                Select Case originalStatus
                    Case creationStatus.None
                        'Aggiungo l'oggetto solo alla lista base
                        MyBase.InsertItem(index, item)
                        ClearFromRemovedList(item)
                        RaiseEvent AfterAddNew(MyBase.Items.Item(index), New System.ComponentModel.ListChangedEventArgs(ListChangedType.ItemAdded, index))

                    Case creationStatus.Filtered
                        'Aggiungo l'oggetto a tutte le liste che lo possono contenere
                        CheckInsertion(item, index, True, index = Me.Count)

                    ' The item sits at index only until the sort below runs, then it moves to its
                    ' place in the sort order. AfterAddNew is raised before the sort, with the
                    ' index the item had at that moment.
                    Case creationStatus.PlainSorted
                        '   Salvo l'oggetto nelle liste non ordinate e non filtrate
                        mlstPlainCollection.Add(item)
                        mlstCollectionNotSorted.Insert(index, item)
                        ' MyBase.Insert comes back into InsertItem, but with the operation set to
                        ' Inserting it takes the plain Case Else path.
                        MyBase.Insert(index, item)
                        ClearFromRemovedList(item)
                        RaiseEvent AfterAddNew(MyBase.Items.Item(index), New System.ComponentModel.ListChangedEventArgs(ListChangedType.ItemAdded, index))
                        'Applico l'ordinamento
                        Me.ApplySortCore(Me.mSortProperty, Me.mSortDirection)


                    Case creationStatus.AdvanceSorted
                        'Salvo l'oggetto nelle sole liste non ordinate
                        mlstPlainCollection.Add(item)
                        mlstCollectionNotSorted.Insert(index, item)
                        MyBase.Insert(index, item)
                        ClearFromRemovedList(item)
                        RaiseEvent AfterAddNew(MyBase.Items.Item(index), New System.ComponentModel.ListChangedEventArgs(ListChangedType.ItemAdded, index))
                        'Applico l'ordinamento
                        Me.ApplySort(mlstSortDesc)
                    ' The item is only tested here (insert False). If it fails the filter,
                    ' CheckInsertion throws and nothing below runs.
                    Case creationStatus.AdvanceSortedThenFiltered
                        'Cerco, e se lo trovo lo aggiungo alle liste
                        If CheckInsertion(item, index, False, index = Me.Count) = True Then
                            ' Setting Filter to "" removes the filter and also overwrites
                            ' mstrFilter with "". That is why the text was saved in intialFilter
                            ' first and is set back at the end. While the filter is off, the item
                            ' joins the full list and the sort is reapplied.
                            ' mlstCollectionNotFiltered is then refreshed from the sorted full
                            ' list so the filter runs over it again.
                            Me.Filter = ""
                            mlstPlainCollection.Add(item)
                            mlstCollectionNotSorted.Insert(index, item)
                            MyBase.Insert(index, item)
                            ClearFromRemovedList(item)
                            Me.ApplySort(mlstSortDesc)
                            mlstCollectionNotFiltered.Clear()
                            mlstCollectionNotFiltered.AddRange(Me)
                            Me.Filter = intialFilter
                        End If
                    Case creationStatus.PlainSortedThenFiltered
                        'Cerco, e se lo trovo lo aggiungo alle liste
                        If CheckInsertion(item, index, False, index = Me.Count) = True Then
                            Me.Filter = ""
                            mlstPlainCollection.Add(item)
                            mlstCollectionNotSorted.Insert(index, item)
                            MyBase.Insert(index, item)
                            ClearFromRemovedList(item)
                            Me.ApplySortCore(Me.mSortProperty, Me.mSortDirection)
                            mlstCollectionNotFiltered.Clear()
                            mlstCollectionNotFiltered.AddRange(Me)
                            Me.Filter = intialFilter
                        End If
                    ' In a filtered-then-sorted list the unsorted snapshot is the filtered set.
                    ' After the item is added, the snapshot is rebuilt from the visible items and
                    ' the sort is reapplied, so the new item ends wherever the sort puts it.
                    Case creationStatus.FilteredThenAdvanceSorted
                        'Cerco, e se lo trovo lo aggiungo alle liste
                        CheckInsertion(item, index, True, index = Me.Count)
                        'Riapplico l'ordinamento sfruttando l'aggiornamento della lista non ordinata
                        mlstCollectionNotSorted.Clear()
                        mlstCollectionNotSorted.AddRange(Me)
                        Me.ApplySort(mlstSortDesc)
                    Case creationStatus.FilteredThenPlainSorted
                        'Cerco, e se lo trovo lo aggiungo alle liste
                        CheckInsertion(item, index, True, index = Me.Count)
                        'Riapplico l'ordinamento sfruttando l'aggiornamento della lista non ordinata
                        mlstCollectionNotSorted.Clear()
                        mlstCollectionNotSorted.AddRange(Me)
                        Me.ApplySortCore(mSortProperty, mSortDirection)
                End Select
                Finally
                menuListStatus = status
                menuCurrentOperation = initialStatus
                End Try

            Case Else
                MyBase.InsertItem(index, item)
                ClearFromRemovedList(item)
        End Select
    End Sub

    'Applica l'ordinamento standard
    Private Sub ApplySortInternal(ByVal comparer As SortComparer(Of T))
        ' Brings the shadow lists and the state in line with the sort about to run, then sorts the
        ' backing List(Of T) in place. The resulting state depends on menuCurrentOperation:
        ' AdvancedSorting leads to the advanced sorted states, and PlainSorting to the plain ones.
        Dim i As Integer = 0
        Dim curStat As creationStatus = menuListStatus
        Dim status As creationStatus = menuListStatus
        menuListStatus = creationStatus.ShutUpAndWork

        Select Case status
            Case creationStatus.AdvanceSorted

                Select Case menuCurrentOperation
                    Case currentStatus.AdvancedSorting
                        curStat = creationStatus.AdvanceSorted
                    Case currentStatus.PlainSorting
                        curStat = creationStatus.PlainSorted
                End Select
            ' Sorting a sorted-then-filtered list turns it into a filtered-then-sorted one. The
            ' full list is rebuilt from mlstPlainCollection and filtered again, and the filtered
            ' items become the unsorted snapshot.
            Case creationStatus.AdvanceSortedThenFiltered
                'Divido in due operazioni e faccio solo il giro con il filtro senza ordinamento
                'Svuoto la lista e aggiungo solo gli elementi da visualizzare
                Me.Clear()
                mlstCollectionNotFiltered.Clear()
                'Aggiornamento lista non ordinata
                If mlstPlainCollection.Count > 0 Then
                    For Each Item As T In mlstPlainCollection
                        InsertItem(i, Item)
                        i += 1
                    Next
                    ' Reloaded because the Filter setter below, running under ShutUpAndWork,
                    ' filters only this list.
                    mlstCollectionNotFiltered.AddRange(mlstPlainCollection)
                End If
                'Riapplico il filtro
                Me.Filter = mstrFilter
                '   Aggiorno la lista non ordinata
                mlstCollectionNotSorted.Clear()
                If Me.Count > 0 Then
                    mlstCollectionNotSorted.AddRange(Me)
                End If
                curStat = nextCreationState()
            Case creationStatus.Filtered
                '   L'ordinamento standard avviene solo su tutti gli oggetti
                mlstCollectionNotSorted.Clear()
                If Me.Count > 0 Then
                    mlstCollectionNotSorted.AddRange(Me)
                End If
                curStat = nextCreationState()
            Case creationStatus.FilteredThenAdvanceSorted
                curStat = nextCreationState()
            Case creationStatus.FilteredThenPlainSorted
                curStat = nextCreationState()
            Case creationStatus.None
                'Lista base
                '   Clear lista piatta
                '   AddRange lista piatta
                '   Clear lista non ordinata
                '   AddRange lista non ordinata
                'Svuoto la lista piatta e la aggiorno
                mlstCollectionNotSorted.Clear()
                ' From None, the current items become both the full list and the unsorted
                ' snapshot, so RemoveSortCore and a later filter have something to restore.
                mlstPlainCollection.Clear()
                If Me.Count > 0 Then
                    mlstCollectionNotSorted.AddRange(Me)
                    mlstPlainCollection.AddRange(Me)
                End If

                Select Case menuCurrentOperation
                    Case currentStatus.AdvancedSorting
                        curStat = creationStatus.AdvanceSorted
                    Case currentStatus.PlainSorting
                        curStat = creationStatus.PlainSorted
                End Select


            ' The list is already sorted, so the unsorted snapshot taken at the first sort is
            ' kept.
            Case creationStatus.PlainSorted
                'Lista base ordinata (senza filtri)
                Select Case menuCurrentOperation
                    Case currentStatus.AdvancedSorting
                        curStat = creationStatus.AdvanceSorted
                    Case currentStatus.PlainSorting
                        curStat = creationStatus.PlainSorted
                End Select
            Case creationStatus.PlainSortedThenFiltered
                'Lista base ordinata filtrata
                '   Clear lista piatta
                '   AddRange lista piatta
                '   Filter lista piatta
                '   Clear lista non ordinata
                '   AddRange lista non ordinata
                Me.Clear()
                mlstCollectionNotFiltered.Clear()
                If mlstPlainCollection.Count > 0 Then
                    For Each objOrderedItem As T In mlstPlainCollection
                        InsertItem(i, objOrderedItem)
                        i += 1
                    Next
                    mlstCollectionNotFiltered.AddRange(mlstPlainCollection)
                End If
                Me.Filter = mstrFilter
                mlstCollectionNotSorted.Clear()
                If Me.Count > 0 Then
                    mlstCollectionNotSorted.AddRange(Me)
                End If
                curStat = nextCreationState()
        End Select

        '   Operazioni comuni dell'ordinamento
        mblnSorted = False
        Dim lstItems As List(Of T) = TryCast(Me.Items, List(Of T))
        If lstItems IsNot Nothing Then
            ' List(Of T).Sort is not stable, so items that compare equal may change their relative
            ' order. Sorting the backing list directly raises no ListChanged events, which is why
            ' a Reset follows to make bound controls reload.
            lstItems.Sort(comparer)
            mblnSorted = True

            ' Notifica alla lista l'ordinamento di tutti gli oggetti presenti
            OnListChanged(New System.ComponentModel.ListChangedEventArgs(ListChangedType.Reset, -1))
            menuListStatus = curStat 'Riporto lo stato allo stato originale 
        End If
    End Sub

    ''' <summary>
    ''' Gives the filtered-then-sorted state that matches the sort in progress. It is meaningful
    ''' only while menuCurrentOperation is AdvancedSorting or PlainSorting.
    ''' </summary>
    Private Function nextCreationState() As creationStatus
        Select Case menuCurrentOperation
            Case currentStatus.AdvancedSorting
                Return creationStatus.FilteredThenAdvanceSorted
            Case currentStatus.PlainSorting
                Return creationStatus.FilteredThenPlainSorted
        End Select
    End Function

    'Verifica la coerenza dell'inserimento o creazione nuovo
    Private Function CheckInsertion(ByVal item As T, ByVal index As Integer, ByVal insert As Boolean, ByVal vblnAdd As Boolean) As Boolean
        ' Tests one item against the current filter. It swaps mlstCollectionNotFiltered for a list
        ' holding only that item, applies mstrFilter and checks whether the item survives. Both
        ' the backing list and the visible items are restored before anything is added. With
        ' insert False it only tests. With insert True it also adds the item to
        ' mlstPlainCollection, mlstCollectionNotFiltered and the visible list at index. An item
        ' that fails the filter is never added and raises ItemNotInsertedException.
        Dim lstBakNotFiltered As New List(Of T)
        Dim lstBakFiltered As New List(Of T)
        Dim blnIsContained As Boolean = False
        Dim i As Integer = 0

        lstBakNotFiltered.AddRange(mlstCollectionNotFiltered)
        mlstCollectionNotFiltered.Clear()
        mlstCollectionNotFiltered.Add(item)
        lstBakFiltered.AddRange(Me)
        ' menuListStatus is ShutUpAndWork here, set by InsertItem, so the Filter setter skips its
        ' state transitions and filters just the single-item list. With an empty mstrFilter this
        ' goes through RemoveFilter instead, which shows the single item, so every item passes.
        Try
        Me.Filter = mstrFilter
        Finally
        mlstCollectionNotFiltered.Clear()
        mlstCollectionNotFiltered.AddRange(lstBakNotFiltered)

        '   Cerco se l'oggetto è contenuto nella collection a seguito di filtri
        blnIsContained = Me.Contains(item)
        ' The visible list is rebuilt with MyBase.Insert while the operation is not Idle, so this
        ' Clear and these inserts touch no shadow list.
        Me.Clear()
        For i = 0 To lstBakFiltered.Count - 1
            MyBase.Insert(i, lstBakFiltered(i))
        Next
        End Try
        '   Se l'ho trovato allora lo aggiungo a tutte le liste
        If blnIsContained = True Then
            If insert = True Then
                ' vblnAdd is True when index equals Count, meaning the item goes at the end. In
                ' that case it is appended to the shadow lists rather than inserted at index.
                If vblnAdd = True Then
                    mlstPlainCollection.Add(item)
                    mlstCollectionNotFiltered.Add(item)
                Else
                    mlstPlainCollection.Insert(index, item)
                    mlstCollectionNotFiltered.Insert(index, item)
                End If
                MyBase.Insert(index, item)
                ClearFromRemovedList(item)
                RaiseEvent AfterAddNew(item, New System.ComponentModel.ListChangedEventArgs(ListChangedType.ItemAdded, index))
            End If
        Else
            Throw New ItemNotInsertedException(item, index, My.Resources.strBindListErr01)
        End If
        Return blnIsContained
    End Function

    ''' <summary>
    ''' An item added again no longer counts as removed. Only the first equal entry is taken out.
    ''' </summary>
    Private Sub ClearFromRemovedList(ByVal objItem As T)
        '   Se l'elemento è presente allora lo cancello dalla lista di quelli eliminati
        If mlstRemovedItems.Contains(objItem) = True Then
            mlstRemovedItems.Remove(objItem)
        End If
    End Sub

    '   Filtro
    'Estrae le varie espressioni dalla stringa di filtro
    Private Function ParseExpressionsString(ByVal vstrFilter As String) As Hashtable
        '   Dichiarazione variabili
        Dim strOutput As String = String.Empty
        ' Turns the filter text into a postfix string in which each comparison appears as its key
        ' in quotes. Each comparison is parsed into a FilterCriteria stored under that key. "&"
        ' and "," both mean AND and bind tighter than "|" (OR); parentheses group. Example: "A=1 &
        ' B=2 | C=3" gives keys "1", "2", "3" and the postfix "'1''2'&'3'|".
        Dim stkOpStack As New Stack(Of Char) 'Stack degli operatori 
        Dim intCurInd As Integer = 0 'Indice di lettura della stringa di input
        Dim chrCurChar As Char
        Dim htbOutput As New Hashtable 'Tabella hash in cui verranno contenute le espressioni come stringa e il relativo valore FilterCriterium
        Dim blnMustStep As Boolean = False
        Dim intExpNavigator As Integer = 1

        While intCurInd < vstrFilter.Length
            chrCurChar = vstrFilter.Chars(intCurInd)
            Select Case chrCurChar
                Case "&"c
                    '   Se lo stack degli operatori è vuoto o l'operatore sulla cima è una parentesi allora lo aggiungo allo stack
                    '   altrimenti allora lo inserisco nella stringa dell'espressione
                    If stkOpStack.Count = 0 OrElse (CType(stkOpStack.Peek, String) = "|" Or CType(stkOpStack.Peek, String) = "(") Then
                        stkOpStack.Push(chrCurChar)
                    Else
                        strOutput &= chrCurChar
                    End If
                    intCurInd += 1
                    blnMustStep = False
                Case ","c
                    '   Se lo stack degli operatori è vuoto o l'operatore sulla cima è una parentesi allora lo aggiungo allo stack
                    '   altrimenti allora lo inserisco nella stringa dell'espressione
                    If stkOpStack.Count = 0 OrElse (CType(stkOpStack.Peek, String) = "|" Or CType(stkOpStack.Peek, String) = "(") Then
                        stkOpStack.Push("&"c)
                    Else
                        strOutput &= "&"
                    End If
                    intCurInd += 1
                    blnMustStep = False
                Case "|"c
                    '   L'operatore | ha sempre una precedenza bassa, pertanto devo far uscire tutti gli operatori che hanno già assegnata la precedenza (tutti i precedenti)
                    '   fino a trovare una parentesi che delimiti una precedenza, se non ce ne sono lo inserisco senza il controllo della parentesi, inoltre non ci sono
                    '   ulteriori controlli sulla presenza di due | consecutivi (e così ancor di meno controlli su un |, ), quindi per deficienza di programmazione
                    '   non c'è alcun controllo sulla possibilità che l'utente possa inserire :
                    '   "((Proprieta1='valore1)" (è utilizzato il carattere ))
                    '   "((Proprieta1='valore1)|)" (è utilizzato il carattere |)
                    While stkOpStack.Count > 0 AndAlso CType(stkOpStack.Peek, String) <> "("
                        strOutput &= CStr(stkOpStack.Pop)
                    End While
                    stkOpStack.Push(chrCurChar)
                    intCurInd += 1
                    blnMustStep = False
                Case "("c
                    stkOpStack.Push(chrCurChar)
                    intCurInd += 1
                    blnMustStep = False
                Case ")"c
                    '   Se è stata letta una parentesi di apertura allora prelevo tutti gli operatori fino alla parentesi
                    '   altrimenti prelevo tutti gli operatori, se non ci sono operatori allora non prelevo alcun 
                    '   Leggo l'operatore , lo aggiungo all'espressione corrente
                    While stkOpStack.Count > 0 AndAlso CType(stkOpStack.Peek, String) <> "("
                        strOutput &= CStr(stkOpStack.Pop)
                    End While
                    '   Se ha incontrato una parentesi aperta in cima allareaallora la elimina
                    If CType(stkOpStack.Peek, String) = "(" Then stkOpStack.Pop()
                    intCurInd += 1
                    blnMustStep = False
                Case " "c
                    '   Leggo uno spazio rimangono nello stesso stato
                    intCurInd += 1
                    blnMustStep = False
                Case Else
                    '   Qualsiasi elemento letto deve essere incluso nella stringa di espressione e non può essere letto più di una volta
                    If blnMustStep = False Then
                        '   Se non è ancora stata letta alcuna espressione allora parso e memorizzo l'espressione come stringa e 
                        '   come criterio di filtro nella hash table
                        htbOutput.Add(intExpNavigator.ToString, ParseElementString(vstrFilter, intCurInd))
                        '   Aggiungo l'espressione alla stringa di output dell'espressione corrente
                        strOutput &= "'" & intExpNavigator.ToString & "'"
                        intExpNavigator += 1
                        ' ParseElementString advances intCurInd by reference. It stops either on
                        ' the character that ended the comparison or on the last character of the
                        ' text. The flag makes the next pass step over that last character instead
                        ' of starting a new comparison on it. An ending operator or parenthesis is
                        ' handled by its own case, which clears the flag.
                        blnMustStep = True
                    Else
                        intCurInd += 1
                        blnMustStep = False
                    End If
            End Select
        End While

        '   Quando ho terminato di leggere completamente la stringa devo prelevare tutti gli operatori rimasti nello stack
        While stkOpStack.Count > 0
            strOutput &= CStr(stkOpStack.Pop)
        End While

        htbOutput.Add(STRINGA_OPERAZIONI, strOutput)
        Return htbOutput
    End Function

    'Ritorna le informazioni sul filtro
    Private Function ParseElementString(ByVal vstrFilter As String, ByRef vintCurrentPosition As Integer) As FilterCriteria
        '   Dichiarazione variabili
        Dim chrCurChar As Char '   Carattere corrente
        ' State machine for one comparison: a property name, then one of =, <, >, <>, <=, >= or
        ' LIKE, then a value. A value is one of:
        Dim intCurStatus As parsingFilterState = parsingFilterState.pfsReadingPropertyName  '   Stato corrente della macchina a stati finiti
        Dim objCurDataType As Type = GetType(Integer) '   Tipo dell'oggetto da confrontare
        ' A "." typed in a number is stored as this separator, so Double.Parse, which uses the
        ' current culture, can read the value later. For example ".5" becomes "0", the separator,
        ' then "5".
        Dim strDecSep As String = EcBase.GetUserLocaleInfo(EcBase.eGlobalization.glDecimalSep) '   Separatore decimale
        Dim intCurLen As Integer = 0  '   Indice temporaneo utilizzato per tenere conto della lunghezza letta in una determinata proprietà (utilizzata per le date)
        Dim objOutCriterium As FilterCriteria  '   Oggetto FilterCriterium da restituire come parsing di un elemento

        objOutCriterium = New FilterCriteria
        objOutCriterium.PropertyName = ""
        objOutCriterium.TestType = Nothing
        If vstrFilter = "" Then Return objOutCriterium
        Do
            chrCurChar = vstrFilter.Chars(vintCurrentPosition)
            Select Case intCurStatus
                Case parsingFilterState.pfsError
                    '   Siamo in uno stato di errore, pertanto si devono lanciare un'eccezione
                    Exit Do
                Case parsingFilterState.pfsReadingPropertyName
                    '  Stato pronto per la lettura di una proprietà da confrontare
                    Select Case chrCurChar
                        ' A space ends the property name. The next non-space character must be an
                        ' operator or the L of LIKE, so LIKE always needs a space before it.
                        Case " "c
                            '   Se ho incontrato uno spazio allora ho completato la lettura della variabile e siamo nello stato per la
                            '   lettura dell'operatore, in questo caso dovrò valutare sia la presenza di un operatore sia quella di una
                            '   parola chiave, le quali possono comparire al posto dell'operatore
                            intCurStatus = parsingFilterState.pfsReadingOperator
                        Case "="c
                            '   Se ho incontrato un carattere = allora ho completato la lettura della proprietà e devo passare allo stato successivo,
                            '   non entrerò in alcuno degli altri stati
                            objOutCriterium.TestType = "="
                            intCurStatus = parsingFilterState.pfsEqualChar
                        ' "<" does not set TestType yet, because the next character decides
                        ' between "<", "<=" and "<>". pfsMinorChar sets it.
                        Case "<"c
                            '   Se ho incontrato un carattere < allora salvo il tipo minore e passo allo stato successivo
                            intCurStatus = parsingFilterState.pfsMinorChar
                        ' ">" is set now so that a following "=" can turn it into ">=" in
                        ' pfsMajorChar.
                        Case ">"c
                            '   Se ho incontrato un carattere > allora salvo il tipo maggiore e passo allo stato successivo
                            objOutCriterium.TestType = ">"
                            intCurStatus = parsingFilterState.pfsMajorChar
                        Case Else '    Sto leggendo una variabile
                            objOutCriterium.PropertyName &= chrCurChar
                    End Select
                Case parsingFilterState.pfsReadingOperator
                    Select Case chrCurChar
                        Case " "c
                            '   Ho già incontrato uno spazio ignoro
                            intCurStatus = intCurStatus
                        Case "="c
                            '   Se ho incontrato un carattere = allora salvo il tipo di controllo e
                            '   prossimo stato
                            objOutCriterium.TestType = "="
                            intCurStatus = parsingFilterState.pfsEqualChar
                        Case "<"c
                            '   Se ho incontrato un carattere < allora salvo il tipo minore e passo allo stato successivo
                            intCurStatus = parsingFilterState.pfsMinorChar
                        Case ">"c
                            '   Se ho incontrato un carattere > allora salvo il tipo maggiore e passo allo stato successivo
                            objOutCriterium.TestType = ">"
                            intCurStatus = parsingFilterState.pfsMajorChar
                        Case "L"c, "l"c
                            '   Se ho incontrato un carattere L allora sono nel possibile caso di un like (non c'è alcuna eccezione valida diversa dal like)
                            intCurStatus = parsingFilterState.pfsL
                        Case Else
                            intCurStatus = parsingFilterState.pfsError
                    End Select
                Case parsingFilterState.pfsL
                    '   Se ho incontrato una L allora voglio leggere il carattere successivo
                    If chrCurChar = "I"c OrElse chrCurChar = "i"c Then
                        intCurStatus = parsingFilterState.pfsI
                    Else
                        intCurStatus = parsingFilterState.pfsError
                    End If
                Case parsingFilterState.pfsI
                    '   Se ho incontrato una I allora voglio leggere il carattere successivo
                    If chrCurChar = "K"c OrElse chrCurChar = "k"c Then
                        intCurStatus = parsingFilterState.pfsK
                    Else
                        intCurStatus = parsingFilterState.pfsError
                    End If
                Case parsingFilterState.pfsK
                    '   Se ho incontrato una K allora voglio leggere il carattere successivo
                    If chrCurChar = "E"c OrElse chrCurChar = "e"c Then
                        intCurStatus = parsingFilterState.pfsE
                    Else
                        intCurStatus = parsingFilterState.pfsError
                    End If
                Case parsingFilterState.pfsE
                    Select Case chrCurChar
                        Case " "c
                            '   Ho già incontrato uno spazio ignoro
                            intCurStatus = intCurStatus
                        Case "'"c
                            '   Se ho incontrato un carattere ' allora è iniziato il valore stringa
                            '   Salvo il tipo di controllo = e passo allo stato di lettura dei valori stringa
                            objOutCriterium.TestType = "LIKE"
                            intCurStatus = parsingFilterState.pfsReadingStringValue
                        Case Else
                            intCurStatus = parsingFilterState.pfsError
                    End Select
                Case parsingFilterState.pfsEqualChar
                    '   Rimpiazzo il precedente valore se esiste
                    objOutCriterium.PropertyValue = ""
                    Select Case chrCurChar
                        Case "'"c
                            '   Se ho incontrato un carattere ' allora è iniziato il valore stringa
                            '   Salvo il tipo di controllo = e passo allo stato di lettura dei valori stringa
                            intCurStatus = parsingFilterState.pfsReadingStringValue
                        Case "-"c
                            '   Se trovo un simbolo di meno allora la assegno come primo numero
                            intCurStatus = parsingFilterState.pfsMinusChar
                            objOutCriterium.PropertyValue &= chrCurChar
                        Case "0"c To "9"c
                            '   Se ho incontrato un carattere numerico allora comincia la lettura del valore e imposto si ha lo stato
                            objOutCriterium.PropertyValue &= chrCurChar
                            intCurStatus = parsingFilterState.pfsReadingNumericValue
                        Case " "c
                            '   Ho già incontrato uno spazio ignoro
                            intCurStatus = intCurStatus
                        Case "."c
                            '   Se ho incontrato un carattere punto prima di altre cifre allora mi trovo in uno stato in cui la cifra prima del punto
                            '   non è stata immessa, questo caso riguarda gli input da utente e non dal codice e quindi mentre nel codice questo caso
                            '   potrebbe rappresentare un errore, nel caso dell'input dell'utente si può gestire il caso correggendolo, in queso 
                            '   caso inserendo uno zero
                            objOutCriterium.PropertyValue = "0"
                            objOutCriterium.PropertyValue &= strDecSep
                            intCurStatus = parsingFilterState.pfsDotChar
                        Case "#"c
                            objOutCriterium.ValueType = GetType(Date)
                            intCurStatus = parsingFilterState.pfsReadingMonth
                        Case Else
                            intCurStatus = parsingFilterState.pfsError
                    End Select
                Case parsingFilterState.pfsMinorChar  '   Ho letto prima del tipo di operatore un carattere <
                    '   Rimpiazzo il precedente valore se esiste
                    objOutCriterium.PropertyValue = ""
                    Select Case chrCurChar
                        Case ">"c
                            ' "<>" moves on to pfsMajorChar with TestType "<>". A further "="
                            ' there fails the ">" check, so "<>=" is rejected.
                            objOutCriterium.TestType = "<>"
                            intCurStatus = parsingFilterState.pfsMajorChar
                        Case "="c
                            objOutCriterium.TestType = "<="
                            ' pfsEqualChar reads the value without touching TestType, so "<=" and
                            ' ">=" are kept.
                            intCurStatus = parsingFilterState.pfsEqualChar
                        Case " "c
                            intCurStatus = intCurStatus
                        Case "'"c
                            objOutCriterium.TestType = "<"
                            intCurStatus = parsingFilterState.pfsReadingStringValue
                        Case "#"c
                            objOutCriterium.TestType = "<"
                            objOutCriterium.ValueType = GetType(Date)
                            intCurStatus = parsingFilterState.pfsReadingMonth
                        Case "-"c
                            objOutCriterium.TestType = "<"
                            intCurStatus = parsingFilterState.pfsMinusChar
                            objOutCriterium.PropertyValue &= chrCurChar
                        Case "0"c To "9"c
                            '   Se ho già letto un segno < allora è iniziata la lettura di un numero senza aver incontrato il simbolo =
                            objOutCriterium.TestType = "<"
                            objOutCriterium.PropertyValue &= chrCurChar
                            intCurStatus = parsingFilterState.pfsReadingNumericValue
                        Case Else
                            intCurStatus = parsingFilterState.pfsError
                    End Select
                Case parsingFilterState.pfsMajorChar
                    '   Rimpiazzo il precedente valore se esiste
                    objOutCriterium.PropertyValue = ""
                    Select Case chrCurChar
                        Case "'"c
                            '   Se ho già letto un segno > allora è iniziata la lettura di una stringa senza aver incontrato il simbolo =
                            intCurStatus = parsingFilterState.pfsReadingStringValue
                        Case "-"c
                            intCurStatus = parsingFilterState.pfsMinusChar
                            objOutCriterium.PropertyValue &= chrCurChar
                        Case "0"c To "9"c
                            '   Se ho già letto un segno > allora è iniziata la lettura di un numero senza aver incontrato il simbolo =
                            objOutCriterium.PropertyValue &= chrCurChar
                            intCurStatus = parsingFilterState.pfsReadingNumericValue
                        Case "="c
                            If Not objOutCriterium.TestType Is Nothing AndAlso objOutCriterium.TestType.Equals(">") Then
                                objOutCriterium.TestType = ">="
                                intCurStatus = parsingFilterState.pfsEqualChar
                            Else
                                intCurStatus = parsingFilterState.pfsError
                            End If
                        Case "#"c
                            objOutCriterium.ValueType = GetType(Date)
                            intCurStatus = parsingFilterState.pfsReadingMonth
                        Case " "c
                            intCurStatus = intCurStatus
                        Case Else
                            intCurStatus = parsingFilterState.pfsError
                    End Select
                Case parsingFilterState.pfsMinusChar
                    '   Mi trovo nello stato di compilazione di un numero intero sul quale ho incontrato un segno meno in questo caso aggiungo il segno meno nel valore da confrontare
                    '   e passo alla lettura di un numero negativo che ha appena incontrato il segno meno
                    Select Case chrCurChar
                        Case "0"c To "9"c
                            'Se ho incontrato un numero valido allora lo aggiungo al precedente valore ed entro nella lettura del numero
                            objOutCriterium.PropertyValue &= chrCurChar
                            intCurStatus = parsingFilterState.pfsReadingNumericValue
                        Case "."c
                            '   Se ho incontrato un carattere punto prima di altre cifre allora mi trovo in uno stato in cui la cifra prima del punto
                            '   non è stata immessa, questo caso riguarda gli input da utente e non dal codice e quindi mentre nel codice questo caso
                            '   potrebbe rappresentare un errore, nel caso dell'input dell'utente si può gestire il caso correggendolo, in ques 
                            '   caso inserendo uno zero
                            objOutCriterium.PropertyValue &= "0"
                            objOutCriterium.PropertyValue &= strDecSep
                            intCurStatus = parsingFilterState.pfsDotChar
                        Case Else
                            intCurStatus = parsingFilterState.pfsError
                    End Select
                Case parsingFilterState.pfsReadingStringValue
                    '   Sono nello stato di lettura di un valore stringa, pertanto ogni valore deve essere accettato come stringa qualsiasi sia il carattere
                    Select Case chrCurChar
                        Case "'"c
                            '   Se ho incontrato un apice e sono nello stato di lettura di una stringa allora devo verificare la presenza di un ulteriore apice
                            intCurStatus = parsingFilterState.pfsCheckDoubleApice
                        ' A backslash escapes only inside a LIKE pattern, where the next character
                        ' is taken literally. In other string values it is an ordinary character.
                        Case ESCAPE
                            If objOutCriterium.TestType.Equals("LIKE") Then
                                intCurStatus = parsingFilterState.pfsEscape
                            Else
                                objOutCriterium.PropertyValue &= chrCurChar
                            End If
                        ' Inside a LIKE pattern these characters are wildcards handed to
                        ' AddOperator. Elsewhere they are literal text.
                        Case "%"c, "+"c, "?"c
                            If objOutCriterium.TestType.Equals("LIKE") Then
                                objOutCriterium.AddOperator(chrCurChar)
                            Else
                                objOutCriterium.PropertyValue &= chrCurChar
                            End If
                        Case Else
                            '   Se sto leggendo una Stringa allora lo aggiungo direttamente e rimango nello stesso stato
                            objOutCriterium.PropertyValue &= chrCurChar
                    End Select
                Case parsingFilterState.pfsEscape
                    'Se trovo un carattere di escape allora lo includo nella stringa stessa e continuo la lettura
                    objOutCriterium.PropertyValue &= chrCurChar
                    intCurStatus = parsingFilterState.pfsReadingStringValue
                Case parsingFilterState.pfsReadingNumericValue
                    Select Case chrCurChar
                        Case "0"c To "9"c
                            '   Se trovo una nuova cifra allora la aggiungo
                            objOutCriterium.PropertyValue &= chrCurChar
                        Case "."c
                            '   Se trovo un carattere punto allora inserisco la lettura di un numero con decimali (double)
                            objOutCriterium.PropertyValue &= strDecSep
                            intCurStatus = parsingFilterState.pfsDotChar
                        Case "|"c, ","c, "&"c, "("c, ")"c
                            '   Ho completato la lettura del valore dovuto alla presenza del segnale di fine riga
                            objOutCriterium.ValueType = objCurDataType
                            Return objOutCriterium
                        Case " "c
                            objOutCriterium.ValueType = objCurDataType
                            intCurStatus = parsingFilterState.pfsIdle
                            '   Sono nella lettura di un numero e ho trovato uno spazio, questo significa che ho completato la lettura del valore
                        Case Else
                            intCurStatus = parsingFilterState.pfsError
                    End Select
                Case parsingFilterState.pfsDotChar
                    Select Case chrCurChar
                        ' The type becomes Double only once a digit follows the separator. "-.25"
                        ' is stored as "-0", the separator, then "25".
                        Case "0"c To "9"c
                            '   Se ho già trovato un punto/virgola allora indipendentemente dal tipo imposto il tipo di dato a 'double'
                            objCurDataType = GetType(Double)
                            '   Aggiungo nuovamente la variabile nel caso di un nuovo separatore
                            objOutCriterium.PropertyValue &= chrCurChar
                            '   In qualsiasi caso ho già dentro la lista qualche numero quindi ritorno allo stato in cui si legge un numero
                            intCurStatus = parsingFilterState.pfsReadingNumericValue
                        Case "|"c, ","c, "&"c, "("c, ")"c
                            '   Se trovo un segnale di fine riga allora ho testo la lettura di un intero e la ritorno
                            objOutCriterium.ValueType = GetType(Integer)
                            Return objOutCriterium
                        Case " "c
                            objOutCriterium.ValueType = GetType(Integer)
                            intCurStatus = parsingFilterState.pfsIdle
                        Case Else
                            intCurStatus = parsingFilterState.pfsError
                    End Select
                ' After a closing quote, a second quote means a literal quote inside the string:
                ' 'it''s' reads as it's.
                Case parsingFilterState.pfsCheckDoubleApice
                    Select Case chrCurChar
                        Case "'"c 'Sono in presenza di un doppio apice
                            objOutCriterium.PropertyValue &= chrCurChar
                            intCurStatus = parsingFilterState.pfsReadingStringValue
                        Case " "c
                            objOutCriterium.ValueType = GetType(String)
                            If objOutCriterium.TestType.Equals("LIKE") Then
                                ' A space operator closes the last LIKE chunk, and in the regular
                                ' expression it adds no wildcard.
                                objOutCriterium.AddOperator(" "c)
                            End If
                            intCurStatus = parsingFilterState.pfsIdle
                        Case "|"c, ","c, "&"c, "("c, ")"c
                            '   Ho terminato la stringa e trovato un segnale di fine riga
                            objOutCriterium.ValueType = GetType(String)
                            If objOutCriterium.TestType.Equals("LIKE") Then
                                objOutCriterium.AddOperator(" "c)
                            End If
                            '   Ho completato la lettura del valore dovuto alla presenza del segnale di fine riga
                            Return objOutCriterium
                        Case Else
                            objOutCriterium.PropertyValue &= chrCurChar
                    End Select
                ' Each date field must have exactly its digit count, so "3/" fails and "03/"
                ' passes. The time part is required: the year must be followed by a space and the
                ' seconds by "#". "#03/15/2021 14:05:09#" is stored as "03/15/2021 14:05:09".
                Case parsingFilterState.pfsReadingMonth
                    '   Sono nello stadio di lettura di una data e sto leggendo il mese, pertanto mi aspetto un valore compreso tra 0 e 99
                    Select Case chrCurChar
                        Case "/"c
                            '   Se ho incontrato una barra allora ho terminato di leggere il mese e posso mettere un flag di errore se ne ho letti meno di 2
                            If intCurLen = 2 Then
                                objOutCriterium.PropertyValue &= chrCurChar
                                intCurStatus = parsingFilterState.pfsReadingDay
                                intCurLen = 0
                            Else
                                intCurStatus = parsingFilterState.pfsError
                            End If
                        Case "0"c To "9"c
                            '   Dato che ne potrei leggere solo fino a due, se ne leggo di più allora ritorno uno stato di errore
                            If intCurLen < 2 Then
                                objOutCriterium.PropertyValue &= chrCurChar
                                intCurLen += 1
                            Else
                                intCurStatus = parsingFilterState.pfsError
                            End If
                        Case Else
                            intCurStatus = parsingFilterState.pfsError
                    End Select
                Case parsingFilterState.pfsReadingDay
                    '   Sono nello stadio di lettura di una data e sto leggendo il giorno, pertanto mi aspetto un valore compreso tra 0 e 99
                    Select Case chrCurChar
                        Case "/"c
                            '   Se ho incontrato una barra allora ho terminato di leggere il giorno e posso mettere un flag di errore se ne ho letti meno di 2
                            If intCurLen = 2 Then
                                objOutCriterium.PropertyValue &= chrCurChar
                                intCurStatus = parsingFilterState.pfsReadingYear
                                intCurLen = 0
                            Else
                                intCurStatus = parsingFilterState.pfsError
                            End If
                        Case "0"c To "9"c
                            '   Dato che ne potrei leggere solo fino a due, se ne leggo di più allora ritorno uno stato di errore
                            If intCurLen < 2 Then
                                objOutCriterium.PropertyValue &= chrCurChar
                                intCurLen += 1
                            Else
                                intCurStatus = parsingFilterState.pfsError
                            End If
                        Case Else
                            intCurStatus = parsingFilterState.pfsError
                    End Select
                Case parsingFilterState.pfsReadingYear
                    '   Sono nello stadio di lettura di una data e sto leggendo l'anno, pertanto mi aspetto un valore compreso tra 0 e 9999
                    Select Case chrCurChar
                        Case " "c
                            '   Se ho incontrato uno spazio allora ho terminato di leggere l'anno e posso mettere un flag di errore se ne ho letti meno di 4
                            If intCurLen = 4 Then
                                objOutCriterium.PropertyValue &= chrCurChar
                                intCurStatus = parsingFilterState.pfsReadingHour
                                intCurLen = 0
                            Else
                                intCurStatus = parsingFilterState.pfsError
                            End If
                        Case "0"c To "9"c
                            '   Dato che ne potrei leggere solo fino a quattro, se ne leggo di più allora ritorno uno stato di errore
                            If intCurLen < 4 Then
                                objOutCriterium.PropertyValue &= chrCurChar
                                intCurLen += 1
                            Else
                                intCurStatus = parsingFilterState.pfsError
                            End If
                        Case Else
                            intCurStatus = parsingFilterState.pfsError
                    End Select

                Case parsingFilterState.pfsReadingHour
                    '   Sono nello stadio di lettura di una data e sto leggendo il tempo e quindi l'ora, pertanto mi aspetto un valore compreso tra 0 e 99
                    Select Case chrCurChar
                        Case ":"c
                            '   Se ho incontrato i due punti allora ho terminato di leggere l'ora e posso mettere un flag di errore se ne ho letti meno di 2
                            If intCurLen = 2 Then
                                objOutCriterium.PropertyValue &= chrCurChar
                                intCurStatus = parsingFilterState.pfsReadingMinutes
                                intCurLen = 0
                            Else
                                intCurStatus = parsingFilterState.pfsError
                            End If
                        Case "0"c To "9"c
                            '   Dato che ne potrei leggere solo fino a due, se ne leggo di più allora ritorno uno stato di errore
                            If intCurLen < 2 Then
                                objOutCriterium.PropertyValue &= chrCurChar
                                intCurLen += 1
                            Else
                                intCurStatus = parsingFilterState.pfsError
                            End If
                        Case Else
                            intCurStatus = parsingFilterState.pfsError
                    End Select
                Case parsingFilterState.pfsReadingMinutes
                    '   Sono nello stadio di lettura di una data e sto leggendo il tempo e quindi i minuti, pertanto mi aspetto un valore compreso tra 0 e 99
                    Select Case chrCurChar
                        Case ":"c
                            '   Se ho incontrato i due punti allora ho terminato di leggere i minuti e posso mettere un flag di errore se ne ho letti meno di 2
                            If intCurLen = 2 Then
                                objOutCriterium.PropertyValue &= chrCurChar
                                intCurStatus = parsingFilterState.pfsReadingSeconds
                                intCurLen = 0
                            Else
                                intCurStatus = parsingFilterState.pfsError
                            End If
                        Case "0"c To "9"c
                            '   Dato che ne potrei leggere solo fino a due, se ne leggo di più allora ritorno uno stato di errore
                            If intCurLen < 2 Then
                                objOutCriterium.PropertyValue &= chrCurChar
                                intCurLen += 1
                            Else
                                intCurStatus = parsingFilterState.pfsError
                            End If
                        Case Else
                            intCurStatus = parsingFilterState.pfsError
                    End Select
                Case parsingFilterState.pfsReadingSeconds
                    '   Sono nello stadio di lettura di una data e sto leggendo il tempo e quindi i secondi, pertanto mi aspetto un valore compreso tra 0 e 99
                    Select Case chrCurChar
                        Case "#"c
                            '   Se ho incontrato un cancelletto allora ho terminato di leggere i secondi e posso mettere un flag di errore se ne ho letti meno di 2
                            If intCurLen = 2 Then
                                ' The closing "#" is not stored. The element stays in pfsIdle
                                ' until a terminator or the end of the text.
                                intCurStatus = parsingFilterState.pfsIdle
                                intCurLen = 0
                            Else
                                intCurStatus = parsingFilterState.pfsError
                            End If
                        Case "0"c To "9"c
                            '   Dato che ne potrei leggere solo fino a due, se ne leggo di più allora ritorno uno stato di errore
                            If intCurLen < 2 Then
                                objOutCriterium.PropertyValue &= chrCurChar
                                intCurLen += 1
                            Else
                                intCurStatus = parsingFilterState.pfsError
                            End If
                        Case Else
                            intCurStatus = parsingFilterState.pfsError
                    End Select
                Case parsingFilterState.pfsIdle
                    '   Mi trovo nello stato idle il carattere letto può essere ignorato se rappresenta uno spazio, è un operatore, se inizia una
                    '   stringa o mi trovo nella scrittura di un numero, una qualsiasi altra presenza mi lancia un'eccezione
                    Select Case chrCurChar
                        Case " "c 'Dato che sono nello Stato Inattivo rimango in questo stato ma ignoro l'informazione letta
                            intCurStatus = intCurStatus
                        Case "|"c, ","c, "&"c, "("c, ")"c 'Dato che sono nel tipo intero ed è stato incontrato il simbolo di terminazione riga posso inserire nella variabile il tipo di controllo corrente
                            Return objOutCriterium
                        Case Else
                            intCurStatus = parsingFilterState.pfsError
                    End Select
            End Select

            ' At the last character only three states count as complete: a finished number, a
            ' closed string, or idle. An unclosed quote, an unfinished date or a missing value
            ' becomes an error.
            If vintCurrentPosition = vstrFilter.Length - 1 Then
                If intCurStatus = parsingFilterState.pfsReadingNumericValue Then
                    objOutCriterium.ValueType = objCurDataType
                    Return objOutCriterium
                ElseIf intCurStatus = parsingFilterState.pfsCheckDoubleApice Then
                    'Ho completato la lettura dell'operatore
                    objOutCriterium.ValueType = GetType(String)
                    If objOutCriterium.TestType.Equals("LIKE") Then
                        objOutCriterium.AddOperator(" "c)
                    End If
                    Return objOutCriterium
                ElseIf intCurStatus = parsingFilterState.pfsIdle Then
                    Return objOutCriterium
                Else
                    intCurStatus = parsingFilterState.pfsError
                    Exit Do
                End If
            End If

            '    Sposto l'indice al carattere successivo
            vintCurrentPosition += 1
        Loop
        '   In presenza di un errore tornerò un'eccezione
        If intCurStatus = parsingFilterState.pfsError Then
            ' The message receives the character and the position where parsing stopped.
            Throw New Exception(String.Format(My.Resources.strBindListErr02, chrCurChar, vintCurrentPosition))
        Else
            Return objOutCriterium
        End If
    End Function

    'Esegue le operazioni tra i sottoinsiemi 
    Private Function ParseOperationsString(ByVal vhtbFilterCriteria As Hashtable) As List(Of T)
        '   Dichiarazione variabili
        Dim intCurInd As Integer
        ' Evaluates the postfix string from ParseExpressionsString with a stack of item lists.
        ' Each quoted key pushes the items that match that comparison. "&" replaces the top two
        ' lists with their intersection, and "|" with their union. For "'1''2'&'3'|" the result is
        ' the matches of 1 and 2 together, joined with the matches of 3.
        Dim stkResultList As New Stack(Of List(Of T))  'Stack contenente gli elementi visualizzazione durante il calcolo
        Dim chrCurChar As Char  'Parametri In/Out 
        Dim strOperations As String = CStr(vhtbFilterCriteria.Item(STRINGA_OPERAZIONI))
        Dim strFilterCurParam As String = String.Empty
        Dim blnFilterCurParParsing As Boolean = False 'Definisce quando si è nelle parentesi di estrazione di un parametro

        For intCurInd = 0 To strOperations.Length - 1
            chrCurChar = strOperations.Chars(intCurInd)
            Select Case chrCurChar
                Case "&"c  'e
                    ' The right operand is on top, so it is popped first.
                    Dim objListSecondUp As List(Of T) = stkResultList.Pop
                    Dim objListFirstUp As List(Of T) = stkResultList.Pop
                    stkResultList.Push(Intersection(objListFirstUp, objListSecondUp))
                Case "|"c  'o
                    Dim objListSecondUp As List(Of T) = stkResultList.Pop
                    Dim objListFirstUp As List(Of T) = stkResultList.Pop
                    stkResultList.Push(Union(objListFirstUp, objListSecondUp))
                Case "'"c
                    If blnFilterCurParParsing = True Then
                        blnFilterCurParParsing = False
                        '   3)Quando leggo in simbolo di chiusura li prendo nella lista l'input correlato e lo faccio insierire nella lista di output, lo svuoto
                        '       e ritorno allo stato 1
                        stkResultList.Push(ExecuteFilterOperation(CType(vhtbFilterCriteria.Item(strFilterCurParam), FilterCriteria)))
                        strFilterCurParam = String.Empty
                    Else
                        blnFilterCurParParsing = True
                    End If
                Case Else
                    strFilterCurParam &= chrCurChar
            End Select
        Next

        ' The one list left on the stack is the result of the whole filter.
        Return stkResultList.Pop
    End Function

    'Esegue una singola operazione tra quelle specificate nei criteri di filtro
    Private Function ExecuteFilterOperation(ByVal vobjFilterCriterium As FilterCriteria) As List(Of T)
        ' Returns the items of mlstCollectionNotFiltered that satisfy one comparison, in their
        ' original order. The comparison type comes from ValueType as parsed from the filter text,
        ' not from the property's type. For example, a Double property compared with "5" goes
        ' through CInt, so 4.6 compares as 5.
        Dim lstSearchedList As New List(Of T)
        Dim blnMustAdd As Boolean = False 'Specifica se una lista sta nel filtro

        ' Permette di ovviare al problema dei decimali con virgola
        Dim ciCustomCulture As New Globalization.CultureInfo("")
        ' Only Date.Parse uses this culture. Numbers are parsed with the current culture, matching
        ' the separator the parser stored.
        ciCustomCulture = Globalization.CultureInfo.InvariantCulture

        lstSearchedList.Clear()
        For Each objItem As T In mlstCollectionNotFiltered
            blnMustAdd = True
            Dim objTempItem As Object = objItem 'Variabile temporanea che si sposterà per tutto il livello di subproperties

            '   Estrazione dei descrittori del nome del primo item della lista
            Dim objPropertyDescriptorCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(mlstCollectionNotFiltered(0).GetType)
            Dim objSpecPropDescriptor As PropertyDescriptor

            For Each strSubProperty As String In vobjFilterCriterium.SubProperties
                objSpecPropDescriptor = objPropertyDescriptorCollection.Find(strSubProperty, False)
                objTempItem = objSpecPropDescriptor.GetValue(objTempItem)
                objPropertyDescriptorCollection = TypeDescriptor.GetProperties(objTempItem.GetType)
            Next
            objSpecPropDescriptor = objPropertyDescriptorCollection.Find(vobjFilterCriterium.PropertyName, False)

            Select Case vobjFilterCriterium.TestType
                Case "="
                    'L'ordine in cui vengono fatte le verifiche
                    'Stringa
                    'Intero
                    'Double
                    'Data
                    If vobjFilterCriterium.ValueType Is GetType(String) Then
                        If CStr(objSpecPropDescriptor.GetValue(objTempItem)) <> vobjFilterCriterium.PropertyValue Then blnMustAdd = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Integer) Then
                        If CInt(objSpecPropDescriptor.GetValue(objTempItem)) <> Integer.Parse(vobjFilterCriterium.PropertyValue) Then blnMustAdd = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Double) Then
                        If CDbl(objSpecPropDescriptor.GetValue(objTempItem)) <> Double.Parse(vobjFilterCriterium.PropertyValue) Then blnMustAdd = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Date) Then
                        Dim objDateValue As Date = CType(objSpecPropDescriptor.GetValue(objTempItem), Date)
                        ' The invariant culture reads the date as month/day/year. Equality
                        ' includes the time down to the second.
                        If objDateValue.CompareTo(Date.Parse(vobjFilterCriterium.PropertyValue, ciCustomCulture)) <> 0 Then blnMustAdd = False
                    End If
                Case "<>"
                    'L'ordine in cui vengono fatte le verifiche
                    'Stringa
                    'Intero
                    'Double
                    'Data
                    If vobjFilterCriterium.ValueType Is GetType(String) Then
                        If CStr(objSpecPropDescriptor.GetValue(objTempItem)) = vobjFilterCriterium.PropertyValue Then blnMustAdd = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Integer) Then
                        If CInt(objSpecPropDescriptor.GetValue(objTempItem)) = Integer.Parse(vobjFilterCriterium.PropertyValue) Then blnMustAdd = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Double) Then
                        If CDbl(objSpecPropDescriptor.GetValue(objTempItem)) = Double.Parse(vobjFilterCriterium.PropertyValue) Then blnMustAdd = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Date) Then
                        Dim objDateValue As Date = CType(objSpecPropDescriptor.GetValue(objTempItem), Date)
                        If objDateValue.CompareTo(Date.Parse(vobjFilterCriterium.PropertyValue, ciCustomCulture)) = 0 Then blnMustAdd = False
                    End If
                Case ">"
                    'L'ordine in cui vengono fatte le verifiche
                    'Stringa
                    'Intero
                    'Double
                    'Data
                    If vobjFilterCriterium.ValueType Is GetType(String) Then
                        ' String.CompareTo orders by the current culture, so ">" and "<" on
                        ' strings follow culture collation rather than character codes.
                        If (CStr(objSpecPropDescriptor.GetValue(objTempItem)).CompareTo(vobjFilterCriterium.PropertyValue) <= 0) Then blnMustAdd = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Integer) Then
                        If CInt(objSpecPropDescriptor.GetValue(objTempItem)) <= Integer.Parse(vobjFilterCriterium.PropertyValue) Then blnMustAdd = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Double) Then
                        If CDbl(objSpecPropDescriptor.GetValue(objTempItem)) <= Double.Parse(vobjFilterCriterium.PropertyValue) Then blnMustAdd = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Date) Then
                        Dim objDateValue As Date = CType(objSpecPropDescriptor.GetValue(objTempItem), Date)
                        If objDateValue.CompareTo(Date.Parse(vobjFilterCriterium.PropertyValue, ciCustomCulture)) <= 0 Then blnMustAdd = False
                    End If
                Case "<"
                    'L'ordine in cui vengono fatte le verifiche
                    'Stringa
                    'Intero
                    'Double
                    'Data
                    If vobjFilterCriterium.ValueType Is GetType(String) Then
                        If (CStr(objSpecPropDescriptor.GetValue(objTempItem)).CompareTo(vobjFilterCriterium.PropertyValue) >= 0) Then blnMustAdd = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Integer) Then
                        If CInt(objSpecPropDescriptor.GetValue(objTempItem)) >= Integer.Parse(vobjFilterCriterium.PropertyValue) Then blnMustAdd = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Double) Then
                        If CDbl(objSpecPropDescriptor.GetValue(objTempItem)) >= Double.Parse(vobjFilterCriterium.PropertyValue) Then blnMustAdd = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Date) Then
                        Dim objDateValue As Date = CType(objSpecPropDescriptor.GetValue(objTempItem), Date)
                        If objDateValue.CompareTo(Date.Parse(vobjFilterCriterium.PropertyValue, ciCustomCulture)) >= 0 Then blnMustAdd = False
                    End If
                Case "<="
                    'L'ordine in cui vengono fatte le verifiche
                    'Stringa
                    'Intero
                    'Double
                    'Data
                    If vobjFilterCriterium.ValueType Is GetType(String) Then
                        If (CStr(objSpecPropDescriptor.GetValue(objTempItem)).CompareTo(vobjFilterCriterium.PropertyValue) > 0) Then blnMustAdd = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Integer) Then
                        If CInt(objSpecPropDescriptor.GetValue(objTempItem)) > Integer.Parse(vobjFilterCriterium.PropertyValue) Then blnMustAdd = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Double) Then
                        If CDbl(objSpecPropDescriptor.GetValue(objTempItem)) > Double.Parse(vobjFilterCriterium.PropertyValue) Then blnMustAdd = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Date) Then
                        Dim objDateValue As Date = CType(objSpecPropDescriptor.GetValue(objTempItem), Date)
                        If objDateValue.CompareTo(Date.Parse(vobjFilterCriterium.PropertyValue, ciCustomCulture)) > 0 Then blnMustAdd = False
                    End If
                Case ">="
                    'L'ordine in cui vengono fatte le verifiche
                    'Stringa
                    'Intero
                    'Double
                    'Data
                    If vobjFilterCriterium.ValueType Is GetType(String) Then
                        If (CStr(objSpecPropDescriptor.GetValue(objTempItem)).CompareTo(vobjFilterCriterium.PropertyValue) < 0) Then blnMustAdd = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Integer) Then
                        If CInt(objSpecPropDescriptor.GetValue(objTempItem)) < Integer.Parse(vobjFilterCriterium.PropertyValue) Then blnMustAdd = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Double) Then
                        If CDbl(objSpecPropDescriptor.GetValue(objTempItem)) < Double.Parse(vobjFilterCriterium.PropertyValue) Then blnMustAdd = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Date) Then
                        Dim objDateValue As Date = CType(objSpecPropDescriptor.GetValue(objTempItem), Date)
                        If objDateValue.CompareTo(Date.Parse(vobjFilterCriterium.PropertyValue, ciCustomCulture)) < 0 Then blnMustAdd = False
                    End If
                Case "LIKE"
                    '   Accetto lo stato del parser solo se la stringa si compone di parti di stringhe alternate a LIKE operators,
                    '   pertanto 'alfa beta' sarà interpretato come solo 'alfa' invece laddove ci fosse 'alfa %' verrà interpretato come parte iniziale di 'alfa'
                    Dim intCurrentChunk As Integer = 0
                    ' The expression is anchored at both ends, so the whole property value must
                    ' match. Regex matching is case-sensitive by default.
                    Dim strActualRegex As String = String.Empty

                    If vobjFilterCriterium.ValueType Is GetType(String) Then
                        For Each strCurChunk As String In vobjFilterCriterium.LikeChunks
                            ' Each chunk is followed by the wildcard stored at the same position
                            ' in LikeOperators: % is any run, ? exactly one character, + at least
                            ' one, and a space nothing. Chunks "ab" and "cd" with operators % and
                            ' space give "^ab.*cd$".
                            Select Case vobjFilterCriterium.LikeOperators(intCurrentChunk)
                                Case "%"c
                                    strActualRegex &= strCurChunk & ".*"
                                Case "?"c
                                    strActualRegex &= strCurChunk & ".{1}"
                                Case "+"c
                                    strActualRegex &= strCurChunk & ".+"
                                Case " "c
                                    strActualRegex &= strCurChunk
                            End Select
                            intCurrentChunk += 1
                        Next
                    End If

                    'Aggiungo l'identificativo di inizio e fine riga 
                    strActualRegex = "^" & strActualRegex & "$"

                    'Verifico se ho tutte le condizioni dell'and soddisfatte
                    blnMustAdd = System.Text.RegularExpressions.Regex.Match(CStr(objSpecPropDescriptor.GetValue(objTempItem)), strActualRegex).Success
            End Select

            'Se compatibile lo aggiungo alla lista specificata
            If blnMustAdd = True Then
                lstSearchedList.Add(objItem)
            End If
        Next
        Return lstSearchedList
    End Function

    ''' <summary>
    ''' Keeps the items of the first list that the second also contains, in the first list's order.
    ''' Contains relies on Equals.
    ''' </summary>
    Private Function Intersection(ByVal vlstFirstList As List(Of T), ByVal vlstSecondList As List(Of T)) As List(Of T)
        Dim lstOutputList As New List(Of T)

        '   Intersection
        lstOutputList.Clear()
        For Each objOutItem As T In vlstFirstList
            If vlstSecondList.Contains(objOutItem) = True Then
                lstOutputList.Add(objOutItem)
            End If
        Next
        Return lstOutputList
    End Function

    ''' <summary>
    ''' Appends to and returns vlstFirstList itself. In ParseOperationsString both operands are
    ''' lists built during the current evaluation, so no stored list changes. Items found only in
    ''' the second list come after all items of the first.
    ''' </summary>
    Private Function Union(ByVal vlstFirstList As List(Of T), ByVal vlstSecondList As List(Of T)) As List(Of T)
        For Each objOutItem As T In vlstSecondList
            If vlstFirstList.Contains(objOutItem) = False Then
                vlstFirstList.Add(objOutItem)
            End If
        Next
        Return vlstFirstList
    End Function

    '   Ricerca con opzioni
    'Permette una ricerca con opzioni sulla base dei parametri forniti in input
    Public Function GetItem(ByVal vstrPropertyName As String, ByVal objValue As Object) As T
        ' The descriptor comes from the first item's type through a case-sensitive name lookup. An
        ' unknown name yields Nothing, which FindCore treats as not found. An empty list or a
        ' search with no match returns Nothing.
        Dim objItem As T = Nothing
        '   Variabili necessarie per la valutazione
        If Me.Items.Count > 0 Then
            Dim objPropDesc As PropertyDescriptor = TypeDescriptor.GetProperties(Me.Items(0).GetType).Find(vstrPropertyName, False)
            '   Chiamo la funzione di ricerca standard
            Dim intItemIndex As Integer = FindCore(objPropDesc, objValue)
            If intItemIndex >= 0 Then
                objItem = Me.Items(intItemIndex)
            End If
        End If
        Return objItem
    End Function

    'Ritorna l'indice piuttosto che l'oggetto specifico
    Public Function GetIndex(ByVal vstrPropertyName As String, ByVal objValue As Object) As Integer
        '   Variabili necessarie per la valutazione
        Dim intItemIndex As Integer = -1

        ' Same lookup as GetItem. An empty list, an unknown name or no match gives -1.
        If Me.Items.Count > 0 Then
            Dim objPropDesc As PropertyDescriptor = TypeDescriptor.GetProperties(Me.Items(0).GetType).Find(vstrPropertyName, False)
            intItemIndex = FindCore(objPropDesc, objValue)
        End If
        Return intItemIndex
    End Function

    '   Metodi Clone e Copy
    'Copia al volo la lista  nell'omologo EcBindingList(Of T)
    Public Function GetCopy() As EcBindingList(Of T)
        ' Only the currently visible items are added, in their current order. Items hidden by a
        ' filter or removed are not part of the copy.
        Dim lstOutputList As New EcBindingList(Of T)
        For Each objItem As T In Me
            lstOutputList.Add(objItem)
        Next
        Return lstOutputList
    End Function

    '   Spostamento
    Public Sub MoveAt(ByVal vintOldIndex As Integer, ByVal vintNewIndex As Integer)
        ' Moves are ignored in sorted states, where any resort would undo them. A move to the same
        ' index does nothing. Each item between the two positions shifts one step toward
        ' vintOldIndex. Example: moving index 1 to 3 in [a,b,c,d] gives [a,c,d,b].
        If vintNewIndex = vintOldIndex OrElse menuListStatus <> creationStatus.Filtered AndAlso _
            menuListStatus <> creationStatus.None AndAlso menuListStatus <> creationStatus.ShutUpAndWork Then Exit Sub

        '   Calcolo l'offset
        Dim intOffset As Integer = CInt(IIf(vintNewIndex > vintOldIndex, 1, -1))

        Dim objItem As T = Me(vintOldIndex)
        '   Finchè la posizione non è nella posizione finale
        For i As Integer = vintOldIndex To vintNewIndex - intOffset Step intOffset
            ' Each assignment goes through the indexer and raises its own ItemChanged. Moved is
            ' raised once at the end with both indexes.
            Me(i) = Me(i + intOffset)
        Next
        Me(vintNewIndex) = objItem

        '   Notifico agli event handlers il nuovo ordine della lista
        Dim objMovedEventArgs As New ListChangedEventArgs(ListChangedType.ItemMoved, vintNewIndex, vintOldIndex)
        RaiseEvent Moved(Me, objMovedEventArgs)
    End Sub

    '   Proprietà
    'ritorna la lista standard in output
    Public ReadOnly Property List() As List(Of T)
        Get
            ' Returns the backing list itself. Changes made through it bypass InsertItem,
            ' RemoveItem and the ListChanged events.
            Return CType(MyBase.Items, List(Of T))
        End Get
    End Property

    Public ReadOnly Property AdvancedSorting() As Boolean
        Get
            Return mblnAdvancedSorting
        End Get
    End Property

    Public ReadOnly Property OriginalList() As List(Of T)
        Get
            ' In the None state the visible list is the full list. In any other state
            ' mlstPlainCollection also holds the items hidden by a filter.
            If menuListStatus = creationStatus.None Then
                Return List()
            Else
                Return mlstPlainCollection
            End If
        End Get
    End Property

    ''' <summary>
    ''' The live internal list, not a copy.
    ''' </summary>
    Public ReadOnly Property RemovedItems() As List(Of T)
        Get
            'Restituzione oggetti eliminati
            Return mlstRemovedItems
        End Get
    End Property

    ''' <summary>
    ''' Turning the flag off stops recording but keeps the items already recorded.
    ''' </summary>
    Public Property SaveRemovedItems() As Boolean
        Get
            Return mblnSaveRemovedItems
        End Get
        Set(ByVal value As Boolean)
            'Flag per salvare o meno

            mblnSaveRemovedItems = value
        End Set
    End Property

    '   IBindingListView
    Public Sub ApplySort(ByVal sorts As System.ComponentModel.ListSortDescriptionCollection) Implements System.ComponentModel.IBindingListView.ApplySort
        ' A Nothing collection is ignored and leaves the current sort and state as they are.
        If sorts Is Nothing Then Exit Sub
        Dim comparer As SortComparer(Of T) = New SortComparer(Of T)(sorts)
        Dim initStatus As currentStatus = menuCurrentOperation
        menuCurrentOperation = currentStatus.AdvancedSorting
        ' Kept so that later inserts and filter changes can reapply the same sort.
        mlstSortDesc = sorts
        mblnAdvancedSorting = True
        ApplySortInternal(comparer)
        menuCurrentOperation = initStatus
    End Sub

    ''' <summary>
    ''' An empty value removes the filter. Otherwise the current state is first converted so that
    ''' mlstCollectionNotFiltered holds the items to filter, and then the view is rebuilt from the
    ''' matches. A filter set on a filtered-then-sorted list makes it sorted-then-filtered: the full
    ''' list is restored from mlstPlainCollection and sorted first. States not listed below, such as
    ''' Filtered, keep mlstCollectionNotFiltered from the earlier filter, so a new filter runs over
    ''' the unfiltered items rather than over the previous result.
    ''' </summary>
    Public Property Filter() As String Implements System.ComponentModel.IBindingListView.Filter
        Get
            Return mstrFilter
        End Get
        Set(ByVal value As String)
            If value = "" Then
                Call RemoveFilter()
            Else

                '   Tengo conto dello stato originale
                Dim originalState As creationStatus = menuListStatus
                Dim curStatus As creationStatus = menuListStatus
                Dim i As Integer = 0

                Dim initStatus As currentStatus = menuCurrentOperation
                menuCurrentOperation = currentStatus.Filtering
                ' With ShutUpAndWork the InsertItem and ApplySort calls below do only raw work.
                ' The operation value Filtering keeps ClearItems from touching the shadow lists.
                menuListStatus = creationStatus.ShutUpAndWork
                Select Case curStatus
                    Case creationStatus.FilteredThenAdvanceSorted
                        'From FilteredThenAdvanceSorted to AdvanceSortedThenFiltered
                        mlstCollectionNotSorted.Clear()
                        If mlstPlainCollection.Count > 0 Then
                            ' I elementi che saranno aggiunti non sono in mlstCollectionNotFiltered, pertanto aggiungo direttamente la lista che rispetta
                            ' lo stato delle operazioni e aggiorno poi mlstCollectionNotFiltered con tutti gli elementi della lista
                            mlstCollectionNotSorted.AddRange(mlstPlainCollection)
                            i = 0
                            Me.Clear()
                            For Each objOrderedItem As T In mlstPlainCollection
                                InsertItem(i, objOrderedItem)
                                i += 1
                            Next
                        End If
                        Me.ApplySort(mlstSortDesc)
                        mlstCollectionNotFiltered.Clear()
                        If Me.Count > 0 Then
                            mlstCollectionNotFiltered.AddRange(Me)
                        End If
                        curStatus = creationStatus.AdvanceSortedThenFiltered
                    Case creationStatus.FilteredThenPlainSorted
                        'From FilteredThenPlainSorted to PlainSortedThenFiltered
                        mlstCollectionNotSorted.Clear()
                        If mlstPlainCollection.Count > 0 Then
                            ' I elementi che saranno aggiunti non sono in mlstCollectionNotFiltered, pertanto aggiungo direttamente la lista che rispetta
                            ' lo stato delle operazioni e aggiorno poi mlstCollectionNotFiltered con tutti gli elementi della lista
                            mlstCollectionNotSorted.AddRange(mlstPlainCollection)
                            i = 0
                            Me.Clear()
                            For Each objOrderedItem As T In mlstPlainCollection
                                InsertItem(i, objOrderedItem)
                                i += 1
                            Next
                        End If
                        Me.ApplySortCore(Me.mSortProperty, Me.mSortDirection)
                        mlstCollectionNotFiltered.Clear()
                        If Me.Count > 0 Then
                            mlstCollectionNotFiltered.AddRange(Me)
                        End If
                        curStatus = creationStatus.PlainSortedThenFiltered
                    Case creationStatus.PlainSorted
                        'From PlainSorted to PlainSortedThenFiltered
                        'Nella lista filtrata ci vanno esclusivamente gli elementi dell'ordinamento precedente e non di tutti 
                        mlstCollectionNotFiltered.Clear()
                        If Me.Count > 0 Then
                            mlstCollectionNotFiltered.AddRange(Me)
                        End If
                        curStatus = creationStatus.PlainSortedThenFiltered
                    Case creationStatus.AdvanceSorted
                        'From AdvanceSorted to AdvanceSortedThenFiltered
                        'Nella lista filtrata ci vanno esclusivamente gli elementi dell'ordinamento precedente e non di tutti 
                        mlstCollectionNotFiltered.Clear()
                        If Me.Count > 0 Then
                            mlstCollectionNotFiltered.AddRange(Me)
                        End If
                        curStatus = creationStatus.AdvanceSortedThenFiltered
                    Case creationStatus.None
                        'From None to Filtered
                        'Nella lista filtrata ci vanno tutti i valori perchè basta filtrare la NotFiltered che è = alla piatta
                        mlstCollectionNotFiltered.Clear()
                        mlstPlainCollection.Clear()
                        If Me.Count > 0 Then
                            mlstCollectionNotFiltered.AddRange(Me)
                            mlstPlainCollection.AddRange(Me)
                        End If
                        curStatus = creationStatus.Filtered
                    Case creationStatus.PlainSortedThenFiltered
                        '   Non devo fare nulla poichè la piattà è già settata e la NotFiltered idem
                End Select

                Try
                '   Quando eseguo operazioni in cui la collection di passaggio è troppo articolata
                'è necessario ripulirla con una Clear per evitare incoerenze
                Me.Clear()

                '   Non filtro se la lista di filtro è vuota ed il criterio è applicato sulla lista completa
                If mlstCollectionNotFiltered.Count > 0 Then
                    '   Imposto la hash table che servirà per effettuare tutte le operazioni
                    mhtbExpressions = ParseExpressionsString(value)
                    ' The text is parsed only when there are items to filter. On an empty list a
                    ' malformed filter throws nothing and the view stays empty.
                    Dim lstOutputList As List(Of T) = ParseOperationsString(mhtbExpressions)
                    If lstOutputList.Count > 0 Then
                        ' Items are shown in the order of the combined result. With "|", items
                        ' matched only by the right side follow those matched by the left.
                        For i = 0 To lstOutputList.Count - 1
                            InsertItem(i, lstOutputList.Item(i))
                        Next
                    End If
                End If
                ' A filter that fails puts the previous one back, with its state and view, before the
                ' error reaches the caller. If setting the previous text fails too, it skips this Catch.
                Catch When mstrFilter <> value
                menuListStatus = curStatus
                menuCurrentOperation = initStatus
                Me.Filter = mstrFilter
                Throw
                End Try

                '  Valore di ritorno specifico alla proprietà
                menuListStatus = curStatus
                menuCurrentOperation = initStatus
            End If
            mstrFilter = value
        End Set
    End Property

    ''' <summary>
    ''' Puts the items of mlstCollectionNotFiltered back into view and moves the state to its
    ''' unfiltered counterpart. In filtered-then-sorted states that list is in unsorted order, so
    ''' the unsorted snapshot is reset to it and the sort is reapplied. In sorted-then-filtered
    ''' states it is already sorted and is copied back as it is.
    ''' </summary>
    Public Sub RemoveFilter() Implements System.ComponentModel.IBindingListView.RemoveFilter
        Dim originalState As creationStatus = menuListStatus
        Dim newstatus As creationStatus = menuListStatus
        Dim opState As currentStatus = menuCurrentOperation
        menuCurrentOperation = currentStatus.RemovingFilter
        menuListStatus = creationStatus.ShutUpAndWork
        Select Case newstatus
            Case creationStatus.FilteredThenAdvanceSorted
                'From FilteredThenAdvanceSorted to AdvanceSorted
                Me.Clear()
                ' MyBase.Add comes back through InsertItem, which does a plain insert while the
                ' operation is RemovingFilter.
                For Each objItem As T In mlstCollectionNotFiltered
                    MyBase.Add(objItem)
                Next
                mlstCollectionNotSorted.Clear()
                mlstCollectionNotSorted.AddRange(Me)
                Me.ApplySort(mlstSortDesc)
                newstatus = creationStatus.AdvanceSorted
            Case creationStatus.FilteredThenPlainSorted
                'From FilteredThenPlainSorted to PlainSorted
                Me.Clear()
                For Each objItem As T In mlstCollectionNotFiltered
                    MyBase.Add(objItem)
                Next
                mlstCollectionNotSorted.Clear()
                mlstCollectionNotSorted.AddRange(Me)
                Me.ApplySortCore(Me.mSortProperty, Me.mSortDirection)
                newstatus = creationStatus.PlainSorted
            Case creationStatus.PlainSortedThenFiltered
                'From PlainSortedThenFiltered to PlainSorted
                Me.Clear()
                For Each objItem As T In mlstCollectionNotFiltered
                    MyBase.Add(objItem)
                Next
                newstatus = creationStatus.PlainSorted
            Case creationStatus.AdvanceSortedThenFiltered
                'From AdvanceSortedThenFiltered to AdvanceSorted
                Me.Clear()
                For Each objItem As T In mlstCollectionNotFiltered
                    MyBase.Add(objItem)
                Next
                newstatus = creationStatus.AdvanceSorted
            Case creationStatus.Filtered
                'From Filtered to None
                Me.Clear()
                For Each objItem As T In mlstCollectionNotFiltered
                    MyBase.Add(objItem)
                Next
                newstatus = creationStatus.None
            Case creationStatus.None
                'Non devo fare nulla per la collection perchè già settata e piena
                newstatus = creationStatus.None
            ' Reached when Filter is set to "" during an internal operation. Only the view is
            ' restored, and the state stays ShutUpAndWork for the caller to reset.
            Case creationStatus.ShutUpAndWork
                'Assegno alla collection tutti gli elementi della lista non filtrata
                Me.Clear()
                For Each objItem As T In mlstCollectionNotFiltered
                    MyBase.Add(objItem)
                Next
        End Select
        menuListStatus = newstatus
        menuCurrentOperation = opState
        mstrFilter = ""
    End Sub

    Public ReadOnly Property SortDescriptions() As System.ComponentModel.ListSortDescriptionCollection Implements System.ComponentModel.IBindingListView.SortDescriptions
        Get
            Return mlstSortDesc
        End Get
    End Property

    Public ReadOnly Property SupportsAdvancedSorting() As Boolean Implements System.ComponentModel.IBindingListView.SupportsAdvancedSorting
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsFiltering() As Boolean Implements System.ComponentModel.IBindingListView.SupportsFiltering
        Get
            Return True
        End Get
    End Property
End Class
