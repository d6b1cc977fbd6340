' Maps a Boolean binding value to Visible or Hidden, and ConvertBack reverses the same mapping.
' The converter parameter can flip which Boolean counts as visible. Hidden keeps the element's
' layout space, unlike Collapsed. A second class gets the opposite pair from the generic Boolean
' converter base.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Public Class BooleanToVisibilityHiddenConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim bOutput As Boolean = False
        Dim bThreshold As Boolean = True

        If parameter IsNot Nothing Then
            ' A parameter of "False" inverts the mapping. An unparsable string also leaves the
            ' threshold False, because TryParse sets its result to False when it fails.
            Boolean.TryParse(CStr(parameter), bThreshold)
        End If

        If value Is Nothing Then
            bOutput = False
        ElseIf TypeOf value Is Boolean Then
            bOutput = CBool(value)
        ElseIf TypeOf value Is Boolean? Then
            Dim v = CType(value, System.Nullable(Of Boolean))
            If v.HasValue Then
                bOutput = v.Value
            Else
                bOutput = False
            End If
        End If

        ' For example, value True with parameter "False" gives Hidden. A value of any other type
        ' counts as False.
        Return If(bOutput = bThreshold, Visibility.Visible, Visibility.Hidden)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Dim bThreshold As Boolean = True

        If parameter IsNot Nothing Then
            Boolean.TryParse(CStr(parameter), bThreshold)
        End If

        If TypeOf value Is Visibility Then
            ' Visible maps back to the threshold itself, and Hidden or Collapsed to its opposite;
            ' a value that is not a Visibility gives False.
            Return (CType(value, Visibility) = Visibility.Visible) = bThreshold
        Else
            Return False
        End If
    End Function

End Class

Public Class InvertBooleanToVisibilityHiddenConverter
    Inherits BooleanConverter(Of Visibility)

    '    Converts a boolean value to a value InverseTrueValue, and converts a boolean value to InverseFalseValue.
    Public Sub New()
        MyBase.New(Visibility.Hidden, Visibility.Visible)
    End Sub

End Class
