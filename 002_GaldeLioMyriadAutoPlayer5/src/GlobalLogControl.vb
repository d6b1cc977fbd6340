Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Tells whether the debug log is taking debug statements in this run. The log types grid beside
''' it changes that when the settings are OK'd.
''' </summary>
Public Class GlobalLogControl
    Inherits UserControl

    Private ReadOnly _StateTextBlock As New TextBlock With {.TextWrapping = TextWrapping.Wrap, .Margin = New Thickness(10, 39, 10, 0)}

    Public Sub New()
        Content = _StateTextBlock
    End Sub

    Private Sub GlobalLogControl_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        _StateTextBlock.Text = If(BRDebug.DebugMode = modDebug.DebugMode.Normal,
                                  "The debug log is writing debug statements.",
                                  "The debug log is writing only errors and forced lines.")
    End Sub

End Class
