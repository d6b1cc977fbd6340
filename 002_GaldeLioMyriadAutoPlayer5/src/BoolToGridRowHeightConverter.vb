' Turns a Boolean binding value into a grid row or column size, so a row can take its full share
' of space or shrink to nothing.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

<ValueConversion(GetType(Boolean), GetType(GridLength))>
Public Class BoolToGridRowHeightConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' True gives one star share of the remaining space and False a fixed zero; CBool treats
        ' null as False and throws for text it cannot read as a Boolean.
        Return If(CBool(value), New GridLength(1, GridUnitType.Star), New GridLength(0))
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function

End Class
