' Supplies XAML with an array of value and description pairs for the values of an enum type given
' to the constructor. The constructor sends the type through the EnumType setter, which unwraps
' Nullable and rejects non-enum types, so ProvideValue can pass it straight to Enum.GetValues.
' ProvideValue sorts the values and wraps each in an EnumerationMember whose text comes from
' GetDescription, a protected helper that derived extensions can reuse.
Imports System.ComponentModel
Imports System.Linq
Imports System.Windows.Markup

''' <summary>
''' Implements a markup extension for providing enumeration values to XAML markup
''' </summary>
Public Class EnumerationExtension
    Inherits MarkupExtension

    Private _enumType As Type

    Public Sub New(newEnumType As Type)
        If newEnumType Is Nothing Then
            Throw New ArgumentNullException("newEnumType")
        End If

        EnumType = newEnumType
    End Sub

    Public Property EnumType() As Type
        Get
            Return Me._enumType
        End Get
        Private Set(ByVal value As Type)
            ' Assigning the type already stored returns early and skips validation.
            If Me._enumType = value Then
                Return
            End If

            ' A Nullable enum passes the check because its underlying type is tested, and the
            ' underlying enum type is stored.
            Dim underlyingType As Type = If((Nullable.GetUnderlyingType(value)), value)

            If underlyingType.IsEnum = False Then
                Throw New ArgumentException("Type must be an Enum.")
            End If

            ' Only the unwrapped type is kept, so EnumType is never a Nullable type; a Nullable(Of
            ' ListSortDirection) argument is stored as ListSortDirection.
            Me._enumType = underlyingType
        End Set
    End Property

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Dim enumValues = [Enum].GetValues(EnumType).Cast(Of Object)()

        ' Order By compares the boxed enum values, which sorts them by their underlying numeric
        ' value rather than by name.
        Return (From enumValue In enumValues
                Order By enumValue
                Select New EnumerationMember With {.Value = enumValue, .Description = GetDescription(enumValue)}).ToArray()
    End Function

    Protected Function GetDescription(enumValue As Object) As String
        ' The attribute is read from the enum field whose name matches the value's ToString text;
        ' without a DescriptionAttribute the name itself is returned, so a member Fast yields
        ' "Fast".
        Dim descriptionAttribute As DescriptionAttribute = TryCast(EnumType.GetField(enumValue.ToString()).GetCustomAttributes(GetType(DescriptionAttribute), False).FirstOrDefault(), DescriptionAttribute)
        If descriptionAttribute Is Nothing Then
            Return enumValue.ToString()
        End If
        Return descriptionAttribute.Description
    End Function

    Public Class EnumerationMember
        Public Property Description() As String
            Get
                Return Me._Description
            End Get
            Set(ByVal value As String)
                Me._Description = value
            End Set
        End Property
        Private _Description As String

        Public Property Value() As Object
            Get
                Return Me._Value
            End Get
            Set(ByVal value As Object)
                Me._Value = value
            End Set
        End Property
        Private _Value As Object

        Public Sub New(enumValue As Object)
            Value = enumValue
            Description = EnumFunctions.GetEnumDescription(CType(Value, [Enum]))
        End Sub
        Public Sub New()
        End Sub
    End Class

End Class
