' Shows a ListView row's position as text. It is meant for a row-number column bound to the
' ListViewItem container itself, and the parameter sets the number of the first row.
Imports System
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Controls

Public Class ListViewIndexConverter
    Implements System.Windows.Data.IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' The value must be the item container; any other type makes this implicit conversion
        ' throw.
        Dim lvwItem As ListViewItem = value
        Dim lvw As ListView = TryCast(ItemsControl.ItemsControlFromItemContainer(lvwItem), ListView)
        If lvw Is Nothing Then
            Return DependencyProperty.UnsetValue
        End If
        Dim nStartValue As Integer = 0
        ' Check for numeric parameter
        If parameter IsNot Nothing AndAlso IsNumeric(parameter) Then
            ' For example, parameter 1 makes the first row show "1" instead of "0".
            Integer.TryParse(CStr(parameter), nStartValue)
        End If
        ' IndexFromContainer returns -1 for a container the generator does not own, so that case
        ' shows nStartValue minus one.
        Return (nStartValue + lvw.ItemContainerGenerator.IndexFromContainer(lvwItem)).ToString
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function

End Class
