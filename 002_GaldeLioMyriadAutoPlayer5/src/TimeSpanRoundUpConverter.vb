' Holds two TimeSpan converters. One rounds the value through ModGeneral.RoundUpToSecond and then
' formats it with TrimmedTime, using the same parameter rules as TimeSpanConverter. The other
' exposes a TimeSpan as a number of seconds. Both rebuild a TimeSpan when converting back and
' throw if the value cannot be parsed or cast.
Imports System
Imports System.Globalization
Imports System.Windows.Data

<ValueConversion(GetType(TimeSpan), GetType(String))>
Public NotInheritable Class TimeSpanRoundUpConverter
    Implements IValueConverter


    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If TypeOf value Is TimeSpan Then
            Return ModGeneral.TrimmedTime(ModGeneral.RoundUpToSecond(CType(value, TimeSpan)), If(TypeOf parameter Is TrimTimeParts, parameter, TrimTimeParts.LMinsSecs))
        ElseIf Not value Is Nothing Then
            Return value.ToString()
        Else
            ' Null is checked after the TimeSpan case and returns Nothing, matching
            ' TimeSpanConverter.
            Return Nothing
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Try
            Return TimeSpan.Parse(DirectCast(value, String))
        Catch ex As Exception
            Throw
        End Try
    End Function


End Class

<ValueConversion(GetType(TimeSpan), GetType(Single))>
Public NotInheritable Class TimeSpanSecondsConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        If TypeOf value Is TimeSpan Then
            ' TotalSeconds is a Double that keeps fractions, so 1 minute 30.5 seconds gives 90.5,
            ' even though the attribute names Single.
            Return CType(value, TimeSpan).TotalSeconds
        Else
            ' Any other value is converted to Single: a numeric string converts, null gives 0, and
            ' other text throws.
            Return CType(value, Single)
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Try
            ' The value passes through Single, which keeps about seven significant digits, so long
            ' durations lose sub-second precision.
            Return TimeSpan.FromSeconds(CType(value, Single))
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
