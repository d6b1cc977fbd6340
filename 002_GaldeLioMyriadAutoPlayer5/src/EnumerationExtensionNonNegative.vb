Imports System.Linq
Imports System.Windows.Markup

''' <summary>
''' Implements a markup extension for providing enumeration values to XAML markup
''' </summary>
Public Class EnumerationExtensionNonNegative
    Inherits EnumerationExtension
    Public Sub New(newEnumType As Type)
        MyBase.New(newEnumType)
    End Sub

    ''' <summary>
    ''' Lists only the members with non-negative values.
    ''' </summary>
    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Dim enumValues = [Enum].GetValues(EnumType).Cast(Of Object)()

        ' Without Order By, items keep the Enum.GetValues order, which is sorted by unsigned
        ' magnitude.
        Return (From enumValue In enumValues
                Where enumValue >= 0
                Select New EnumerationMember With {.Value = enumValue, .Description = GetDescription(enumValue)}).ToArray()
    End Function
End Class
