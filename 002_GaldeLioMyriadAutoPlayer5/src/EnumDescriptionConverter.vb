' Turns an enum value into its description text through EnumFunctions.GetEnumDescription, placed
' into an optional format pattern given as the parameter.
Imports System
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Public Class EnumDescriptionConverter
    Implements IValueConverter

    Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim Param As String = TryCast(parameter, String)
        If String.IsNullOrWhiteSpace(Param) Then
            ' With no pattern the description is returned alone; "({0})" would wrap it in
            ' brackets.
            Param = "{0}"
        End If
        If value Is Nothing Then
            Return ""
        End If
        Dim myEnum As System.Enum
        Try
            ' IsDefined throws for non-enum values and returns False for undefined numbers, and
            ' both cases give UnsetValue.
            If Not [Enum].IsDefined(value.[GetType](), value) Then Return DependencyProperty.UnsetValue
        Catch ex As Exception
            Return DependencyProperty.UnsetValue
        End Try
        ' Parsing the value's own name gives it typed as System.Enum for the description lookup.
        myEnum = [Enum].Parse(value.GetType(), value.ToString)
        If myEnum Is Nothing Then
            Return ""
        End If

        Return String.Format(Param, EnumFunctions.GetEnumDescription(myEnum))
    End Function

    Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function

End Class
