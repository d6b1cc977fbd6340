' Multiplies the first bound value by each later bound value that is numeric and skips the rest,
' so one size can be scaled by several bound factors. If the first value is missing or not numeric
' the result is UnsetValue, and converting back throws.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Public Class DoubleScaleValueMultiConverter
    Implements IMultiValueConverter

    Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert

        If values.Count < 1 Then
            Return DependencyProperty.UnsetValue
        End If

        If Not IsNumeric(values(0)) Then
            Return DependencyProperty.UnsetValue
        End If

        Dim dV As Double = CDbl(values(0))


        ' For example, values 100, null and 0.5 give 50; with only one value it is returned as a
        ' Double.
        For i = 1 To values.Count - 1
            If IsNumeric(values(i)) Then
                dV = dV * CDbl(values(i))
            End If
        Next
        Return dV
    End Function

    Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
