Imports System.Globalization
Imports System.Windows.Data

''' <summary>
''' Shows a logger's DebugMode as a check box: Normal (debug statements written) is checked,
''' Force (only forced lines and errors) is unchecked.
''' </summary>
Public Class LoggerTypeEnum4BooleanConverter
    Implements IValueConverter

    ' BooleanConverter maps Boolean to the enum, so its two directions are used the other way round.
    Private ReadOnly _Converter As New BooleanConverter(Of modDebug.DebugMode)(modDebug.DebugMode.Normal, modDebug.DebugMode.Force)

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return _Converter.ConvertBack(value, targetType, parameter, culture)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return _Converter.Convert(value, targetType, parameter, culture)
    End Function

End Class
