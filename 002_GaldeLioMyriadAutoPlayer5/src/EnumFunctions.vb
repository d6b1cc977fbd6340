' Reads attributes from the field behind an enum constant through reflection, and declares two
' attributes of its own that are read this way. Each lookup finds the field by the constant's
' ToString name, so a value without a single named field, such as a combined flags value or an
' undefined number, gets each function's fallback. EnumDescription, FirstAttribute and
' EnumValueType only forward to their Get counterparts.
Imports System.Reflection
Imports System.ComponentModel

Public Module EnumFunctions
#Region "Custom Attributes"
    ''' <summary>
    ''' Generic Enum Order Attribute
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field, AllowMultiple:=False)>
    Public Class EnumOrderAttribute
        Inherits Attribute

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Defaults to 0 when the attribute is applied without setting Order, and GetEnumOrder then
        ''' returns that 0 as is.
        ''' </summary>
        Public Property Order() As Integer
    End Class

    ''' <summary>
    ''' Lets us assign a value type to an enum that does not have it as the underlying type.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field, AllowMultiple:=False)>
    Public Class EnumValueTypeAttribute
        Inherits Attribute
        ''' <summary>
        ''' Overload to create a Value Type Attribute
        ''' </summary>
        ''' <param name="t">Type</param>
        Public Sub New(t As Type)
            Me.ValueType = t
        End Sub

        ''' <summary>
        ''' Should never create a Value Type Attribute without a Value type
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Stays Nothing when the parameterless constructor is used, and GetEnumValueType cannot
        ''' tell that apart from having no attribute.
        ''' </summary>
        Public Property ValueType() As Type
    End Class
#End Region 'Custom Attributes

    Public Function GetFirstAttribute(Of T _
                                      As Attribute)(enumConstant As [Enum]) As T

        Dim fi As FieldInfo = enumConstant.[GetType]().GetField(enumConstant.ToString())
        If fi Is Nothing Then Return Nothing

        Dim attType As _
            Type = GetType(T)
        Dim attribs As _
            Attribute() = _
            CType(fi.GetCustomAttributes(attType, False), Attribute())

        ' Returns the first match only, so for an attribute type that allows several instances the
        ' rest are ignored; no field or no match gives Nothing.
        Return If(attribs.Length > 0, CType(attribs(0), T), Nothing)

    End Function
#Region "Custom Attribute Functions"

    Public Function GetEnumDescription(enumConstant As [Enum]) As String

        Dim fi As FieldInfo = enumConstant.[GetType]().GetField(enumConstant.ToString())
        If fi Is Nothing Then Return ""

        Dim attributes As DescriptionAttribute() = _
            CType(fi.GetCustomAttributes(GetType(DescriptionAttribute), False),  _
                DescriptionAttribute())

        ' Without a DescriptionAttribute the constant's own name is the caption, e.g. a constant
        ' named Red shows as "Red".
        Return If(attributes.Length > 0, attributes(0).Description, enumConstant.ToString())

    End Function

    Public Function GetEnumOrder(enumConstant As [Enum]) As Integer

        Dim fi As FieldInfo = enumConstant.[GetType]().GetField(enumConstant.ToString())
        If fi Is Nothing Then Return -1
        Dim attributes As EnumOrderAttribute() = _
            CType(fi.GetCustomAttributes(GetType(EnumOrderAttribute), False), EnumOrderAttribute())

        ' Without an EnumOrderAttribute the numeric value is the order, and Convert.ToInt32 throws
        ' OverflowException for an underlying value outside the Integer range; a value with no
        ' field gets -1.
        Return If(attributes.Length > 0, attributes(0).Order, Convert.ToInt32(enumConstant))

    End Function

    Public Function EnumDescription(value As [Enum]) As String
        Return GetEnumDescription(value)
    End Function

    Public Function FirstAttribute(Of T As System.Attribute)(value As [Enum]) As T
        Return GetFirstAttribute(Of T)(value)
    End Function

    Public Function GetEnumValueType(enumConstant As [Enum]) As Type

        Dim fi As FieldInfo = enumConstant.[GetType]().GetField(enumConstant.ToString())
        If fi Is Nothing Then Return Nothing

        Dim attributes As EnumValueTypeAttribute() = _
            CType(fi.GetCustomAttributes(GetType(EnumValueTypeAttribute), False), EnumValueTypeAttribute())

        Return If(attributes.Length > 0, attributes(0).ValueType, Nothing)

    End Function
    Public Function EnumValueType(value As [Enum]) As Type
        Return GetEnumValueType(value)
    End Function

#End Region 'Custom Attribute Functions

#Region "Other Enum Stuff"
#End Region 'Other Enum Stuff


End Module
