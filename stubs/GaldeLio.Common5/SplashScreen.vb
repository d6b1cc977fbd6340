' Plain stand-in for the maker's splash screen: a small window with the product name and the
' current start-up action.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading

Public Class SplashScreen

    Public Class SplashInfoClass
        Public Property ProductName As String
        Public Property ProductColorHigh As Color = Colors.White
        Public Property ProductColorLow As Color = Colors.Gray

        Public Shared Function GetFromVbAssembly(info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo) As SplashInfoClass
            Return New SplashInfoClass With {.ProductName = info.ProductName}
        End Function
    End Class

    Public Class SplashWindow
        Inherits Window

        Friend ReadOnly ActionText As New TextBlock With {.Margin = New Thickness(12)}

        ''' <summary>The stand-in has no fade: this only lets the window finish drawing.</summary>
        Public Sub WaitForFadeInToComplete()
            Dispatcher.Invoke(New Action(Sub()
                                         End Sub), DispatcherPriority.Render)
        End Sub
    End Class

    Private ReadOnly mInfo As SplashInfoClass

    Public ReadOnly Property Dialog As New SplashWindow With {.WindowStyle = WindowStyle.None, .SizeToContent = SizeToContent.WidthAndHeight, .WindowStartupLocation = WindowStartupLocation.CenterScreen}

    Public Sub New(info As SplashInfoClass)
        mInfo = info
    End Sub

    Public Property TopMost As Boolean
        Get
            Return Dialog.Topmost
        End Get
        Set(value As Boolean)
            Dialog.Topmost = value
        End Set
    End Property

    Public Sub ShowMyriadSplash()
        Dim panel As New StackPanel With {.Background = New LinearGradientBrush(mInfo.ProductColorHigh, mInfo.ProductColorLow, 90)}
        panel.Children.Add(New TextBlock With {.Text = mInfo.ProductName, .FontSize = 28, .Margin = New Thickness(12)})
        panel.Children.Add(Dialog.ActionText)
        Dialog.Content = panel
        Dialog.Show()
    End Sub

    Public Sub SetCurrentAction(action As String)
        Dialog.Dispatcher.Invoke(New Action(Sub() Dialog.ActionText.Text = action))
    End Sub

End Class
