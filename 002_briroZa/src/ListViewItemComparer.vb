''' <summary>
''' ListViewアイテムを比較し、ソートの順序を決定する
''' IComparerインターフェイスを実装する。
''' </summary>
Class ListViewItemComparer
    Implements System.Collections.IComparer
    ''' <summary>
    ''' Zero-based index of the sub-item whose text is compared. Index 0 is the item's own text.
    ''' </summary>
    Private col As Integer

    Public Sub New()
        col = 0
    End Sub

    Public Sub New(ByVal column As Integer)
        col = column
    End Sub

    ''' <summary>
    ''' Uses culture-sensitive String.Compare on the column text. Rows with fewer sub-items than col
    ''' make SubItems throw.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
      Implements System.Collections.IComparer.Compare
        '文字列として比較する
        Return [String].Compare(DirectCast(x, ListViewItem).SubItems(col).Text, DirectCast(y, ListViewItem).SubItems(col).Text)
    End Function
End Class
