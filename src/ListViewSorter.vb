Namespace IconExtract
''' <summary>
''' Orders ListViewItems by the text of one column, for ListView.ListViewItemSorter.
''' </summary>
Public Class ListViewSorter
    Implements System.Collections.IComparer

    Public Enum EnumSortOrder
        Ascending
        Descending
    End Enum

    Private ReadOnly _Column As Integer
    Private ReadOnly _Order As EnumSortOrder

    Public Sub New(column As Integer, order As EnumSortOrder)
        _Column = column
        _Order = order
    End Sub

    ''' <summary>
    ''' Compares the two items' texts in the column; Descending reverses the result.
    ''' </summary>
    Public Function Compare(x As Object, y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim result As Integer = String.Compare(CType(x, ListViewItem).SubItems(_Column).Text, CType(y, ListViewItem).SubItems(_Column).Text)
        If _Order = EnumSortOrder.Descending Then result = -result
        Return result
    End Function

End Class
End Namespace
