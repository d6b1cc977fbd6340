' Maps a bound Boolean to one of two values of type T and back. Convert gives the True value only
' for a boxed Boolean True, and null, False or a non-Boolean value gives the False value.
Imports System.Collections.Generic
Imports System.Windows.Data

Public Class BooleanConverter(Of T)
	Implements IValueConverter

	Public Sub New(trueValue As T, falseValue As T)
		Me.True = trueValue
		Me.False = falseValue
	End Sub

	Public Property [True] As T
	Public Property [False] As T

	Public Overridable Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
		If value Is Nothing Then
			Return [False]
		End If

		Return If(TypeOf value Is Boolean AndAlso CBool(value), [True], [False])
	End Function

	Public Overridable Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
		If value Is Nothing Then
			Return [False]
		End If

		' This is true only for a value of type T equal to the True value.
		Return TypeOf value Is T AndAlso EqualityComparer(Of T).Default.Equals(CType(value, T), [True])
	End Function
End Class
