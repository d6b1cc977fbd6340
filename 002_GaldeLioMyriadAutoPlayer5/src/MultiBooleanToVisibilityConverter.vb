''' <summary>
''' Combines all Boolean inputs of a multi-binding with AND and ignores inputs of other types, such
''' as unset values. It returns the base class's visible value when that result matches
''' _SetVisibilityWhenTrue, and its invisible value otherwise. With no Boolean inputs the result
''' counts as True. Converting back throws.
''' </summary>
Public Class MultiBooleanToVisibilityConverter
    Inherits VisibiltyConverterBase
    Implements System.Windows.Data.IMultiValueConverter

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        Dim allTrue = True
        For Each o In values
            If TypeOf o Is Boolean Then
                allTrue = allTrue AndAlso CBool(o)
            End If
        Next
        If allTrue = _SetVisibilityWhenTrue Then
            Return _Visibility
        Else
            Return _InVisibility
        End If
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function

End Class
