Imports System
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

''' <summary>
''' True only when every value equals the first by Equals. Two Nothings count as equal; Nothing
''' against a value does not. Boxed Integer 1 and Double 1.0 are unequal.
''' </summary>
Public Class ObjectComparator
    Implements IMultiValueConverter


    Public Function Convert(ByVal values() As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' Always test MultiValueConverter inputs for non-null
        ' (to avoid crash bugs for views in the designer)
        ' and for the expected number of inputs (to avoid runtime errors
        ' if you likely associated converter with wrong view)
        If values.Count() <= 1 Then
            Return DependencyProperty.UnsetValue
        End If
        ' Simpler multiple version than the boolean version.
        For i = 1 To values.Count() - 1
            ' And evaluates both null checks, which has no side effects here.
            If values(0) Is Nothing And values(i) Is Nothing Then
                ' Both are null 
                Continue For
            End If
            ' Equals runs on the later value, with the first value as the argument.
            If Not values(i) Is Nothing AndAlso values(i).Equals(values(0)) Then
                Continue For
            End If
            Return False
        Next i
        Return True
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        ' No need to convert back; This method is actually never called.
        Return DependencyProperty.UnsetValue
    End Function
End Class
