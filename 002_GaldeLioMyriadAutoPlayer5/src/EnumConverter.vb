Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Markup

''' <summary>
''' Markup extension that is its own converter. Bound to an enum's Type, it gives one item per
''' member: Key is the boxed enum value (for SelectedValuePath) and Value its description text
''' (for DisplayMemberPath).
''' </summary>
Public Class EnumConverter
    Inherits MarkupExtension
    Implements IValueConverter

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return Me
    End Function

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' GetValues orders the members by value; a member without a Description shows its name.
        Return (From enumValue In [Enum].GetValues(CType(value, Type)).Cast(Of [Enum])()
                Select New KeyValuePair(Of [Enum], String)(enumValue, GetEnumDescription(enumValue))).ToList()
    End Function

    ''' <summary>
    ''' The item list only flows to the target, so nothing goes back.
    ''' </summary>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

End Class
