' Subtracts every later TimeSpan in a multi-binding from the first one, skipping later values of
' other types. The result can then be kept from falling below a minimum given as the parameter.
Imports System
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Friend Class TimeSpanSubtractionValueConverter
    Implements IMultiValueConverter

    ' Converter to reduce one value from another. Any number of values can be used
    Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        ' Fewer than two inputs, or a first input that is not a TimeSpan, give UnsetValue.
        If values.Count < 2 Then
            Return DependencyProperty.UnsetValue
        End If

        If TypeOf values(0) IsNot TimeSpan Then
            Return DependencyProperty.UnsetValue
        End If

        Dim tT As Long = (CType(values(0), TimeSpan)).Ticks

        For i = 1 To values.Count - 1
            If (TypeOf values(i) Is TimeSpan) Then
                tT = tT - CType(values(i), TimeSpan).Ticks
            End If
        Next
        ' For example, 3:00 minus 3:10 gives minus 0:10, because a negative result is allowed at
        ' this point.
        Dim tR As TimeSpan = TimeSpan.FromTicks(tT)

        '   Check for parameter
        If (TypeOf parameter Is TimeSpan) Then
            Dim tMin As TimeSpan = CType(parameter, TimeSpan)
            tR = ModGeneral.Max(tR, tMin)
        End If

        Return tR
    End Function

    Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function

End Class
