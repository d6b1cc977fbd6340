' Multiplies a numeric binding value by a factor taken from the converter parameter, and can
' optionally cap the product at a fixed limit. With no parameter the value passes through
' unchanged.
Imports System
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

<ValueConversion(GetType(Object), GetType(Double))>
Public Class DoubleScaleValueConverter

    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        If parameter Is Nothing Then
            Return value
        End If
        Dim db As Double = CDbl(value)

        ' A numeric parameter, or a string that IsNumeric accepts, is used directly as the factor.
        If IsNumeric(parameter) Then
            Dim dScale As Double = CDbl(parameter)
            Return db * dScale
        Else
            Dim sValue As String = DirectCast(parameter, String)
            ' In the "ratio,limit" form, "0.5,200" with value 300 gives Min(200, 150) = 150, and
            ' with value 500 gives 200. Both parts are parsed in invariant culture, so the decimal
            ' separator must be a dot, and any fields after the second are ignored.
            If sValue.IndexOf(",", StringComparison.CurrentCultureIgnoreCase) >= 0 Then
                '   Take minimum of ratio and fixed limit
                Dim s As String() = sValue.Split(","c)
                Dim sd As Double = Double.Parse(s(0), System.Globalization.CultureInfo.InvariantCulture)
                Return Math.Min(Double.Parse(s(1), System.Globalization.CultureInfo.InvariantCulture), db * sd)
            End If

            Dim sf As Double = Double.Parse(sValue, System.Globalization.CultureInfo.InvariantCulture)
            Return db * sf
        End If


    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function

End Class
