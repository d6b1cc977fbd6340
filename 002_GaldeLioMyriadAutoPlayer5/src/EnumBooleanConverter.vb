' Three converters link enum values to Booleans for checkable controls. One checks the bound value
' against the parameter, one inverts that check, and one also accepts the parameter as an enum
' name string. The first two write the parameter back only for the matching Boolean. The third
' writes the parsed name back whatever the Boolean is.
Imports System
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Public Class EnumToBooleanConverter
    Implements IValueConverter

    Public Overridable Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' The comparison is an object Equals, so a plain XAML string parameter never equals an
        ' enum value; the parameter must be the enum value itself, for example through x:Static. A
        ' null value throws.
        Return CBool(value.Equals(parameter))
    End Function

    Public Overridable Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' True returns the parameter to the source. False returns DoNothing, so unchecking one
        ' option does not clear the source.
        Return If(value.Equals(True), parameter, Binding.DoNothing)
    End Function

End Class

Public Class InvEnumToBooleanConverter
    Inherits EnumToBooleanConverter

    Public Overrides Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        Return Not MyBase.Convert(value, targetType, parameter, culture)
    End Function

    Public Overrides Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        ' The input is inverted, not the result: False writes the parameter back, True does nothing.
        Return MyBase.ConvertBack(Not CBool(value), targetType, parameter, culture)
    End Function

End Class

Public Class EnumBooleanConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        If parameter Is Nothing Then
            Return DependencyProperty.UnsetValue
        Else
            ' When the parameter already has the value's type, the two are compared directly with
            ' no parsing. A null value throws at GetType.
            If parameter.[GetType]() = value.[GetType]() Then Return value = parameter
            Dim parameterString As String = TryCast(parameter, String)

            If parameterString Is Nothing Then
                Return DependencyProperty.UnsetValue
            Else
                ' The value must be an enum here, since IsDefined throws for other types. An enum
                ' number with no named member, such as a flag combination, returns UnsetValue.
                If Not [Enum].IsDefined(value.[GetType](), value) Then Return DependencyProperty.UnsetValue
                ' Parse is case-sensitive and throws for a name the enum does not contain.
                Dim parameterValue As Object = [Enum].Parse(value.[GetType](), parameterString)
                Return parameterValue.Equals(value)
            End If
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim parameterString As String = TryCast(parameter, String)

        If parameterString Is Nothing Then
            Return DependencyProperty.UnsetValue
        End If

        ' Parses against the binding's target type, which must be the enum. The Boolean value is
        ' not examined, so unchecking also writes this value.
        Return [Enum].Parse(targetType, parameterString)
    End Function

End Class
