' Sums the TimeSpans of a multi-binding into one TimeSpan, starting from the first value and
' skipping later values of other types. For example, 3:00, an unset value and 0:45 give 3:45.
Imports System
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Friend Class TimeSpanAdditionValueConverter
    Implements IMultiValueConverter

    ' Converter to add one value from another. Any number of values can be used
    Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        ' Fewer than two inputs, or a first input that is not a TimeSpan, give UnsetValue rather
        ' than a partial sum.
        If values.Count < 2 Then
            Return DependencyProperty.UnsetValue
        End If

        If TypeOf values(0) IsNot TimeSpan Then
            Return DependencyProperty.UnsetValue
        End If

        Dim tT As Long = (CType(values(0), TimeSpan)).Ticks

        For i = 1 To values.Count - 1
            If (TypeOf values(i) Is TimeSpan) Then
                ' Ticks are summed as a Long and turned back into a TimeSpan once at the end.
                tT = tT + CType(values(i), TimeSpan).Ticks
            End If
        Next
        Return TimeSpan.FromTicks(tT)
    End Function

    Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function
End Class
