Imports System.ComponentModel
Imports System.Text.RegularExpressions

''' <summary>
''' Costituisce una lista di oggetti suscettibili di ordinamenti e filtri
''' </summary>
''' <typeparam name="T"></typeparam>
''' <remarks></remarks>
Partial Public Class EcBindingList(Of T)
    Inherits BindingList(Of T)
    Implements IBindingListView

#Region " eventi "
    ''' <summary>
    ''' Evento generato dopo un item sia stato aggiunto alla lista
    ''' </summary>
    ''' <remarks>
    ''' Parameters passed with the delegate are:
    ''' <list type="bullet">
    ''' <item><term>sender (Object) </term></item>
    ''' <item><term>e (ListChangedEventArgs)</term> </item>
    ''' </list>
    ''' </remarks>
    Public Event AfterAddNew(ByVal sender As Object, ByVal e As ListChangedEventArgs)


    ''' <summary>
    ''' Evento generato dopo l'aggiornamento di un record (BindingList non lo fa)
    ''' </summary>
    ''' <remarks>
    ''' Parameters passed with the delegate are:
    ''' <list type="bullet">
    ''' <item><term>sender (Object) </term></item>
    ''' <item><term>e (EventArgs)</term> </item>
    ''' </list>
    ''' </remarks>
    Public Event AfterUpdate(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Evento generato prima della cancellazione di un item dalla lista
    ''' </summary>
    ''' <remarks>
    ''' Parameters passed with the delegate are:
    ''' <list type="bullet">
    ''' <item><term>sender (Object) </term></item>
    ''' <item><term>e (CancelEventArgs)</term> </item>
    ''' </list>
    ''' </remarks>
    Public Event BeforeDelete(ByVal sender As Object, ByVal e As CancelEventArgs)

    ''' <summary>
    ''' Evento generato dopo lo spostamento di un elemento della lista
    ''' </summary>
    ''' <remarks>
    '''  Parameters passed with the delegate are:
    ''' <list type="bullet">
    ''' <item><term>sender (Object)</term></item>
    ''' <item><term>e (ListChangedEventArgs)</term></item>
    ''' </list>
    ''' </remarks>
    Public Event Moved(ByVal sender As Object, ByVal e As ListChangedEventArgs)
#End Region

#Region " variabili locali "
    ''' <summary>
    ''' Set only after a successful sort and read by IsSortedCore.
    ''' </summary>
    Private mblnSorted As Boolean = False
    Private mSortDirection As ListSortDirection = ListSortDirection.Ascending
    Private mSortProperty As PropertyDescriptor = Nothing
    Private mlstSortDesc As ListSortDescriptionCollection
    ''' <summary>
    ''' The order from before the first sort. RemoveSortCore loads it back.
    ''' </summary>
    Private mlstCollectionNotSorted As New List(Of T)
    ''' <summary>
    ''' The set each filter condition is evaluated over. RemoveFilter loads it back.
    ''' </summary>
    Private mlstCollectionNotFiltered As New List(Of T)
    ''' <summary>
    ''' Every item, whatever the sort or filter. It is filled on the first sort or filter and unused
    ''' in the None state.
    ''' </summary>
    Private mlstPlainCollection As New List(Of T)
    ''' <summary>
    ''' Filled only while mblnSaveRemovedItems is True. Inserting an item again takes it off.
    ''' </summary>
    Private mlstRemovedItems As New List(Of T)
    Private mstrFilter As String = ""
    ''' <summary>
    ''' Keys "1" to "n" map to the criteria. The STRINGA_OPERAZIONI key holds the postfix operations
    ''' string.
    ''' </summary>
    Private mhtbExpressions As Hashtable
    Private mblnAdvancedSorting As Boolean = False
    ''' <summary>
    ''' Records which of sort and filter were applied and in which order. ShutUpAndWork marks an
    ''' internal rebuild.
    ''' </summary>
    Private menuListStatus As creationStatus = creationStatus.None
    ''' <summary>
    ''' Idle means a change came from a caller. Any other value makes InsertItem and ClearItems
    ''' perform only the base operation.
    ''' </summary>
    Private menuCurrentOperation As currentStatus = currentStatus.Idle
    Private mblnSaveRemovedItems As Boolean = False
#End Region

#Region " costruttori "
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' With True, every removal and clear records the removed items in RemovedItems.
    ''' </summary>
    Public Sub New(ByVal vblnSaveRemovedItems As Boolean)
        MyBase.New()
        mblnSaveRemovedItems = vblnSaveRemovedItems
    End Sub
#End Region

#Region " property   "
    Protected Overrides ReadOnly Property SupportsSearchingCore() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Searches only the visible list and returns the first match, or -1 if there is none. A
    ''' Nothing descriptor also gives -1.
    ''' </summary>
    Protected Overrides Function FindCore(ByVal objPropDesc As PropertyDescriptor, ByVal objValue As Object) As Integer
        Dim intIndex As Integer = -1

        If objPropDesc IsNot Nothing Then
            For intCont As Integer = 0 To Items.Count - 1
                ' Items that are neither of the descriptor's component type nor a subclass of it
                ' are skipped.
                If Items(intCont).GetType IsNot objPropDesc.ComponentType AndAlso Not Items(intCont).GetType.IsSubclassOf(objPropDesc.ComponentType) Then Continue For
                ' objValue must not be Nothing. Equals on boxed values checks the type too, so
                ' Integer 1 does not match a Long property holding 1.
                If objValue.Equals(objPropDesc.GetValue(Items(intCont))) Then
                    intIndex = intCont
                    Exit For
                End If
            Next
        End If

        Return intIndex
    End Function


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

    Protected Overrides ReadOnly Property SortDirectionCore() As ListSortDirection
        Get
            Return mSortDirection
        End Get
    End Property

    Protected Overrides ReadOnly Property SortPropertyCore() As PropertyDescriptor
        Get
            Return mSortProperty
        End Get
    End Property
#End Region

#Region " metodi protected "
    ''' <summary>
    ''' The caller's operation is saved and put back afterwards, because InsertItem, Filter and
    ''' RemoveFilter also call this during their own work.
    ''' </summary>
    Protected Overrides Sub ApplySortCore(ByVal [property] As PropertyDescriptor, ByVal direction As ListSortDirection)
        'Gestione classica di ordinamento secondo una proprietà e con una direzione

        'Modifico lo stato creazione per evitare l'innesco di eventi di alcun tipo
        Dim objCommitState As currentStatus = menuCurrentOperation
        menuCurrentOperation = currentStatus.PlainSorting
        mblnAdvancedSorting = False

        mSortDirection = direction
        mSortProperty = [property]

        Dim objComparer As SortComparer(Of T) = New SortComparer(Of T)([property], direction)
        ApplySortInternal(objComparer)

        menuCurrentOperation = objCommitState
    End Sub

    Protected Overrides Sub RemoveSortCore()
        'Salvo lo stato corrente
        Dim objListState As creationStatus = menuListStatus
        Dim objCommitState As currentStatus = menuCurrentOperation

        'Evito che gli eventi vengano innescati inutilmente
        menuCurrentOperation = currentStatus.RemovingSort
        menuListStatus = creationStatus.ShutUpAndWork

        Select Case objListState
            Case creationStatus.AdvanceSorted, creationStatus.PlainSorted
                ' Clear runs while an operation is set, so only the visible list is emptied and
                ' the snapshot survives.
                Clear()
                For Each objItem As T In mlstCollectionNotSorted
                    'Inserisco gli oggetti senza preoccuparmi di cambiare la lista
                    MyBase.Add(objItem)
                Next
                objListState = creationStatus.None

            ' Here the pre-sort snapshot holds the full unsorted set. It is loaded, taken as the
            ' unfiltered set, and the saved filter is applied again.
            Case creationStatus.AdvanceSortedThenFiltered, creationStatus.PlainSortedThenFiltered
                Clear()
                For Each objItem As T In mlstCollectionNotSorted
                    'Inserisco gli oggetti senza preoccuparmi di cambiare la lista
                    MyBase.Add(objItem)
                Next
                mlstCollectionNotFiltered.Clear()

                'Aggiungo qui la lista (ancora) filtrata senza ordinamenti
                If Count > 0 Then mlstCollectionNotFiltered.AddRange(Me)

                'Imposto il filtro
                Filter = mstrFilter
                objListState = creationStatus.Filtered

            Case creationStatus.FilteredThenAdvanceSorted, creationStatus.FilteredThenPlainSorted
                Clear()
                For Each objItem As T In mlstCollectionNotSorted
                    'Inserisco gli oggetti senza preoccuparmi di cambiare la lista
                    MyBase.Add(objItem)
                Next
                objListState = creationStatus.Filtered

            Case creationStatus.Filtered
                'Non è necessaria nessuna operazione perchè la lista non è ordinata

            Case creationStatus.None
                'Non è necessaria nessuna operazione perchè la lista non è ordinata

        End Select

        'Ripristino lo stato operazione
        menuCurrentOperation = objCommitState
        menuListStatus = objListState
    End Sub

    Protected Overrides Sub ClearItems()
        ' During internal operations only the visible list is emptied. The parallel lists are the
        ' source of the rebuild and must survive.
        If menuCurrentOperation <> currentStatus.Idle Then
            MyBase.ClearItems()
            Exit Sub
        End If

        Select Case menuListStatus
            Case creationStatus.Filtered
                ' In a filtered list only the visible items leave the parallel lists. Items hidden
                ' by the filter stay and return when the filter is removed.
                For Each objItem As T In Me
                    mlstCollectionNotFiltered.Remove(objItem)
                    mlstPlainCollection.Remove(objItem)
                    If mblnSaveRemovedItems Then mlstRemovedItems.Add(objItem)
                Next

            Case creationStatus.AdvanceSortedThenFiltered, creationStatus.FilteredThenAdvanceSorted, creationStatus.FilteredThenPlainSorted, creationStatus.PlainSortedThenFiltered
                For Each objItem As T In Me
                    mlstCollectionNotFiltered.Remove(objItem)
                    mlstPlainCollection.Remove(objItem)
                    mlstCollectionNotSorted.Remove(objItem)
                    If mblnSaveRemovedItems Then mlstRemovedItems.Add(objItem)
                Next

            Case Else
                mlstCollectionNotFiltered.Clear()
                mlstCollectionNotSorted.Clear()
                mlstPlainCollection.Clear()
                ' No filter is on in these states, so the visible items are all the items. They
                ' have to be copied before MyBase.ClearItems empties them.
                If mblnSaveRemovedItems Then mlstRemovedItems.AddRange(Me)

        End Select

        MyBase.ClearItems()
    End Sub

    Public Overrides Sub EndNew(ByVal vintIndex As Integer)
        MyBase.EndNew(vintIndex)

        'Evento da invocare senza filtri
        If vintIndex >= 0 Then
            ' The sender is the committed item.
            Dim objArgs As New EventArgs
            RaiseEvent AfterUpdate(Items(vintIndex), objArgs)
        End If
    End Sub

    Protected Overrides Sub RemoveItem(ByVal vintIndex As Integer)
        Dim objArgs As New CancelEventArgs
        ' The sender is the item about to be removed. Setting Cancel keeps the item, and nothing
        ' else changes.
        RaiseEvent BeforeDelete(Items(vintIndex), objArgs)

        If objArgs.Cancel Then Exit Sub

        Select Case menuListStatus
            Case creationStatus.Filtered
                If mlstCollectionNotFiltered.Contains(Me.Item(vintIndex)) Then mlstCollectionNotFiltered.Remove(Me.Item(vintIndex))
            Case creationStatus.AdvanceSorted, creationStatus.PlainSorted
                If mlstCollectionNotSorted.Contains(Me.Item(vintIndex)) Then mlstCollectionNotSorted.Remove(Me.Item(vintIndex))
            Case creationStatus.None
                'Non è necessaria alcun tipo di operazione
            Case Else
                'Rimuovo dalle liste dichiarate
                If mlstCollectionNotSorted.Contains(Me.Item(vintIndex)) Then mlstCollectionNotSorted.Remove(Me.Item(vintIndex))
                If mlstCollectionNotFiltered.Contains(Me.Item(vintIndex)) Then mlstCollectionNotFiltered.Remove(Me.Item(vintIndex))
        End Select

        'Chiudo il cerchio
        If mblnSaveRemovedItems Then mlstRemovedItems.Add(Me.Item(vintIndex))
        ' List.Remove drops the first element that Equals the item. These removals must run before
        ' the base removal, while Me.Item(vintIndex) still refers to the item.
        mlstPlainCollection.Remove(Me.Item(vintIndex))

        'Effettuo la cancellazione
        MyBase.RemoveItem(vintIndex)
    End Sub

    ''' <summary>
    ''' Only an insert made while the list is Idle is routed by state. Nested base inserts come back
    ''' here with a non-Idle operation and take the plain branch at the end.
    ''' </summary>
    Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As T)

        Dim objListState As creationStatus = menuListStatus
        Dim objNewListState As creationStatus = menuListStatus
        Dim objCommitState As currentStatus = menuCurrentOperation
        Dim vstrOldFilter As String = mstrFilter

        If menuCurrentOperation = currentStatus.Idle Then
            'Siamo nella normalissima fase di inserimento
            '-------------------------------------------------------
            'Modifico lo stato creazione per evitare l'innesco di eventi di alcun tipo
            menuCurrentOperation = currentStatus.Inserting
            ' The state is ShutUpAndWork while routing. Any Filter or ApplySort run from inside
            ' therefore matches none of their state cases and only rebuilds the visible list.
            menuListStatus = creationStatus.ShutUpAndWork

            Try
            Select Case objListState
                Case creationStatus.None
                    'Lista non filtrata e non ordinata (ramo classico)
                    'Inserisco l'oggetto e basta
                    MyBase.InsertItem(index, item)
                    ClearFromRemovedList(item)
                    RaiseEvent AfterAddNew(Items(index), New ListChangedEventArgs(ListChangedType.ItemAdded, index))

                Case creationStatus.Filtered
                    'Lista filtrata ma non ordinata
                    CheckInsertion(item, index, True, index = Me.Count)

                Case creationStatus.PlainSorted
                    'Lista ordinata con semplice sort
                    mlstPlainCollection.Add(item)
                    mlstCollectionNotSorted.Insert(index, item)
                    ' MyBase.Insert re-enters InsertItem. The operation is Inserting at that
                    ' point, so the nested call only inserts.
                    MyBase.Insert(index, item)
                    ClearFromRemovedList(item)
                    RaiseEvent AfterAddNew(Items(index), New ListChangedEventArgs(ListChangedType.ItemAdded, index))
                    ApplySortCore(mSortProperty, mSortDirection)

                Case creationStatus.AdvanceSorted
                    'Lista ordinata con sort avanzato
                    mlstPlainCollection.Add(item)
                    mlstCollectionNotSorted.Insert(index, item)
                    MyBase.Insert(index, item)
                    ClearFromRemovedList(item)
                    RaiseEvent AfterAddNew(Items(index), New ListChangedEventArgs(ListChangedType.ItemAdded, index))
                    ApplySort(mlstSortDesc)

                Case creationStatus.AdvanceSortedThenFiltered
                    ' CheckInsertion is called with insert False, so it only tests the item
                    ' against the filter. The filter is then removed so the item can join the full
                    ' list. The list is sorted again, the new unfiltered snapshot is taken, and
                    ' the filter is put back. No AfterAddNew is raised on this path.
                    If CheckInsertion(item, index, False, index = Me.Count) Then
                        ' Setting an empty filter goes through RemoveFilter while the state is
                        ' ShutUpAndWork. That call reloads the unfiltered set without changing the
                        ' state.
                        Filter = ""

                        mlstPlainCollection.Add(item)
                        mlstCollectionNotSorted.Insert(index, item)
                        MyBase.Insert(index, item)
                        ClearFromRemovedList(item)
                        ApplySort(mlstSortDesc)

                        mlstCollectionNotFiltered.Clear()
                        mlstCollectionNotFiltered.AddRange(Me)

                        Filter = vstrOldFilter
                    End If

                Case creationStatus.PlainSortedThenFiltered
                    If CheckInsertion(item, index, False, index = Me.Count) Then
                        Filter = ""

                        mlstPlainCollection.Add(item)
                        mlstCollectionNotSorted.Insert(index, item)
                        MyBase.Insert(index, item)
                        ClearFromRemovedList(item)
                        ApplySortCore(mSortProperty, mSortDirection)

                        mlstCollectionNotFiltered.Clear()
                        mlstCollectionNotFiltered.AddRange(Me)

                        Filter = vstrOldFilter
                    End If

                Case creationStatus.FilteredThenAdvanceSorted
                    'Lista filtrata e ordinata attraverso sort avanzato
                    CheckInsertion(item, index, True, index = Me.Count)
                    ' After the insert, the filtered visible list becomes the new pre-sort
                    ' snapshot before it is sorted again.
                    mlstCollectionNotSorted.Clear()
                    mlstCollectionNotSorted.AddRange(Me)
                    ApplySort(mlstSortDesc)

                Case creationStatus.FilteredThenPlainSorted
                    'Lista filtrata e ordinata attraverso sort semplice
                    CheckInsertion(item, index, True, index = Me.Count)
                    mlstCollectionNotSorted.Clear()
                    mlstCollectionNotSorted.AddRange(Me)
                    ApplySortCore(mSortProperty, mSortDirection)

                Case creationStatus.ShutUpAndWork
                    'Non succede niente

            End Select

            Finally
            'Ripristino lo stato creazione
            menuListStatus = objNewListState
            ' Both values are put back as they were, so an insert never changes the list state.
            menuCurrentOperation = objCommitState
            End Try

        Else
            'Siamo in qualche strana modalità quindi non faccio niente di particolare
            MyBase.InsertItem(index, item)
            ' Internal rebuilds insert items back here. An item shown again is also dropped from
            ' RemovedItems. No events are raised.
            ClearFromRemovedList(item)
        End If
    End Sub

    ''' <summary>
    ''' Svuota la lista
    ''' </summary>
    ''' <remarks>
    ''' In particolare lo scopo di questa funzione è quella di salvaguardare
    ''' gli elementi precedentemente cancellati, nel caso il tutto sia attivato 
    ''' dall'apposita funzione
    ''' </remarks>
    Public Shadows Sub Clear()
        ' With SaveRemovedItems on and no internal operation running, items are removed back to
        ' front through RemoveAt. Each one raises BeforeDelete, can be cancelled, and is recorded.
        ' Going backwards keeps the remaining indexes valid. Otherwise ClearItems runs. A call made
        ' through a BindingList or IList reference reaches the base Clear, because Shadows does not
        ' apply there.
        If mblnSaveRemovedItems AndAlso menuCurrentOperation = currentStatus.Idle Then
            For vintIndex As Integer = Me.Count - 1 To 0 Step -1
                Me.RemoveAt(vintIndex)
            Next
        Else
            MyBase.Clear()
        End If
    End Sub
#End Region

#Region " metodi privati "
    ''' <summary>
    ''' Inserisce gli elementi in mlstPlainCollection nella lista corrente con 
    ''' l'ordinamento specificato
    ''' </summary>
    ''' <param name="comparer">oggetto SortComparer(Of T) contenente le informazioni per l'ordinamento</param>
    ''' <remarks></remarks>
    Private Sub ApplySortInternal(ByVal comparer As SortComparer(Of T))
        ' Fixes the parallel lists and the next state before sorting. The next state depends on
        ' the list state and on whether the current operation is a plain or an advanced sort.
        Dim intIndex As Integer = 0

        'Salvo lo stato iniziale per verificare se è già ordinata o meno
        Dim objCarryState As creationStatus = menuListStatus

        'Salvo la condizione iniziale della lista
        Dim objListState As creationStatus = menuListStatus

        'Degrado temporaneamente la lista ad uno stato di "non ascolto"
        menuListStatus = creationStatus.ShutUpAndWork

        Select Case objListState
            ' The list is already sorted, so the snapshot from the first sort is kept. Removing
            ' the sort then goes back to the order from before any sort.
            Case creationStatus.AdvanceSorted
                'Ordinamento avanzato di una lista originariamente AdvanceSorted.
                'In questo caso non occorre far nulla in più

                'La futura condizione della lista sarà in base all'operazione che si 
                'vuole eseguire attualmente
                Select Case menuCurrentOperation
                    Case currentStatus.AdvancedSorting
                        objCarryState = creationStatus.AdvanceSorted
                    Case currentStatus.PlainSorting
                        objCarryState = creationStatus.PlainSorted
                End Select

            ' A sort on a sorted-then-filtered list rebuilds the full list, filters it again,
            ' snapshots the visible items and sorts them. The state becomes filtered-then-sorted.
            Case creationStatus.AdvanceSortedThenFiltered
                'Nuovo ordinamento avanzato di una lista originariamente Sorted&Filtered.
                'In questo caso occorre prima riordinare la lista originaria

                'Cancello tutta la lista
                Clear()
                mlstCollectionNotFiltered.Clear()

                'Reinserisco la lista senza filtro applicato altresì detta "Non Filtrata"
                If mlstPlainCollection.Count > 0 Then
                    For Each objItem As T In mlstPlainCollection
                        ' The operation is a sort here, so InsertItem only inserts.
                        InsertItem(intIndex, objItem)
                        intIndex += 1
                    Next
                    mlstCollectionNotFiltered.AddRange(mlstPlainCollection)
                End If

                'Reimposto il filtro salvato
                Filter = mstrFilter

                'Adesso che ho la lista ordinata e filtrata non mi resta che ordinarla in modo avanzato
                mlstCollectionNotSorted.Clear()
                If Count > 0 Then mlstCollectionNotSorted.AddRange(Me)

                'Calcolo le prossime condizioni
                objCarryState = nextCreationState()

            Case creationStatus.Filtered
                'Nuovo ordinamento avanzato di una lista originariamente solo filtrata.
                'Qui basta pensare al tipo di operazione da eseguire
                mlstCollectionNotSorted.Clear()
                If Count > 0 Then mlstCollectionNotSorted.AddRange(Me)

                'Calcolo le prossime condizioni
                objCarryState = nextCreationState()

            Case creationStatus.FilteredThenAdvanceSorted
                'Nuovo ordinamento avanzato di una lista originariamente Filtered&Sorted.
                'Qui basta pensare al tipo di operazione da eseguire

                'Calcolo le prossime condizioni
                objCarryState = nextCreationState()

            Case creationStatus.FilteredThenPlainSorted
                'Nuovo ordinamento avanzato di una lista originariamente Filtered&Sorted.
                'Qui basta pensare al tipo di operazione da eseguire

                'Calcolo le prossime condizioni
                objCarryState = nextCreationState()

            ' First sort: the current items become both the pre-sort snapshot and the full list.
            Case creationStatus.None
                'Nuovo ordinamento avanzato di una lista originariamente non ordinata e senza filtri.
                'In questo caso occorre inserire anche gli oggetti nelle liste parallele
                mlstCollectionNotSorted.Clear()
                mlstPlainCollection.Clear()
                If Count > 0 Then
                    mlstCollectionNotSorted.AddRange(Me)
                    mlstPlainCollection.AddRange(Me)
                End If

                'La futura condizione della lista sarà in base all'operazione che si 
                'vuole eseguire attualmente
                Select Case menuCurrentOperation
                    Case currentStatus.AdvancedSorting
                        objCarryState = creationStatus.AdvanceSorted
                    Case currentStatus.PlainSorting
                        objCarryState = creationStatus.PlainSorted
                End Select

            Case creationStatus.PlainSorted
                'Se fosse solamente un ordinamento semplice
                'restituisco la creazione con lo stato richiesto
                Select Case menuCurrentOperation
                    Case currentStatus.AdvancedSorting
                        objCarryState = creationStatus.AdvanceSorted
                    Case currentStatus.PlainSorting
                        objCarryState = creationStatus.PlainSorted
                End Select

            Case creationStatus.PlainSortedThenFiltered
                'Sempre nuovo ordinamento avanzato di una lista originariamente Sorted&Filtered.
                'Anche qui occorre prima riordinare la lista originaria

                'Cancello tutta la lista
                Clear()
                mlstCollectionNotFiltered.Clear()

                'Reinserisco la lista senza filtro applicato altresì detta "Non Filtrata"
                If mlstPlainCollection.Count > 0 Then
                    For Each objItem As T In mlstPlainCollection
                        InsertItem(intIndex, objItem)
                        intIndex += 1
                    Next
                    mlstCollectionNotFiltered.AddRange(mlstPlainCollection)
                End If

                'Reimposto il filtro salvato
                Filter = mstrFilter

                'Adesso che ho la lista ordinata e filtrata non mi resta che ordinarla in modo avanzato
                mlstCollectionNotSorted.Clear()
                If Count > 0 Then mlstCollectionNotSorted.AddRange(Me)

                'Calcolo le prossime condizioni
                objCarryState = nextCreationState()
        End Select

        'Eseguo l'algoritmo di ordinamento
        mblnSorted = False
        ' Items is a List(Of T) because both constructors use the parameterless base constructor.
        Dim list As List(Of T) = TryCast(MyBase.Items, List(Of T))
        If list IsNot Nothing Then
            ' List(Of T).Sort is not stable, so items with equal keys may change their relative
            ' order.
            list.Sort(comparer)
            mblnSorted = True
            ' A sort in place raises no per-item notifications, so bound controls are told to
            ' reload.
            OnListChanged(New ListChangedEventArgs(System.ComponentModel.ListChangedType.Reset, -1))

            'Ripristino lo stato classico facendo gestire la lista senza evitare gli eventi
            'automaticamente in seguito
            menuListStatus = objCarryState
        End If
    End Sub

    ''' <summary>
    ''' Determina lo stato corrente in base alla corrente operazione
    ''' </summary>
    ''' <returns>Il nuovo stato corrente della lista</returns>
    ''' <remarks>Da utilizzare solamente in fase di ordinamento o filtraggio</remarks>
    Private Function nextCreationState() As creationStatus
        ' Meant only for sorting operations. Any other operation returns the enum's default value.
        Dim objCarryState As creationStatus

        Select Case menuCurrentOperation
            Case currentStatus.AdvancedSorting
                objCarryState = creationStatus.FilteredThenAdvanceSorted
            Case currentStatus.PlainSorting
                objCarryState = creationStatus.FilteredThenPlainSorted
        End Select

        nextCreationState = objCarryState
    End Function

    ''' <summary>
    ''' Tests whether the item passes the current filter by running the filter over a one-item
    ''' unfiltered set. The visible list and the unfiltered set are then put back. With insert True
    ''' the item is also added. The function returns True whenever it returns, because a failing
    ''' item always throws.
    ''' </summary>
    Private Function CheckInsertion(ByVal item As T, _
                                    ByVal index As Integer, _
                                    ByVal insert As Boolean, _
                                    ByVal vblnAdd As Boolean) As Boolean
        Dim vlstPrevCollNotFiltered As New List(Of T)
        Dim vlstCurrList As New List(Of T)
        Dim vblnToInsert As Boolean = False
        Dim i As Integer = 0

        'Salvo lo stato corrente della lista
        vlstPrevCollNotFiltered.AddRange(mlstCollectionNotFiltered)

        'Inserisco gli elementi in testa per vedere se è presente l'elemento da inserire
        mlstCollectionNotFiltered.Clear()
        ' The unfiltered set holds only the new item, so after the filter the visible list is
        ' either that item or empty.
        mlstCollectionNotFiltered.Add(item)

        'Salvo i dati da reinserire dopo
        vlstCurrList.AddRange(Me)

        'Riapplico il filtro
        Try
        Filter = mstrFilter
        Finally

        'Salvo la presenza o meno dell'elemento da inserire
        mlstCollectionNotFiltered.Clear()
        ' The real unfiltered set goes back before the result is read.
        mlstCollectionNotFiltered.AddRange(vlstPrevCollNotFiltered)
        vblnToInsert = Contains(item)

        'Elimino la lista e rimetto nuovamente gli elementi salvati
        Clear()

        For i = 0 To vlstCurrList.Count - 1
            ' The only caller sets the operation to Inserting, so these base inserts bypass
            ' routing. They also take each item back off RemovedItems.
            MyBase.Insert(i, vlstCurrList.Item(i))
        Next
        End Try

        'Inserisco l'elemento, nel caso sia necessario, e mantengo le liste affini
        'in condizione di essere ordinate e filtrate correttamente
        If vblnToInsert Then
            If insert Then
                ' On an append the item goes to the end of the parallel lists. Otherwise the
                ' visible index is reused for them.
                If vblnAdd Then
                    mlstPlainCollection.Add(item)
                    mlstCollectionNotFiltered.Add(item)
                Else
                    mlstPlainCollection.Insert(index, item)
                    mlstCollectionNotFiltered.Insert(index, item)
                End If
                MyBase.Insert(index, item)
                ClearFromRemovedList(item)
                RaiseEvent AfterAddNew(item, New ListChangedEventArgs(ListChangedType.ItemAdded, index))
            End If
        Else
            Throw New ItemNotInsertedException(item, index, My.Resources.strBindListErr01)
        End If

        Return vblnToInsert
    End Function

    ''' <summary>
    ''' Cancella tutte le chiavi primarie di oggetti da reinserire
    ''' </summary>
    ''' <param name="objItem">Oggetto che sta per essere inserito</param>
    ''' <remarks>Utilizzato per evitare duplicazione della chiave primaria</remarks>
    Private Sub ClearFromRemovedList(ByVal objItem As T)
        'Verifica che la lista contenga l'oggetto da reinserire
        If mlstRemovedItems.Contains(objItem) Then
            'Rimuove l'oggetto dalla lista
            mlstRemovedItems.Remove(objItem)
        End If
    End Sub

    ''' <summary>
    ''' Traduce e inserisce in una hashtable il filtro contenente espressioni condizionali
    ''' </summary>
    ''' <param name="vstrFilter">Stringa filtro</param>
    ''' <returns>Hashtable che rappresenta il filtro passato</returns>
    ''' <remarks>
    ''' Le proprietà degli elementi sono inserite attraverso numeri preceduti da 
    ''' un simbolo di apice nella parte delle operazioni, e salvando sia l'ordine
    ''' di inserimento che la proprietà (e il tipo di operazione) nella hashtable
    ''' </remarks>
    Private Function ParseExpressionsString(ByVal vstrFilter As String) As Hashtable
        Dim vstrFilterReplaced As String = String.Empty
        Dim vstkOperators As New Stack(Of Char)
        Dim i As Integer = 0
        Dim vchrCurrentChar As Char
        Dim vhtbFilter As New Hashtable
        Dim vblnConditionAdded As Boolean = False
        Dim vintConditionCode As Integer = 1

        ' Converts the filter into postfix form with a shunting-yard pass. Each condition becomes
        ' its number between apostrophes, and each operator follows its two operands. For A=1 &
        ' B=2 | C=3 the operations string is '1''2'&'3'|, and for A=1 & (B=2 | C=3) it is
        ' '1''2''3'|&. The hashtable maps "1", "2" and "3" to the parsed criteria.
        Do Until i >= vstrFilter.Length
            vchrCurrentChar = vstrFilter.Chars(i)
            Select Case vchrCurrentChar
                Case "&"c
                    ' An & is stacked only when the stack is empty or its top is | or an open
                    ' bracket. When the top is already &, the new & goes straight to the output,
                    ' and the stacked one is emitted later. For A=1 & B=2 & C=3 this gives
                    ' '1''2'&'3'&, which still joins all three conditions.
                    If vstkOperators.Count = 0 OrElse _
                       (vstkOperators.Peek = "|" Or _
                       vstkOperators.Peek = "(") Then
                        vstkOperators.Push(vchrCurrentChar)
                    Else
                        vstrFilterReplaced += vchrCurrentChar
                    End If
                    i += 1
                    vblnConditionAdded = False

                ' A comma works as a synonym for & and has the same precedence.
                Case ","c
                    If vstkOperators.Count = 0 OrElse _
                      (vstkOperators.Peek = "|" Or _
                      vstkOperators.Peek = "(") Then
                        vstkOperators.Push("&"c)
                    Else
                        vstrFilterReplaced += "&"
                    End If
                    i += 1
                    vblnConditionAdded = False

                ' A | pops every stacked operator down to the nearest open bracket, including an
                ' earlier |. Any pending & is therefore emitted first, so & binds tighter than |,
                ' and a chain of ORs is evaluated left to right.
                Case "|"c
                    'Tutto lo stack fino a che non c'è una parentesi aperta
                    Do Until vstkOperators.Count = 0 OrElse vstkOperators.Peek = "("
                        vstrFilterReplaced += vstkOperators.Pop
                    Loop
                    vstkOperators.Push(vchrCurrentChar)
                    i += 1
                    vblnConditionAdded = False

                Case "("c
                    vstkOperators.Push(vchrCurrentChar)
                    i += 1
                    vblnConditionAdded = False

                Case ")"c
                    'Tutto lo stack fino a che non c'è una parentesi aperta
                    Do Until vstkOperators.Count = 0 OrElse vstkOperators.Peek = "("
                        vstrFilterReplaced += vstkOperators.Pop
                    Loop

                    'Toglie la parentesi aperta se c'è
                    If vstkOperators.Peek = "(" Then vstkOperators.Pop()

                    i += 1
                    vblnConditionAdded = False

                Case " "c
                    'Ignora
                    i += 1
                    vblnConditionAdded = False

                ' ParseElementString moves i by reference. It stops on the character that ended
                ' the condition, such as an operator, a bracket or a space, and leaves that
                ' character for this loop. When it stops on the last character of the string
                ' instead, the flag set here makes the next pass step past that character rather
                ' than start a new condition.
                Case Else
                    'Riempimento della Hashtable filtro e della corrispettiva stringa di operazioni
                    If Not vblnConditionAdded Then
                        ' Codes are string keys counting up from "1". The apostrophes around each
                        ' code mark where it starts and ends, so a code such as "12" is read back
                        ' as one key.
                        vhtbFilter.Add(vintConditionCode.ToString, ParseElementString(vstrFilter, i))
                        vstrFilterReplaced += "'" + vintConditionCode.ToString + "'"
                        vintConditionCode += 1
                        vblnConditionAdded = True
                    Else
                        i += 1
                        vblnConditionAdded = False
                    End If

            End Select

        Loop

        'Le eventuali operazioni sullo stack
        Do Until vstkOperators.Count = 0
            vstrFilterReplaced += vstkOperators.Pop
        Loop

        'Aggiunge la stringa di operazioni
        vhtbFilter.Add(STRINGA_OPERAZIONI, vstrFilterReplaced)

        Return vhtbFilter
    End Function

    ''' <summary>
    ''' Costruisce il filtro per un singolo elemento Property-Value in stile SQL
    ''' </summary>
    ''' <param name="vstrFilter">Stringa filtro contenente gli elementi da valutare</param>
    ''' <param name="vintCurrentPosition">Indice corrente di scorrimento della stringa filtro</param>
    ''' <returns>
    ''' Oggetto contenente le informazioni sulla Property e il Value da valutare
    ''' </returns>
    ''' <remarks>
    ''' Attraverso una macchina a stati finiti vengono selezionati la property, il tipo,
    ''' l'operazione (comprese alcune operazioni particolari) e infine il valore su cui effettuare
    ''' il confronto.
    ''' In lettura numerica viene analizzata la presenza del punto per determinare se si tratta
    ''' di numero intero oppure decimale. Durante la lettura delle date vengono contate le cifre
    ''' di mese, giorno, anno, ore, minuti e secondi.
    ''' </remarks>
    Private Function ParseElementString(ByVal vstrFilter As String, ByRef vintCurrentPosition As Integer) As FilterCriteria
        ' Reads one condition starting at vintCurrentPosition. It returns the property name, test,
        ' value text and value type. The position is left on the character that ended the
        ' condition, or on the last character of the string.
        Dim objCurrentCriterium As New FilterCriteria
        Dim vchrCurrentChar As Char
        Dim vobjFilterState As parsingFilterState = parsingFilterState.pfsReadingPropertyName
        ' Numbers are read as Int32 unless a digit follows the decimal point.
        Dim vobjValueType As Type = GetType(Int32)
        ' Each dot in a number is stored as this separator value, so the later Double.Parse, which
        ' uses the current culture, can read it when the two agree. With a comma separator,
        ' Price>=.5 stores "0,5" as a Double.
        Dim vstrCurrentLetter As String = EcBase.GetUserLocaleInfo(EcBase.eGlobalization.glDecimalSep)
        Dim vintReadCount As Integer = 0

        'Inizializzazione dell'oggetto ritornato
        objCurrentCriterium.PropertyName = ""
        objCurrentCriterium.TestType = Nothing
        ' An empty filter returns a criterion with an empty property name and no test.
        If vstrFilter <> "" Then

            Do
                vchrCurrentChar = vstrFilter.Chars(vintCurrentPosition)

                Select Case vobjFilterState
                    Case parsingFilterState.pfsError
                        Exit Do

                    Case parsingFilterState.pfsReadingPropertyName
                        Select Case vchrCurrentChar
                            ' A space ends the property name, and =, < or > can also end it
                            ' directly. Qty>3 and Qty > 3 therefore parse the same.
                            Case " "c
                                'Cambio di Stato
                                vobjFilterState = parsingFilterState.pfsReadingOperator
                            Case "="c
                                objCurrentCriterium.TestType = "="
                                vobjFilterState = parsingFilterState.pfsEqualChar
                            Case "<"c
                                vobjFilterState = parsingFilterState.pfsMinorChar
                            Case ">"c
                                objCurrentCriterium.TestType = ">"
                                vobjFilterState = parsingFilterState.pfsMajorChar
                            Case Else
                                objCurrentCriterium.PropertyName += vchrCurrentChar
                        End Select

                    Case parsingFilterState.pfsReadingOperator
                        Select Case vchrCurrentChar
                            Case " "c
                                'Rimani nella stessa condizione fino alla successiva azione valida
                            Case "="c
                                objCurrentCriterium.TestType = "="
                                vobjFilterState = parsingFilterState.pfsEqualChar
                            Case "<"c
                                vobjFilterState = parsingFilterState.pfsMinorChar
                            Case ">"c
                                objCurrentCriterium.TestType = ">"
                                vobjFilterState = parsingFilterState.pfsMajorChar
                            ' LIKE is the only word operator. Its letters are matched
                            ' case-insensitively, one state per letter, and the value after it
                            ' must be a quoted string.
                            Case "L"c, "l"c
                                vobjFilterState = parsingFilterState.pfsL
                            Case Else
                                'Operatore non riconosciuto
                                vobjFilterState = parsingFilterState.pfsError
                        End Select

                    Case parsingFilterState.pfsL
                        If vchrCurrentChar = "I"c OrElse vchrCurrentChar = "i"c Then
                            vobjFilterState = parsingFilterState.pfsI
                        Else
                            vobjFilterState = parsingFilterState.pfsError
                        End If

                    Case parsingFilterState.pfsI
                        If vchrCurrentChar = "K"c OrElse vchrCurrentChar = "k"c Then
                            vobjFilterState = parsingFilterState.pfsK
                        Else
                            vobjFilterState = parsingFilterState.pfsError
                        End If

                    Case parsingFilterState.pfsK
                        If vchrCurrentChar = "E"c OrElse vchrCurrentChar = "e"c Then
                            vobjFilterState = parsingFilterState.pfsE
                        Else
                            vobjFilterState = parsingFilterState.pfsError
                        End If

                    Case parsingFilterState.pfsE
                        Select Case vchrCurrentChar
                            Case " "c
                                'Rimani nella stessa condizione fino alla successiva azione valida
                            Case "'"c
                                objCurrentCriterium.TestType = "LIKE"
                                vobjFilterState = parsingFilterState.pfsReadingStringValue
                            Case Else
                                vobjFilterState = parsingFilterState.pfsError
                        End Select

                    Case parsingFilterState.pfsEqualChar
                        ' PropertyValue is reset on every character seen in this state, so spaces
                        ' before the value are dropped.
                        objCurrentCriterium.PropertyValue = ""
                        Select Case vchrCurrentChar
                            Case "'"c
                                vobjFilterState = parsingFilterState.pfsReadingStringValue
                            Case "-"c
                                vobjFilterState = parsingFilterState.pfsMinusChar
                                objCurrentCriterium.PropertyValue += vchrCurrentChar
                            Case "0"c To "9"c
                                objCurrentCriterium.PropertyValue += vchrCurrentChar
                                vobjFilterState = parsingFilterState.pfsReadingNumericValue
                            Case " "c
                                'Rimani nella stessa condizione fino alla successiva azione valida
                            Case "."c
                                ' A value that starts with a dot gets a leading zero, so .5 is
                                ' stored as 0, then the separator, then 5.
                                objCurrentCriterium.PropertyValue = "0"
                                objCurrentCriterium.PropertyValue += vstrCurrentLetter
                                vobjFilterState = parsingFilterState.pfsDotChar
                            ' A # opens a date. The accepted form is exactly #MM/dd/yyyy
                            ' HH:mm:ss#: two digits for each part, four for the year, and the time
                            ' is required.
                            Case "#"
                                objCurrentCriterium.ValueType = GetType(DateTime)
                                vobjFilterState = parsingFilterState.pfsReadingMonth
                            Case Else
                                vobjFilterState = parsingFilterState.pfsError
                        End Select

                    ' A bare < is recorded only when a quote, #, minus or digit follows it. <>
                    ' continues in the > state and <= continues in the = state.
                    Case parsingFilterState.pfsMinorChar
                        objCurrentCriterium.PropertyValue = ""
                        Select Case vchrCurrentChar
                            Case ">"c
                                objCurrentCriterium.TestType = "<>"
                                vobjFilterState = parsingFilterState.pfsMajorChar
                            Case "="c
                                objCurrentCriterium.TestType = "<="
                                vobjFilterState = parsingFilterState.pfsEqualChar
                            Case " "c
                                'Rimani nella stessa condizione fino alla successiva azione valida
                            Case "'"c
                                objCurrentCriterium.TestType = "<"
                                vobjFilterState = parsingFilterState.pfsReadingStringValue
                            Case "#"
                                objCurrentCriterium.TestType = "<"
                                objCurrentCriterium.ValueType = GetType(DateTime)
                                vobjFilterState = parsingFilterState.pfsReadingMonth
                            Case "-"c
                                objCurrentCriterium.TestType = "<"
                                vobjFilterState = parsingFilterState.pfsMinusChar
                                objCurrentCriterium.PropertyValue += vchrCurrentChar
                            Case "0"c To "9"c
                                objCurrentCriterium.TestType = "<"
                                objCurrentCriterium.PropertyValue += vchrCurrentChar
                                vobjFilterState = parsingFilterState.pfsReadingNumericValue
                            Case Else
                                vobjFilterState = parsingFilterState.pfsError
                        End Select

                    Case parsingFilterState.pfsMajorChar
                        objCurrentCriterium.PropertyValue = ""
                        Select Case vchrCurrentChar
                            Case "="c
                                ' An = after > makes >=. After <> the same = is an error, so <>=
                                ' is rejected.
                                If objCurrentCriterium.TestType IsNot Nothing AndAlso objCurrentCriterium.TestType.Equals(">") Then
                                    objCurrentCriterium.TestType = ">="
                                    vobjFilterState = parsingFilterState.pfsEqualChar
                                Else
                                    vobjFilterState = parsingFilterState.pfsError
                                End If
                            Case "'"c
                                vobjFilterState = parsingFilterState.pfsReadingStringValue
                            Case "-"c
                                vobjFilterState = parsingFilterState.pfsMinusChar
                                objCurrentCriterium.PropertyValue += vchrCurrentChar
                            Case "0"c To "9"c
                                objCurrentCriterium.PropertyValue += vchrCurrentChar
                                vobjFilterState = parsingFilterState.pfsReadingNumericValue
                            Case "#"
                                objCurrentCriterium.ValueType = GetType(DateTime)
                                vobjFilterState = parsingFilterState.pfsReadingMonth
                            Case " "
                                'Rimani nella stessa condizione fino alla successiva azione valida
                            Case Else
                                vobjFilterState = parsingFilterState.pfsError
                        End Select

                    Case parsingFilterState.pfsMinusChar
                        Select Case vchrCurrentChar
                            Case "0"c To "9"c
                                objCurrentCriterium.PropertyValue += vchrCurrentChar
                                vobjFilterState = parsingFilterState.pfsReadingNumericValue
                            Case "."c
                                objCurrentCriterium.PropertyValue += "0"
                                objCurrentCriterium.PropertyValue += vstrCurrentLetter
                                vobjFilterState = parsingFilterState.pfsDotChar
                            Case Else
                                vobjFilterState = parsingFilterState.pfsError
                        End Select

                    ' Inside quotes, ' either closes the string or starts a doubled quote. The
                    ' backslash escapes the next character and %, + and ? act as wildcards only
                    ' under LIKE; with other tests they are kept as literal text.
                    Case parsingFilterState.pfsReadingStringValue
                        Select Case vchrCurrentChar
                            Case "'"c
                                vobjFilterState = parsingFilterState.pfsCheckDoubleApice
                            Case "\"c
                                If objCurrentCriterium.TestType.Equals("LIKE") Then
                                    vobjFilterState = parsingFilterState.pfsEscape
                                Else
                                    objCurrentCriterium.PropertyValue += vchrCurrentChar
                                End If

                            Case "%"c, "+"c, "?"c
                                If objCurrentCriterium.TestType.Equals("LIKE") Then
                                    objCurrentCriterium.AddOperator(vchrCurrentChar)
                                Else
                                    objCurrentCriterium.PropertyValue += vchrCurrentChar
                                End If

                            Case Else
                                objCurrentCriterium.PropertyValue += vchrCurrentChar
                        End Select

                    Case parsingFilterState.pfsEscape
                        objCurrentCriterium.PropertyValue += vchrCurrentChar
                        vobjFilterState = parsingFilterState.pfsReadingStringValue

                    Case parsingFilterState.pfsReadingNumericValue
                        Select Case vchrCurrentChar
                            Case "0"c To "9"c
                                objCurrentCriterium.PropertyValue += vchrCurrentChar
                            ' The operator or bracket that ends the number is not consumed, so
                            ' ParseExpressionsString handles it.
                            Case "&"c, "|"c, ","c, "("c, ")"c
                                'Fine stringa
                                objCurrentCriterium.ValueType = vobjValueType
                                ParseElementString = objCurrentCriterium
                                Exit Do
                            Case " "c
                                objCurrentCriterium.ValueType = vobjValueType
                                vobjFilterState = parsingFilterState.pfsIdle
                            Case "."c
                                objCurrentCriterium.PropertyValue += vstrCurrentLetter
                                vobjFilterState = parsingFilterState.pfsDotChar
                            Case Else
                                vobjFilterState = parsingFilterState.pfsError
                        End Select


                    ' Reached just after the separator value was appended. A digit here makes the
                    ' number a Double.
                    Case parsingFilterState.pfsDotChar
                        Select Case vchrCurrentChar
                            Case "0"c To "9"c
                                'Finora è stato riconosciuto un double                  
                                vobjValueType = GetType(Double)
                                objCurrentCriterium.PropertyValue += vchrCurrentChar
                                vobjFilterState = parsingFilterState.pfsReadingNumericValue
                            Case "&"c, "|"c, ","c, "("c, ")"c
                                'Finora è stato riconosciuto un intero                  
                                objCurrentCriterium.ValueType = GetType(Int32)
                                ParseElementString = objCurrentCriterium
                                Exit Do
                            Case " "c
                                'Finora è stato riconosciuto un intero 
                                objCurrentCriterium.ValueType = GetType(Int32)
                                vobjFilterState = parsingFilterState.pfsIdle
                            Case Else
                                vobjFilterState = parsingFilterState.pfsError
                        End Select

                    ' Two quotes in a row stand for one quote in the value, so 'it''s' reads as
                    ' it's.
                    Case parsingFilterState.pfsCheckDoubleApice
                        Select Case vchrCurrentChar
                            Case "'"c
                                objCurrentCriterium.PropertyValue += vchrCurrentChar
                                vobjFilterState = parsingFilterState.pfsReadingStringValue
                            Case " "c
                                'Fine stringa
                                objCurrentCriterium.ValueType = GetType(String)
                                If objCurrentCriterium.TestType.Equals("LIKE") Then
                                    ' A LIKE value is closed with the " " operator, which adds
                                    ' nothing to the pattern. The text after the last wildcard
                                    ' therefore stays a literal chunk.
                                    objCurrentCriterium.AddOperator(" "c)
                                End If
                                vobjFilterState = parsingFilterState.pfsIdle
                            Case "&"c, "|"c, ","c, "("c, ")"c
                                'Fine stringa
                                objCurrentCriterium.ValueType = GetType(String)
                                If objCurrentCriterium.TestType.Equals("LIKE") Then
                                    objCurrentCriterium.AddOperator(" "c)
                                End If
                                ParseElementString = objCurrentCriterium
                                Exit Do
                            Case Else
                                objCurrentCriterium.PropertyValue += vchrCurrentChar
                        End Select

                    ' vintReadCount counts the digits of the current date part and is reset at
                    ' each separator.
                    Case parsingFilterState.pfsReadingMonth
                        Select Case vchrCurrentChar
                            Case "/"c
                                If vintReadCount = 2 Then
                                    objCurrentCriterium.PropertyValue += vchrCurrentChar
                                    vobjFilterState = parsingFilterState.pfsReadingDay
                                    vintReadCount = 0
                                Else
                                    vobjFilterState = parsingFilterState.pfsError
                                End If
                            Case "0"c To "9"c
                                If vintReadCount < 2 Then
                                    objCurrentCriterium.PropertyValue += vchrCurrentChar
                                    vintReadCount += 1
                                Else
                                    vobjFilterState = parsingFilterState.pfsError
                                End If

                            Case Else
                                vobjFilterState = parsingFilterState.pfsError
                        End Select

                    Case parsingFilterState.pfsReadingDay
                        Select Case vchrCurrentChar
                            Case "/"c
                                If vintReadCount = 2 Then
                                    objCurrentCriterium.PropertyValue += vchrCurrentChar
                                    vobjFilterState = parsingFilterState.pfsReadingYear
                                    vintReadCount = 0
                                Else
                                    vobjFilterState = parsingFilterState.pfsError
                                End If
                            Case "0"c To "9"c
                                If vintReadCount < 2 Then
                                    objCurrentCriterium.PropertyValue += vchrCurrentChar
                                    vintReadCount += 1
                                Else
                                    vobjFilterState = parsingFilterState.pfsError
                                End If

                            Case Else
                                vobjFilterState = parsingFilterState.pfsError
                        End Select

                    Case parsingFilterState.pfsReadingYear
                        Select Case vchrCurrentChar
                            Case " "c
                                If vintReadCount = 4 Then
                                    objCurrentCriterium.PropertyValue += vchrCurrentChar
                                    vobjFilterState = parsingFilterState.pfsReadingHour
                                    vintReadCount = 0
                                Else
                                    vobjFilterState = parsingFilterState.pfsError
                                End If
                            Case "0"c To "9"c
                                If vintReadCount < 4 Then
                                    objCurrentCriterium.PropertyValue += vchrCurrentChar
                                    vintReadCount += 1
                                Else
                                    vobjFilterState = parsingFilterState.pfsError
                                End If

                            Case Else
                                vobjFilterState = parsingFilterState.pfsError
                        End Select

                    Case parsingFilterState.pfsReadingHour
                        Select Case vchrCurrentChar
                            Case ":"c
                                If vintReadCount = 2 Then
                                    objCurrentCriterium.PropertyValue += vchrCurrentChar
                                    vobjFilterState = parsingFilterState.pfsReadingMinutes
                                    vintReadCount = 0
                                Else
                                    vobjFilterState = parsingFilterState.pfsError
                                End If
                            Case "0"c To "9"c
                                If vintReadCount < 2 Then
                                    objCurrentCriterium.PropertyValue += vchrCurrentChar
                                    vintReadCount += 1
                                Else
                                    vobjFilterState = parsingFilterState.pfsError
                                End If

                            Case Else
                                vobjFilterState = parsingFilterState.pfsError
                        End Select

                    Case parsingFilterState.pfsReadingMinutes
                        Select Case vchrCurrentChar
                            Case ":"c
                                If vintReadCount = 2 Then
                                    objCurrentCriterium.PropertyValue += vchrCurrentChar
                                    vobjFilterState = parsingFilterState.pfsReadingSeconds
                                    vintReadCount = 0
                                Else
                                    vobjFilterState = parsingFilterState.pfsError
                                End If
                            Case "0"c To "9"c
                                If vintReadCount < 2 Then
                                    objCurrentCriterium.PropertyValue += vchrCurrentChar
                                    vintReadCount += 1
                                Else
                                    vobjFilterState = parsingFilterState.pfsError
                                End If

                            Case Else
                                vobjFilterState = parsingFilterState.pfsError
                        End Select

                    Case parsingFilterState.pfsReadingSeconds
                        Select Case vchrCurrentChar
                            Case "#"c
                                If vintReadCount = 2 Then
                                    vobjFilterState = parsingFilterState.pfsIdle
                                    vintReadCount = 0
                                Else
                                    vobjFilterState = parsingFilterState.pfsError
                                End If
                            Case "0"c To "9"c
                                If vintReadCount < 2 Then
                                    objCurrentCriterium.PropertyValue += vchrCurrentChar
                                    vintReadCount += 1
                                Else
                                    vobjFilterState = parsingFilterState.pfsError
                                End If

                            Case Else
                                vobjFilterState = parsingFilterState.pfsError
                        End Select

                    Case parsingFilterState.pfsIdle
                        'Controllo che non ci siano errori di battitura
                        Select Case vchrCurrentChar
                            Case " "c
                                'Rimani nella stessa condizione fino alla successiva azione valida
                            Case "&"c, "|"c, ","c, "("c, ")"c
                                ParseElementString = objCurrentCriterium
                                Exit Do
                            Case "'"c, "*"c, "+"c
                                vobjFilterState = parsingFilterState.pfsError
                            Case Else
                                vobjFilterState = parsingFilterState.pfsError
                        End Select

                End Select

                ' This check runs after the character has been handled. The string may only end
                ' while reading a number, right after a closing quote, or in Idle after a date or
                ' trailing spaces. An unclosed quote or A= ends in an error.
                If vintCurrentPosition = vstrFilter.Length - 1 Then
                    If vobjFilterState = parsingFilterState.pfsReadingNumericValue Then
                        'Fine stringa
                        objCurrentCriterium.ValueType = vobjValueType
                        ParseElementString = objCurrentCriterium
                        Exit Do
                    ElseIf vobjFilterState = parsingFilterState.pfsCheckDoubleApice Then
                        'Fine stringa
                        objCurrentCriterium.ValueType = GetType(String)
                        If objCurrentCriterium.TestType.Equals("LIKE") Then
                            objCurrentCriterium.AddOperator(" "c)
                        End If
                        ParseElementString = objCurrentCriterium
                        Exit Do
                    ElseIf vobjFilterState = parsingFilterState.pfsIdle Then
                        'Fine stringa
                        ParseElementString = objCurrentCriterium
                        Exit Do

                    Else
                        'Non ci può essere una fine se non sono nel corretto stato
                        vobjFilterState = parsingFilterState.pfsError
                        Exit Do
                    End If
                End If

                vintCurrentPosition += 1
            Loop
        End If

        'Condizione non valida
        If vobjFilterState = parsingFilterState.pfsError Then
            ' The message is given the character and position where parsing failed.
            Throw New Exception(String.Format(My.Resources.strBindListErr02, vchrCurrentChar, vintCurrentPosition))
        End If


        ParseElementString = objCurrentCriterium
    End Function

    Private Function ParseOperationsString(ByVal vhtbFilterCriteria As Hashtable) As List(Of T)
        'Questa funzione fa un parsing delle operazioni con abbinamento delle parentesi
        'terminando l'esecuzione quando viene riempita tutta la pila. Quando il programma
        'incontra una condizione ne fa una verifica tramite la chiamata alla funzione
        'ExecuteFilterOperation.
        'Dato che l'ordine di esecuzione delle condizioni è da sinistra verso destra
        'la parte logica può essere eseguita senza lo stack avendo cura però di calcolare
        'SEMPRE PRIMA una condizione v1 poi una condizione v2 per evitare spiacevoli
        'inconvenienti. Per questi motivi la condizione v1 prevede la condizione sopra di sè
        'come una AND e la condizione v2 come una OR rispetto a v1.
        Dim i As Integer
        Dim vstkFilteredElements As New Stack(Of List(Of T))
        Dim vchrCurrentChar As Char
        Dim vstrOperations As String = vhtbFilterCriteria.Item(STRINGA_OPERAZIONI)
        Dim vstrCriteriumName As String = String.Empty
        Dim vblnCriteriumOn As Boolean = False

        ' Evaluates the postfix string with a stack of result lists. For '1''2''3'|& it pushes R1,
        ' R2 and R3, then | replaces R2 and R3 with R2∪R3, then & leaves R1∩(R2∪R3).
        For i = 0 To vstrOperations.Length - 1
            vchrCurrentChar = vstrOperations.Chars(i)
            Select Case vchrCurrentChar
                Case "&"c
                    'Esegui un and
                    Dim vlst As List(Of T) = vstkFilteredElements.Pop()
                    Dim vlstFirst As List(Of T) = vstkFilteredElements.Pop()
                    vstkFilteredElements.Push(Intersection(vlstFirst, vlst))
                Case "|"c
                    'Esegui un or
                    Dim vlst As List(Of T) = vstkFilteredElements.Pop()
                    Dim vlstFirst As List(Of T) = vstkFilteredElements.Pop()
                    vstkFilteredElements.Push(Union(vlstFirst, vlst))
                ' Apostrophes toggle between collecting code characters and evaluating the
                ' collected code. The closing apostrophe runs the condition and resets the name
                ' for the next code.
                Case "'"c
                    'Esegui la condizione
                    If vblnCriteriumOn Then
                        vblnCriteriumOn = False
                        vstkFilteredElements.Push(ExecuteFilterOperation(CType(vhtbFilterCriteria.Item(vstrCriteriumName), FilterCriteria)))
                        vstrCriteriumName = String.Empty
                    Else
                        vblnCriteriumOn = True
                    End If
                Case Else
                    vstrCriteriumName += vchrCurrentChar
            End Select
        Next

        ' A filter that holds only spaces or brackets pushes nothing, and this Pop then throws
        ' InvalidOperationException.
        Return vstkFilteredElements.Pop()
    End Function

    ''' <summary>
    ''' Esegue l'operazione di comparazione in base al tipo e alla proprietà 
    ''' passati nell'oggetto 
    ''' </summary>
    ''' <param name="vobjFilterCriterium">Oggetto riferibile ad un filtro classico
    ''' in forma disgiuntiva normale ovvero Property, Verbo Confronto, e Valore
    ''' </param>
    ''' <returns>Una lista contenente gli oggetti verificati dalla condizione</returns>
    ''' <remarks></remarks>
    Private Function ExecuteFilterOperation(ByVal vobjFilterCriterium As FilterCriteria) As List(Of T)
        Dim vlstFilteredElements As New List(Of T)
        Dim vblnMatch As Boolean

        Dim vobjCurrentPropertyValue As Object
        Dim vobjColl As PropertyDescriptorCollection
        Dim vobjProp As PropertyDescriptor
        'Define a special type of culture because to escape all language conflicts
        Dim MyCultureInfo As New System.Globalization.CultureInfo("")
        ' The invariant culture is used only for dates. Int32.Parse and Double.Parse still use the
        ' current culture, which is why the parser stores the separator value in place of the dot.
        MyCultureInfo = System.Globalization.CultureInfo.InvariantCulture

        'Clear the list to be filled of fitted elements
        vlstFilteredElements.Clear()

        ' Each condition is tested against the whole unfiltered set, not the visible list. Results
        ' from different conditions can therefore be intersected or joined item by item, and each
        ' result keeps the unfiltered order.
        For Each vobjCurrentItem As T In mlstCollectionNotFiltered
            'Reset new search flag
            vblnMatch = True

            'Inverted property name for multiple sub-properties up to one 
            'for each cell of collection
            vobjCurrentPropertyValue = vobjCurrentItem
            ' Descriptors come from the runtime type of the first unfiltered item. This assumes
            ' every item exposes the same properties. The loop only runs when the list has items,
            ' so Item(0) exists here.
            vobjColl = TypeDescriptor.GetProperties(mlstCollectionNotFiltered.Item(0).GetType)

            ' Each sub-property is read from the value reached so far, and the descriptors are
            ' then re-read from that value's runtime type. A Nothing anywhere along the path makes
            ' GetType throw NullReferenceException.
            For Each vSubProp As String In vobjFilterCriterium.SubProperties
                ' Find is called with ignoreCase False, so property names in the filter must match
                ' the declared case.
                vobjProp = vobjColl.Find(vSubProp, False)
                vobjCurrentPropertyValue = vobjProp.GetValue(vobjCurrentPropertyValue)
                vobjColl = TypeDescriptor.GetProperties(vobjCurrentPropertyValue.GetType)
            Next

            'Find the property to be used on entered string clause 
            'Now occorre gestire un filtro su un oggetto o una sua parte. E per gestire
            'correttamente il tipo di dato occorre ridefinirlo per la Giusta interpretazione
            vobjProp = vobjColl.Find(vobjFilterCriterium.PropertyName, False)

            'Verification of sequences normal, then condition are based on 
            'the type passed by the condition itself
            Select Case vobjFilterCriterium.TestType
                Case "="
                    If vobjFilterCriterium.ValueType Is GetType(String) Then
                        ' VB string comparison treats Nothing as an empty string, so a property
                        ' holding Nothing matches ''.
                        If CStr(vobjProp.GetValue(vobjCurrentPropertyValue)) <> vobjFilterCriterium.PropertyValue Then vblnMatch = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Int32) Then
                        ' CInt rounds halves to the even number. A property value of 2.5 therefore
                        ' equals 2, and 3.5 equals 4.
                        If CInt(vobjProp.GetValue(vobjCurrentPropertyValue)) <> Int32.Parse(vobjFilterCriterium.PropertyValue) Then vblnMatch = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Double) Then
                        If CDbl(vobjProp.GetValue(vobjCurrentPropertyValue)) <> Double.Parse(vobjFilterCriterium.PropertyValue) Then vblnMatch = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(DateTime) Then
                        'Conversione e verifica data
                        Dim vdtDate As DateTime = CDate(vobjProp.GetValue(vobjCurrentPropertyValue))
                        ' Dates are compared to the tick, while the filter only carries whole
                        ' seconds. A property time half a second past the filter time is therefore
                        ' not equal to it. The invariant culture reads the value month first.
                        If Not vdtDate.CompareTo(DateTime.Parse(vobjFilterCriterium.PropertyValue, MyCultureInfo)) = 0 Then vblnMatch = False
                    End If
                Case "<>"
                    If vobjFilterCriterium.ValueType Is GetType(String) Then
                        If CStr(vobjProp.GetValue(vobjCurrentPropertyValue)) = vobjFilterCriterium.PropertyValue Then vblnMatch = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Int32) Then
                        If CInt(vobjProp.GetValue(vobjCurrentPropertyValue)) = Int32.Parse(vobjFilterCriterium.PropertyValue) Then vblnMatch = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Double) Then
                        If CDbl(vobjProp.GetValue(vobjCurrentPropertyValue)) = Double.Parse(vobjFilterCriterium.PropertyValue) Then vblnMatch = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(DateTime) Then
                        'Conversione e verifica data
                        Dim vdtDate As DateTime = CDate(vobjProp.GetValue(vobjCurrentPropertyValue))
                        If vdtDate.CompareTo(DateTime.Parse(vobjFilterCriterium.PropertyValue, MyCultureInfo)) = 0 Then vblnMatch = False
                    End If
                Case ">"
                    If vobjFilterCriterium.ValueType Is GetType(String) Then
                        ' String.CompareTo is culture-sensitive in the current culture, not
                        ' ordinal, so ordering follows the culture's collation rather than
                        ' character codes.
                        If CStr(vobjProp.GetValue(vobjCurrentPropertyValue)).CompareTo(vobjFilterCriterium.PropertyValue) <= 0 Then vblnMatch = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Int32) Then
                        If CInt(vobjProp.GetValue(vobjCurrentPropertyValue)) <= Int32.Parse(vobjFilterCriterium.PropertyValue) Then vblnMatch = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Double) Then
                        If CDbl(vobjProp.GetValue(vobjCurrentPropertyValue)) <= Double.Parse(vobjFilterCriterium.PropertyValue) Then vblnMatch = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(DateTime) Then
                        'Conversione e verifica data
                        Dim vdtDate As DateTime = CDate(vobjProp.GetValue(vobjCurrentPropertyValue))
                        If vdtDate.CompareTo(DateTime.Parse(vobjFilterCriterium.PropertyValue, MyCultureInfo)) <= 0 Then vblnMatch = False
                    End If
                Case "<"
                    If vobjFilterCriterium.ValueType Is GetType(String) Then
                        If CStr(vobjProp.GetValue(vobjCurrentPropertyValue)).CompareTo(vobjFilterCriterium.PropertyValue) >= 0 Then vblnMatch = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Int32) Then
                        If CInt(vobjProp.GetValue(vobjCurrentPropertyValue)) >= Int32.Parse(vobjFilterCriterium.PropertyValue) Then vblnMatch = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Double) Then
                        If CDbl(vobjProp.GetValue(vobjCurrentPropertyValue)) >= Double.Parse(vobjFilterCriterium.PropertyValue) Then vblnMatch = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(DateTime) Then
                        'Conversione e verifica data
                        Dim vdtDate As DateTime = CDate(vobjProp.GetValue(vobjCurrentPropertyValue))
                        If vdtDate.CompareTo(DateTime.Parse(vobjFilterCriterium.PropertyValue, MyCultureInfo)) >= 0 Then vblnMatch = False
                    End If
                Case ">="
                    If vobjFilterCriterium.ValueType Is GetType(String) Then
                        If CStr(vobjProp.GetValue(vobjCurrentPropertyValue)).CompareTo(vobjFilterCriterium.PropertyValue) < 0 Then vblnMatch = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Int32) Then
                        If CInt(vobjProp.GetValue(vobjCurrentPropertyValue)) < Int32.Parse(vobjFilterCriterium.PropertyValue) Then vblnMatch = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Double) Then
                        If CDbl(vobjProp.GetValue(vobjCurrentPropertyValue)) < Double.Parse(vobjFilterCriterium.PropertyValue) Then vblnMatch = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(DateTime) Then
                        'Conversione e verifica data
                        Dim vdtDate As DateTime = CDate(vobjProp.GetValue(vobjCurrentPropertyValue))
                        If vdtDate.CompareTo(DateTime.Parse(vobjFilterCriterium.PropertyValue, MyCultureInfo)) < 0 Then vblnMatch = False
                    End If
                Case "<="
                    If vobjFilterCriterium.ValueType Is GetType(String) Then
                        If CStr(vobjProp.GetValue(vobjCurrentPropertyValue)).CompareTo(vobjFilterCriterium.PropertyValue) > 0 Then vblnMatch = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Int32) Then
                        If CInt(vobjProp.GetValue(vobjCurrentPropertyValue)) > Int32.Parse(vobjFilterCriterium.PropertyValue) Then vblnMatch = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(Double) Then
                        If CDbl(vobjProp.GetValue(vobjCurrentPropertyValue)) > Double.Parse(vobjFilterCriterium.PropertyValue) Then vblnMatch = False
                    ElseIf vobjFilterCriterium.ValueType Is GetType(DateTime) Then
                        'Conversione e verifica data
                        Dim vdtDate As DateTime = CDate(vobjProp.GetValue(vobjCurrentPropertyValue))
                        If vdtDate.CompareTo(DateTime.Parse(vobjFilterCriterium.PropertyValue, MyCultureInfo)) > 0 Then vblnMatch = False
                    End If
                Case "LIKE"
                    Dim vintCurrentCount As Integer = 0
                    Dim vstrResult As String = String.Empty

                    'Get the proper regular expression for the SQL LIKE clause
                    If vobjFilterCriterium.ValueType Is GetType(String) Then

                        ' The pattern is rebuilt for every item. Each chunk is followed by the
                        ' regex for the operator recorded after it: % becomes any run of
                        ' characters including none, ? becomes exactly one character, + becomes
                        ' one or more, and " " adds nothing. The ^ and $ anchors make the pattern
                        ' match the whole value.
                        For Each vstrRESqlChunk As String In vobjFilterCriterium.LikeChunks
                            Select Case vobjFilterCriterium.LikeOperators(vintCurrentCount)
                                Case "%"
                                    vstrResult &= vstrRESqlChunk & ".*"
                                Case "?"
                                    vstrResult &= vstrRESqlChunk & ".{1}"
                                Case "+"
                                    vstrResult &= vstrRESqlChunk & ".+"
                                Case " "
                                    vstrResult &= vstrRESqlChunk
                            End Select
                            vintCurrentCount += 1
                        Next
                    End If
                    vstrResult = "^" & vstrResult & "$"

                    'Perform the check
                    vblnMatch = System.Text.RegularExpressions.Regex.Match(CStr(vobjProp.GetValue(vobjCurrentPropertyValue)), vstrResult).Success
            End Select

            ' vblnMatch starts True. A TestType or ValueType that no branch recognises therefore
            ' lets every item through.
            If vblnMatch Then    'Filtering passed!
                vlstFilteredElements.Add(vobjCurrentItem)
            End If
        Next

        Return vlstFilteredElements
    End Function

    ''' <summary>
    ''' Keeps the order of the first list. Contains uses the default equality of T, so a type that
    ''' overrides Equals matches equal copies too. Duplicates in the first list are kept.
    ''' </summary>
    Private Function Intersection(ByVal vlstFirstList As List(Of T), ByVal vlstSecondList As List(Of T)) As List(Of T)
        Dim vlstInsiemeAnd As New List(Of T)

        vlstInsiemeAnd.Clear()
        For Each vitmCurrentItem As T In vlstFirstList
            If vlstSecondList.Contains(vitmCurrentItem) Then
                'Non c'è alcun controllo di doppioni
                vlstInsiemeAnd.Add(vitmCurrentItem)
            End If
        Next

        Return vlstInsiemeAnd
    End Function

    ''' <summary>
    ''' The first list is changed in place and returned. Operands here are always lists newly built
    ''' by ExecuteFilterOperation or by an earlier step, so no stored list is altered. Elements
    ''' found only in the second list go at the end. With unfiltered [A, B, C], a left side matching
    ''' C and a right side matching A give [C, A], so after an OR the visible order can differ from
    ''' the unfiltered order.
    ''' </summary>
    Private Function Union(ByVal vlstFirstList As List(Of T), ByVal vlstSecondList As List(Of T)) As List(Of T)
        For Each vitmCurrentItem As T In vlstSecondList
            If Not vlstFirstList.Contains(vitmCurrentItem) Then vlstFirstList.Add(vitmCurrentItem)
        Next

        Return vlstFirstList
    End Function
#End Region

#Region "funzioni pubbliche"
    ''' <summary>
    ''' The property is looked up on the first visible item's type, with case-sensitive names. The
    ''' function returns Nothing when the list is empty or nothing matches.
    ''' </summary>
    Public Function GetItem(ByVal vstrPropertyName As String, ByVal objValue As Object) As T

        GetItem = Nothing

        If Items.Count > 0 Then
            ' Get property.
            Dim prop As PropertyDescriptor = TypeDescriptor.GetProperties(Items(0).GetType()).Find(vstrPropertyName, False)

            ' Find item.
            Dim intIndex As Integer = Me.FindCore(prop, objValue)
            If intIndex >= 0 Then GetItem = Items.Item(intIndex)
        End If
    End Function

    ''' <summary>
    ''' Returns the index in the visible list, or -1 when the list is empty or nothing matches.
    ''' </summary>
    Public Function GetIndex(ByVal vstrPropertyName As String, ByVal objValue As Object) As Integer

        GetIndex = -1

        If Items.Count > 0 Then
            ' Get property.
            Dim prop As PropertyDescriptor = TypeDescriptor.GetProperties(Items(0).GetType()).Find(vstrPropertyName, False)

            ' Find item.
            GetIndex = Me.FindCore(prop, objValue)
        End If
    End Function


    ''' <summary>
    ''' The copy holds only the visible items, in their current order, as the same references. It
    ''' has no sort, filter or SaveRemovedItems.
    ''' </summary>
    Public Function GetCopy() As EcBindingList(Of T)
        Dim objBindingList As New EcBindingList(Of T)
        For Each objItem As T In Me
            objBindingList.Add(objItem)
        Next
        Return objBindingList
    End Function

    Public Sub MoveAt(ByVal vintOldIndex As Integer, ByVal vintNewIndex As Integer)
        ' Moves are allowed only while no sort is active.
        If vintNewIndex = vintOldIndex Or Not (menuListStatus = creationStatus.Filtered Or menuListStatus = creationStatus.None Or menuListStatus = creationStatus.ShutUpAndWork) Then
            Exit Sub
        End If

        Dim intIncrement As Integer = CInt(IIf(vintNewIndex > vintOldIndex, 1, -1))
        Dim objTempObj As T = Me.Item(vintOldIndex)


        ' The items in between shift one step toward the old index. In [A, B, C, D], moving index
        ' 1 to 3 gives [A, C, D, B]. Each assignment goes through the indexer, so ListChanged
        ' reports ItemChanged for each position, while Moved is raised once at the end.
        For n As Integer = vintOldIndex To vintNewIndex - intIncrement Step intIncrement
            Me.Item(n) = Me.Item(n + intIncrement)
        Next

        Me.Item(vintNewIndex) = objTempObj

        Dim objArg As New ListChangedEventArgs(ListChangedType.ItemMoved, vintNewIndex, vintOldIndex)

        RaiseEvent Moved(Me, objArg)
    End Sub

    ''' <summary>
    ''' Utilizzata per operare sulla lista visualizzata nella BindingList
    ''' </summary>
    Public ReadOnly Property List() As List(Of T)
        Get
            ' This is the live visible list. Changes made through it bypass events and the
            ' parallel lists.
            Return CType(Items, List(Of T))
        End Get
    End Property

    ''' <summary>
    ''' Property che dice se la BindingList è ordinata col tipo di sort avanzato ( 2 o più proprietà) oppure no
    ''' </summary>
    Public ReadOnly Property AdvancedSorting() As Boolean
        Get
            Return mblnAdvancedSorting
        End Get
    End Property

    ''' <summary>
    ''' Utilizzata per ottenere gli elementi non filtrati della lista
    ''' </summary>
    Public ReadOnly Property OriginalList() As List(Of T)
        Get
            ' While nothing is sorted or filtered the full list is the live list. Otherwise
            ' mlstPlainCollection holds every item, including those hidden by a filter.
            If menuListStatus = creationStatus.None Then Return List
            Return mlstPlainCollection
        End Get
    End Property

    ''' <summary>
    ''' Salva gli oggetti che sono stati eliminati ad es. con Clear senza il chiamato sappia che tipo di 
    ''' oggetti sono e quali siano. Ad esempio se decidi di salvare gli oggetti eliminati in una tbl1 ma 
    ''' sei in una grid di tbl2 e tbl3 non occorre che ti passi attraverso le proprietà degli oggetti eliminati
    ''' per capire che tipo siano.
    ''' </summary>
    Public ReadOnly Property RemovedItems() As List(Of T)
        Get
            ' The live list is returned, so clearing it discards the record of deletions.
            Return mlstRemovedItems
        End Get
    End Property

    ''' <summary>
    ''' Determina se salvare o meno gli oggetti eliminati dalla lista
    ''' </summary>
    Public Property SaveRemovedItems() As Boolean
        Set(ByVal value As Boolean)
            mblnSaveRemovedItems = value
        End Set
        Get
            Return mblnSaveRemovedItems
        End Get
    End Property

    ''' <summary>
    ''' Ordina la lista in modo avanzato utilizzando più definizioni di ordinamento
    ''' </summary>
    ''' <param name="sorts">Elenco degli ordinamenti da applicare alla lista</param>
    Public Sub ApplySort(ByVal sorts As ListSortDescriptionCollection) Implements System.ComponentModel.IBindingListView.ApplySort
        ' Nothing is ignored. The collection is kept so later inserts, filters and filter removals
        ' can sort again with it.
        If sorts Is Nothing Then Exit Sub

        Dim comparer As SortComparer(Of T) = New SortComparer(Of T)(sorts)

        'Gestione classica di ordinamento secondo una proprietà e con una direzione
        'Salvo lo stato creazione altrimenti innesco di eventi indesiderati
        Dim objCommitState As currentStatus = menuCurrentOperation
        menuCurrentOperation = currentStatus.AdvancedSorting

        mlstSortDesc = sorts
        mblnAdvancedSorting = True
        ApplySortInternal(comparer)

        'Ripristino dello stato originale
        menuCurrentOperation = objCommitState
    End Sub

    ''' <summary>
    ''' Filtra gli elementi della collection in base ad una stringa che definisce delle condizioni
    ''' da applicare alla collection stessa.
    ''' </summary>
    ''' <param name="vstrFilter">Filtro sulle proprietà in stile SQL 
    ''' </param>
    ''' <remarks>
    ''' - Nome della proprietà e identificatore racchiuso tra sigle "" (anche concatenato)
    ''' - gli operatori =, &lt;, &lt;=, &gt;, &gt;=, &lt;&gt; sotto effetto dei comuni linguaggi
    ''' - concatenazione delle proprietà attraverso operatori AND,&amp; OR,|
    ''' - uso delle parentesi tonde
    ''' - uso del segno spazio per la fine di una proprietà concatenata
    ''' </remarks>
    Public Overloads Property Filter() As String Implements System.ComponentModel.IBindingListView.Filter
        Set(ByVal value As String)
            'Non è stata neanche richiesto un filtro quindi basta rimuovere quello presente
            If value = "" Then
                ' An empty filter removes the current one. The empty value is still stored at the
                ' end.
                RemoveFilter()
            Else

                'Salvo lo stato operazione
                Dim objListState As creationStatus = menuListStatus

                'Salvo lo stato di operazione
                Dim objNewAfterState As creationStatus = menuListStatus
                Dim vintIndex As Integer = 0
                Dim objListCarryState As currentStatus = menuCurrentOperation
                menuCurrentOperation = currentStatus.Filtering

                'Evito che gli eventi vengano innescati inutilmente
                menuListStatus = creationStatus.ShutUpAndWork

                ' When this runs from inside another operation, the state is already
                ' ShutUpAndWork. No case then matches, and only the visible list is rebuilt from
                ' the unfiltered set. A Filtered or sorted-then-filtered list keeps its unfiltered
                ' set, so a new filter replaces the old one instead of narrowing it.
                Select Case objNewAfterState
                    Case creationStatus.FilteredThenAdvanceSorted
                        'nuovo filtro ma gli elementi originali sono stati ordinati in 
                        'modo avanzato e ho perso l'ordinamento conseguenza dell'antico
                        'filtro, quindi mi ricostituisco anche le due liste parallele.

                        'Reinserisco l'ordine originale delle cose senza filtri
                        mlstCollectionNotSorted.Clear()
                        ' A new filter must apply to every item. The full list is rebuilt from
                        ' mlstPlainCollection and sorted, and that becomes the unfiltered set. The
                        ' state turns from filtered-then-sorted into sorted-then-filtered.
                        If mlstPlainCollection.Count > 0 Then
                            'Inserisco nella lista parallela
                            mlstCollectionNotSorted.AddRange(mlstPlainCollection)
                            vintIndex = 0

                            'Cancello tutta la lista
                            Clear()

                            'Siccome la Clear ha fatto il suo porco lavoro oltre che
                            'a togliere tutti gli elementi ha cancellato pure quella lista non
                            'filtrata che fino ad ora ha avuto seri problemi di inserimenti

                            'Reinserisco la lista senza filtro applicato altresì detta "Non Filtrata"
                            For Each vitmCurrentItem As T In mlstPlainCollection
                                InsertItem(vintIndex, vitmCurrentItem)
                                vintIndex += 1
                            Next
                        End If

                        'Adesso devo reordinare i nuovi oggetti filtrati in modo corretto 
                        'e tornare me stesso
                        ApplySort(mlstSortDesc)

                        'Aggiorno anche la lista non filtrata
                        mlstCollectionNotFiltered.Clear()
                        If Count > 0 Then mlstCollectionNotFiltered.AddRange(Me)

                        'Cambio quindi lo stato della lista
                        objNewAfterState = creationStatus.AdvanceSortedThenFiltered

                    Case creationStatus.FilteredThenPlainSorted
                        'nuovo filtro ma gli elementi originali sono stati ordinati in 
                        'modo semplice e ho perso l'ordinamento conseguenza dell'antico
                        'filtro, quindi mi ricostituisco anche le due liste parallele.

                        'Reinserisco l'ordine originale delle cose senza filtri
                        mlstCollectionNotSorted.Clear()
                        If mlstPlainCollection.Count > 0 Then
                            'Inserisco nella lista parallela
                            mlstCollectionNotSorted.AddRange(mlstPlainCollection)
                            vintIndex = 0

                            'Cancello tutta la lista
                            Clear()

                            'Siccome la Clear ha fatto il suo porco lavoro oltre che
                            'a togliere tutti gli elementi ha cancellato pure quella lista non
                            'filtrata che fino ad ora ha avuto seri problemi di inserimenti

                            'Reinserisco la lista senza filtro applicato altresì detta "Non Filtrata"
                            For Each vitmCurrentItem As T In mlstPlainCollection
                                InsertItem(vintIndex, vitmCurrentItem)
                                vintIndex += 1
                            Next
                        End If

                        'Adesso devo reordinare i nuovi oggetti filtrati in modo corretto 
                        'e tornare me stesso
                        ApplySortCore(mSortProperty, mSortDirection)

                        'Aggiorno anche la lista non filtrata
                        mlstCollectionNotFiltered.Clear()
                        If Count > 0 Then mlstCollectionNotFiltered.AddRange(Me)

                        'Cambio quindi lo stato della lista
                        objNewAfterState = creationStatus.PlainSortedThenFiltered

                    Case creationStatus.PlainSorted
                        'Nuovo filtro applicato ad una lista solo ordinata in modo semplice
                        'quindi occorre solamente gestire le liste parallele e lo stato
                        mlstCollectionNotFiltered.Clear()
                        If Count > 0 Then mlstCollectionNotFiltered.AddRange(Me)

                        'Cambio quindi lo stato della lista
                        objNewAfterState = creationStatus.PlainSortedThenFiltered

                    Case creationStatus.AdvanceSorted
                        'Nuovo filtro applicato ad una lista solo ordinata in modo avanzato
                        'quindi occorre solamente gestire le liste parallele e lo stato
                        mlstCollectionNotFiltered.Clear()
                        If Count > 0 Then mlstCollectionNotFiltered.AddRange(Me)

                        'Cambio quindi lo stato della lista
                        objNewAfterState = creationStatus.AdvanceSortedThenFiltered

                    ' First filter: the current order is kept as both the unfiltered set and the
                    ' full list.
                    Case creationStatus.None
                        'Lista originariamente non modificata ma solo in append e mai modificata,
                        'quindi ampiamente filtrabile. È l'unico stato di lista in cui non si
                        'perde l'ordinamento della lista.
                        mlstCollectionNotFiltered.Clear()
                        mlstPlainCollection.Clear()
                        If Count > 0 Then
                            mlstCollectionNotFiltered.AddRange(Me)
                            mlstPlainCollection.AddRange(Me)
                        End If

                        'Cambio quindi lo stato della lista
                        objNewAfterState = creationStatus.Filtered

                    Case creationStatus.PlainSortedThenFiltered
                        'Nuovo filtro applicato ad una lista già ordinata in modo semplice e filtrata:
                        'le liste parallele e lo stato restano invariati
                End Select

                Try
                'Cancello la lista che tanto c'è già la mia, quella originale
                Clear()


                'cerco di fare un filtro in senso classico e cioè tutte le operazioni che mi
                'sono arrivate me le ordino mettendole in un modo specifico e filtrandole tutte
                'in ordine di arrivo
                If mlstCollectionNotFiltered.Count > 0 Then

                    'Parse della stringa filtro
                    mhtbExpressions = ParseExpressionsString(value)
                    ' Parsing happens only when the unfiltered set has items, so on an empty list
                    ' a malformed filter is stored without any error.
                    Dim vlstFilteredList As List(Of T) = ParseOperationsString(mhtbExpressions)
                    If vlstFilteredList.Count > 0 Then
                        For vintIndex = 0 To vlstFilteredList.Count - 1
                            InsertItem(vintIndex, vlstFilteredList.Item(vintIndex))
                        Next
                    End If
                End If
                ' A filter that fails puts the previous one back, with its state and view, before the
                ' error reaches the caller. If setting the previous text fails too, it skips this Catch.
                Catch When mstrFilter <> value
                menuListStatus = objNewAfterState
                menuCurrentOperation = objListCarryState
                Filter = mstrFilter
                Throw
                End Try

                'Ripristino dello stato filtrato della lista
                menuListStatus = objNewAfterState
                ' Matching items were inserted in unfiltered order while the operation was
                ' Filtering, so they went in without routing or events.
                menuCurrentOperation = objListCarryState
            End If

            'Salvo il filtro
            mstrFilter = value
        End Set
        Get
            Return mstrFilter
        End Get
    End Property


    ''' <summary>
    ''' Rimuove gli indici dal controllo dell'esclusione di elementi delle liste derivate
    ''' </summary>
    Public Sub RemoveFilter() Implements System.ComponentModel.IBindingListView.RemoveFilter
        'Salvo lo stato attuale
        Dim objAfterList As creationStatus = menuListStatus
        Dim objListState As creationStatus = menuListStatus
        Dim objListCarryState As currentStatus = menuCurrentOperation
        menuCurrentOperation = currentStatus.RemovingFilter

        'Evito che gli eventi vengano innescati inutilmente
        menuListStatus = creationStatus.ShutUpAndWork

        ' The visible list is rebuilt from the unfiltered set.
        Select Case objListState
            ' The unfiltered set was taken before sorting, so it is sorted again after loading.
            Case creationStatus.FilteredThenAdvanceSorted
                'Pulizia della lista originaria
                Clear()

                'Reinserisco l'ordine originale delle cose senza filtri
                For Each vitmCurrentItem As T In mlstCollectionNotFiltered
                    MyBase.Add(vitmCurrentItem)
                Next

                'Adesso devo eliminare il filtro e reordinare gli oggetti in modo corretto e tornare me stesso
                mlstCollectionNotSorted.Clear()
                mlstCollectionNotSorted.AddRange(Me)
                ApplySort(mlstSortDesc)

                'Cambio quindi lo stato della lista
                objAfterList = creationStatus.AdvanceSorted

            Case creationStatus.FilteredThenPlainSorted
                'Pulizia della lista originaria
                Clear()

                'Reinserisco l'ordine originale delle cose senza filtri
                For Each vitmCurrentItem As T In mlstCollectionNotFiltered
                    MyBase.Add(vitmCurrentItem)
                Next

                'Adesso devo eliminare il filtro e riordinare gli oggetti
                mlstCollectionNotSorted.Clear()
                mlstCollectionNotSorted.AddRange(Me)
                ApplySortCore(mSortProperty, mSortDirection)

                'Cambio quindi lo stato della lista
                objAfterList = creationStatus.PlainSorted

            ' For sorted-then-filtered lists, the unfiltered set was taken after sorting, so
            ' loading it back already restores the sorted order.
            Case creationStatus.PlainSortedThenFiltered
                'Pulizia della lista originaria
                Clear()

                'Siccome era solo filtrata significa che era ordinata in modo classico ma come sta non cambia
                For Each vitmCurrentItem As T In mlstCollectionNotFiltered
                    MyBase.Add(vitmCurrentItem)
                Next

                'Cambio quindi lo stato della lista
                objAfterList = creationStatus.PlainSorted

            Case creationStatus.AdvanceSortedThenFiltered
                'Pulizia della lista originaria
                Clear()

                'Reinserisco l'ordine originale delle cose senza filtri
                For Each vitmCurrentItem As T In mlstCollectionNotFiltered
                    MyBase.Add(vitmCurrentItem)
                Next

                'Cambio quindi lo stato della lista
                objAfterList = creationStatus.AdvanceSorted

            ' Removing the only filter leaves a list with no state.
            Case creationStatus.Filtered
                'Pulizia della lista originaria
                Clear()

                'Solo filtrata quindi stessi oggetti filtrati
                For Each vitmCurrentItem As T In mlstCollectionNotFiltered
                    MyBase.Add(vitmCurrentItem)
                Next

                'Cambio quindi lo stato della lista
                objAfterList = creationStatus.None

            Case creationStatus.None
                'Nessun filtro presente: ripristina comunque lo stato corrente
                objAfterList = creationStatus.None

            ' Reached through an empty filter set during internal operations. The items are
            ' loaded, and the state stays ShutUpAndWork for the caller to restore.
            Case creationStatus.ShutUpAndWork
                'Stato non previsto: ripristino comunque gli elementi non filtrati
                Clear()

                'Solo filtrata quindi stessi oggetti filtrati
                For Each vitmCurrentItem As T In mlstCollectionNotFiltered
                    MyBase.Add(vitmCurrentItem)
                Next
        End Select

        'Ripristino dello stato della lista
        menuListStatus = objAfterList
        menuCurrentOperation = objListCarryState
        mstrFilter = ""
    End Sub


    ''' <summary>
    ''' The descriptions passed to ApplySort are kept in mlstSortDesc and not returned here.
    ''' </summary>
    Public ReadOnly Property SortDescriptions() As ListSortDescriptionCollection Implements System.ComponentModel.IBindingListView.SortDescriptions
        Get
            Return Nothing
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

#End Region


End Class
