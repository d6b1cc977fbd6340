' Formats a TimeSpan as text through ModGeneral.TrimmedTime. A TrimTimeParts parameter chooses the
' parts, and LMinsSecs is used otherwise. Other values are shown with ToString. Converting back
' parses the text with TimeSpan.Parse, so edited text must be in a form Parse accepts, and invalid
' text throws.
Imports System
Imports System.Globalization
Imports System.Windows.Data

<ValueConversion(GetType(TimeSpan), GetType(String))>
Public NotInheritable Class TimeSpanConverter
    Implements IValueConverter


    Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If value Is Nothing Then
            Return Nothing
        ElseIf TypeOf value Is TimeSpan Then
            Return ModGeneral.TrimmedTime(CType(value, TimeSpan), If(TypeOf parameter Is TrimTimeParts, parameter, TrimTimeParts.LMinsSecs))
        Else
            Return value.ToString()
        End If
    End Function

    Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Try
            Return TimeSpan.Parse(DirectCast(value, String))
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
