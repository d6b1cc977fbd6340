' Turns a busy flag into a mouse cursor for binding. A boxed True gives the wait cursor, and
' False, null or any value that is not a Boolean gives the arrow, so an unset source leaves the
' cursor normal.
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input

Public Class BusyToCursorConverter
	Implements IValueConverter

	Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
		Dim result As Object

		If value Is Nothing OrElse Not TypeOf value Is Boolean Then
			result = Cursors.Arrow
		Else
			If CBool(value) Then
				result = Cursors.Wait
			Else
				result = Cursors.Arrow
			End If
		End If

		Return result
	End Function

	Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
		Throw New NotImplementedException
	End Function
End Class
