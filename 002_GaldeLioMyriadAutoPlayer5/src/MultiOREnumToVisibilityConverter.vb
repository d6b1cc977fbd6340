Imports System
Imports System.Windows
Imports System.Windows.Data

Imports System.Globalization

''' <summary>
''' OR match: _Visibility when the first value equals any later value, otherwise _InVisibility.
''' </summary>
Public Class MultiOREnumToVisibilityConverter
    Inherits VisibiltyConverterBase
    Implements System.Windows.Data.IMultiValueConverter

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        ' Always test MultiValueConverter inputs for non-null
        ' (to avoid crash bugs for views in the designer)
        ' and for the expected number of inputs (to avoid runtime errors
        ' if you likely associated converter with wrong view)
        If values.Count <= 1 Then
            Return DependencyProperty.UnsetValue
        End If

        ' default to test for just one "true"

        If values(0) Is DependencyProperty.UnsetValue Then
            Return DependencyProperty.UnsetValue
        End If

        If values(0) Is Nothing Then
            Return DependencyProperty.UnsetValue
        End If

        ' The first value must be an enum, and its type fixes the comparison. Later values are
        ' parsed from their text, so each may be the enum value or its member name, e.g.
        ' "Playing". Enum.Parse throws for text naming no member.
        Dim e As [Enum] = [Enum].Parse(values(0).[GetType](), values(0).ToString())

        For i = 1 To values.Count - 1
            ' A later value still unset or null while the bindings initialise, as the first above.
            If values(i) Is DependencyProperty.UnsetValue OrElse values(i) Is Nothing Then Return DependencyProperty.UnsetValue
            If [Enum].Parse(e.GetType(), values(i).ToString()).Equals(e) Then
                Return _Visibility
            End If
        Next

        Return _InVisibility
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function

End Class
