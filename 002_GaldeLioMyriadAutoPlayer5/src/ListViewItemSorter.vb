''' <summary>
''' Sorts ListView rows by the text of one column. Descending order swaps the operands.
''' </summary>
Public Class ListViewItemSorter
    Implements IComparer

    ' Specifies the column to be sorted
    Private mColumnIndex As Integer


    Private mIsAscending As Boolean

    Public Sub New(columnIndex As Integer, ascending As Boolean)
        ' Initialize the column to be sorted.
        Me.mColumnIndex = columnIndex


        Me.mIsAscending = ascending
    End Sub

    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare

        Dim tempItemX As ListViewItem
        Dim tempItemY As ListViewItem

        ' Cast the objects to be compared to ListViewItem objects.
        tempItemX = CType(x, ListViewItem)
        ' Every item needs a subitem at the column index, or SubItems throws.
        tempItemY = CType(y, ListViewItem)


        If mIsAscending Then
            ' Compare the two items.
            Return [String].Compare(tempItemX.SubItems(mColumnIndex).Text, tempItemY.SubItems(mColumnIndex).Text)
        Else
            ' Compare the two items.
            Return [String].Compare(tempItemY.SubItems(mColumnIndex).Text, tempItemX.SubItems(mColumnIndex).Text)
        End If

    End Function

End Class
