' Reduces a bound path string to its bare file name for display, and supports one direction only.
Imports System.Globalization
Imports System.IO
Imports System.Windows
Imports System.Windows.Data

Public Class FilenameValueConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Non-string input yields UnsetValue, so the binding uses its FallbackValue or the
        ' property default; "music/song.mp3" becomes "song".
        If TypeOf value Is String Then
            Return Path.GetFileNameWithoutExtension(CType(value, String))
        End If

        Return DependencyProperty.UnsetValue
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' No value is ever written back to the binding source.
        Return DependencyProperty.UnsetValue
    End Function
End Class
