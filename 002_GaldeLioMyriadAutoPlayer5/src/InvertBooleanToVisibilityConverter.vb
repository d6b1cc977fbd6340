Imports System.Windows

''' <summary>
''' Collapsed variant: the hidden element gives up its layout space, unlike the Hidden converter.
''' </summary>
Public Class InvertBooleanToVisibilityConverter
    Inherits BooleanConverter(Of Visibility)

    ' Converts a boolean value to a value Collapsed, and converts a boolean value to Visible.
    Public Sub New()
        MyBase.New(Visibility.Collapsed, Visibility.Visible)
    End Sub

End Class
