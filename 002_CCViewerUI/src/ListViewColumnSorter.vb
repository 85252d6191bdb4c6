''' <summary>
''' Sorts the items of a ListView by the text of one column, in the given order.
''' </summary>
Public Class ListViewColumnSorter
    Implements IComparer

    Public Property SortColumn As Integer = 0
    Public Property Order As SortOrder = SortOrder.None

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        If Order = SortOrder.None Then Return 0
        Dim Result As Integer = String.Compare(CType(x, ListViewItem).SubItems(SortColumn).Text,
                                               CType(y, ListViewItem).SubItems(SortColumn).Text,
                                               StringComparison.CurrentCultureIgnoreCase)
        If Order = SortOrder.Descending Then Result = -Result
        Return Result
    End Function

End Class
