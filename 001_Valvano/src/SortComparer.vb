' Orders items of type T by property values read through a PropertyDescriptor, for use as an
' IComparer(Of T). The first constructor sorts on one property and direction. The second sorts on
' several keys from a ListSortDescriptionCollection, and the flag each constructor sets decides
' which path Compare takes. Both paths end in CompareValues, which negates its result for
' descending order.
Imports System.ComponentModel

Friend Class SortComparer(Of T)
    Implements IComparer(Of T)

    Private m_PropDesc As PropertyDescriptor = Nothing
    Private m_Direction As ListSortDirection = ListSortDirection.Ascending
    Private mlstSortingCollection As ListSortDescriptionCollection = Nothing
    Private mblnAdvancedSorting As Boolean = False


    Public Sub New(ByVal propDesc As PropertyDescriptor, ByVal direction As ListSortDirection)
        m_PropDesc = propDesc
        m_Direction = direction
        mblnAdvancedSorting = False
    End Sub

    Public Sub New(ByVal sortCollection As ListSortDescriptionCollection)
        mlstSortingCollection = sortCollection
        mblnAdvancedSorting = True
    End Sub


    Private Function Compare(ByVal x As T, ByVal y As T) As Integer Implements System.Collections.Generic.IComparer(Of T).Compare
        Select Case mblnAdvancedSorting
            Case True
                Return AdvancedCompare(x, y)
            Case False
                Return CompareValues(m_PropDesc.GetValue(x), m_PropDesc.GetValue(y), m_Direction)
        End Select

    End Function

    Private Function CompareValues(ByVal xValue As Object, ByVal yValue As Object, ByVal direction As ListSortDirection) As Integer
        Dim retValue As Integer = 0

        ' x is tried first. If only y is IComparable, the comparison is made from y's side and its
        ' sign is flipped, so the result is still as seen from x.
        If TypeOf xValue Is IComparable Then      ' uses IComparable.CompareTo()
            retValue = CType(xValue, IComparable).CompareTo(yValue)
        ElseIf TypeOf yValue Is IComparable Then  ' uses IComparable.CompareTo()
            retValue = -CType(yValue, IComparable).CompareTo(xValue)
        Else                                      ' uses Equals() and ToString()
            ' When neither value is comparable, Nothing counts as an empty string, equal values
            ' give 0, and otherwise the ToString texts decide.
            If xValue Is Nothing Then xValue = String.Empty
            If yValue Is Nothing Then yValue = String.Empty

            If Not xValue.Equals(yValue) Then
                retValue = xValue.ToString().CompareTo(yValue.ToString())
            End If
        End If

        If direction = ListSortDirection.Ascending Then
            Return retValue
        Else
            Return retValue * -1
        End If
    End Function


    Private Function AdvancedCompare(ByVal xValue As Object, ByVal yValue As Object) As Integer
        Dim retValue As Integer = 0
        ' Keys are tried in collection order and the first non-zero result wins. With Name
        ' ascending then Age descending, two rows with equal names are ordered with the larger Age
        ' first. An empty collection makes every pair equal.
        For Ind As Integer = 0 To mlstSortingCollection.Count - 1
            Dim ListSortDescription As ListSortDescription = mlstSortingCollection.Item(Ind)
            Dim x As Object = ListSortDescription.PropertyDescriptor.GetValue(xValue)
            Dim y As Object = ListSortDescription.PropertyDescriptor.GetValue(yValue)
            retValue = CompareValues(x, y, ListSortDescription.SortDirection)
            If Not retValue = 0 Then Exit For
        Next
        Return retValue
    End Function

End Class
