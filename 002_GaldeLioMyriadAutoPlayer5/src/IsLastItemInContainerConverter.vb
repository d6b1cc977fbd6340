' Given an item container, reports whether it holds the last item of the ItemsControl that
' generated it.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

''' <summary>
''' Check whether the ItemsControl item is last-in-container
''' </summary>
Public Class IsLastItemInContainerConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim obj = CType(value, DependencyObject)
        Dim itemsControl As ItemsControl = ItemsControl.ItemsControlFromItemContainer(obj)
        ' A container with no owning ItemsControl is never reported as last.
        If itemsControl Is Nothing Then
            Return False
        End If
        ' The container's generated index is compared with the item count; with 5 items, only the
        ' container at index 4 returns True.
        Return itemsControl.ItemContainerGenerator.IndexFromContainer(obj) = (itemsControl.Items.Count - 1)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
