' Shows a UTC DateTime as local time in a compact form: short time, then day name, then the
' culture's date pattern with full month names shortened. The parameter "short" selects the short
' date pattern. Null gives Nothing, any failure gives an empty string, and ConvertBack leaves the
' source untouched.
Imports System.Globalization
Imports System.Windows.Data

<ValueConversion(GetType(TimeSpan), GetType(String))>
Public Class UtcToNiceLocalDateTimeConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        If value Is Nothing Then
            Return Nothing
        End If

        Dim bShort As Boolean = False
        If parameter IsNot Nothing Then
            bShort = parameter.ToString().Equals("short", StringComparison.InvariantCultureIgnoreCase)
        End If

        Try
            ' DirectCast throws for any value that is not a DateTime, including the TimeSpan named
            ' in the attribute, and the Catch turns that into "". ToLocalTime treats an
            ' Unspecified kind as UTC.
            Dim dtLocal As DateTime = DirectCast(value, DateTime).ToLocalTime()
            ' "short" takes the culture's short date pattern instead of the long one.
            Dim sPattern As String = If(bShort, CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern, CultureInfo.CurrentCulture.DateTimeFormat.LongDatePattern)
            ' Turns full month names into abbreviations, so "dddd, MMMM d, yyyy" becomes "dddd,
            ' MMM d, yyyy".
            sPattern = sPattern.Replace("MMMM", "MMM")
            ' A pattern that already holds a day name skips the extra "ddd", so the day is not
            ' shown twice.
            If sPattern.Contains("ddd") Then
                Return dtLocal.ToShortTimeString() & ", " & dtLocal.ToString(sPattern)
            End If
            Return dtLocal.ToShortTimeString() & ", " & dtLocal.ToString("ddd") & " " & dtLocal.ToString(sPattern)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

End Class
