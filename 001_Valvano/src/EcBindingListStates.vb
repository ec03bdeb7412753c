''' <summary>
''' States of EcList and EcBindingList: the filter parser's states, the operation in progress and
''' how the visible list was shaped.
''' </summary>
Friend Enum parsingFilterState
    pfsReadingPropertyName
    pfsEqualChar
    pfsMinorChar
    pfsMajorChar
    pfsReadingStringValue
    pfsReadingNumericValue
    pfsCheckDoubleApice
    pfsError
    pfsIdle
    pfsDotChar
    pfsReadingMonth
    pfsReadingDay
    pfsReadingYear
    pfsReadingMinutes
    pfsReadingSeconds
    pfsReadingHour
    pfsEscape
    pfsL
    pfsI
    pfsK
    pfsE
    pfsReadingOperator
    pfsReadingSubproperty
    pfsMinusChar
End Enum

''' <summary>
''' The operation in progress. ClearItems and InsertItem do their bookkeeping only when this is
''' Idle. Each public operation saves the value, sets its own, and restores the saved value when
''' done.
''' </summary>
Friend Enum currentStatus
    Filtering
    Idle
    RemovingFilter
    RemovingSort
    AdvancedSorting
    PlainSorting
    Inserting
End Enum

''' <summary>
''' Records which operations shaped the visible list and in which order.
''' AdvanceSortedThenFiltered means sorted first, then filtered; FilteredThenPlainSorted is the
''' reverse. The order decides what each shadow list holds, and so how a sort or a filter is
''' undone. ShutUpAndWork is set while an internal operation rebuilds the list, so nested calls
''' to Filter, ApplySort, RemoveFilter and InsertItem skip their own transitions.
''' </summary>
Friend Enum creationStatus
    'Stati possibili della lista
    AdvanceSorted
    AdvanceSortedThenFiltered
    Filtered
    FilteredThenAdvanceSorted
    FilteredThenPlainSorted
    None
    PlainSorted
    PlainSortedThenFiltered
    ShutUpAndWork
End Enum

Partial Public Class EcBindingList(Of T)

    ''' <summary>
    ''' Hashtable key under which ParseExpressionsString stores the postfix string. It cannot
    ''' collide with the expression keys, which are "1", "2" and so on.
    ''' </summary>
    Private Const STRINGA_OPERAZIONI As String = "operazioni"
End Class
