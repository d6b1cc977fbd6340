' Negates a Boolean in both binding directions, so one bound flag can drive a control that needs
' the opposite value and still be written back correctly.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Public Class BooleanValueInverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        If TypeOf value Is Boolean Then
            Return Not CBool(value)
        Else
            ' Non-Boolean input, null included, returns UnsetValue, so the binding uses its
            ' fallback or default value.
            Return DependencyProperty.UnsetValue
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        If TypeOf value Is Boolean Then
            Return Not CBool(value)
        Else
            Return DependencyProperty.UnsetValue
        End If
    End Function

End Class
