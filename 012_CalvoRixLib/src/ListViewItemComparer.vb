''' <summary>
''' Sorts list view items by the text of one column, ascending or descending.
''' </summary>
Public Class ListViewItemComparer
    Implements IComparer

    Private mColumn As Integer
    Private mOrder As SortOrder

    Public Sub New(ByVal Column As Integer, ByVal Order As SortOrder)
        mColumn = Column
        mOrder = Order
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim r As Integer = String.Compare(ColumnText(x), ColumnText(y))
        If mOrder = SortOrder.Descending Then r = -r
        Return r
    End Function

    ''' <summary>An item with fewer columns sorts as empty text.</summary>
    Private Function ColumnText(ByVal o As Object) As String
        Dim item As ListViewItem = CType(o, ListViewItem)
        If mColumn < item.SubItems.Count Then Return item.SubItems(mColumn).Text
        Return ""
    End Function
End Class
