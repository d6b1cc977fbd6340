' Supplies red-toned colours for the dashboard, grid view header, hour text and list views, with
' the name "Red", through the ITheme interface. Four getters repeat one custom value, red 188,
' green 15, blue 0, for the dashboard text, grid header back, hour text and list header back, so
' changing that accent means editing each of those getters. Getters return constants and the class
' holds no state; OnThemeChanged is the only member that raises ThemeChanged.
Namespace Themes
    Public Class Red
        Implements ITheme

        Public Event ThemeChanged(sender As Object, e As EventArgs) Implements ITheme.ThemeChanged

        Public Sub OnThemeChanged() Implements ITheme.OnThemeChanged
            ' Raises with this instance as sender and EventArgs.Empty; nothing happens if no
            ' handler is attached.
            RaiseEvent ThemeChanged(Me, EventArgs.Empty)
        End Sub

        Public ReadOnly Property DashboardBackColour As Color Implements ITheme.DashboardBackColour
            Get
                ' Opaque, with only the red channel set, at 50 of 255; three-argument FromArgb
                ' fixes alpha at 255.
                Return Color.FromArgb(50, 0, 0)
            End Get
        End Property

        Public ReadOnly Property DashboardTextColour As Color Implements ITheme.DashboardTextColour
            Get
                Return Color.FromArgb(188, 15, 0)
            End Get
        End Property

        Public ReadOnly Property GridViewHeaderBackColour As Color Implements ITheme.GridViewHeaderBackColour
            Get
                Return Color.FromArgb(188, 15, 0)
            End Get
        End Property

        Public ReadOnly Property GridViewHeaderTextColour As Color Implements ITheme.GridViewHeaderTextColour
            Get
                Return Color.White
            End Get
        End Property

        Public ReadOnly Property HourTextColour As Color Implements ITheme.HourTextColour
            Get
                Return Color.FromArgb(188, 15, 0)
            End Get
        End Property

        Public ReadOnly Property ListViewBackColour As Color Implements ITheme.ListViewBackColour
            Get
                ' List background keeps red at 255 and raises green and blue to 127, higher values
                ' than the 188, 15, 0 used by the headers.
                Return Color.FromArgb(255, 127, 127)
            End Get
        End Property

        Public ReadOnly Property ListViewHeaderBackColour As Color Implements ITheme.ListViewHeaderBackColour
            Get
                Return Color.FromArgb(188, 15, 0)
            End Get
        End Property

        Public ReadOnly Property ListViewHeaderTextColour As Color Implements ITheme.ListViewHeaderTextColour
            Get
                Return Color.White
            End Get
        End Property

        Public ReadOnly Property ListViewItemSelectedBackColour As Color Implements ITheme.ListViewItemSelectedBackColour
            Get
                ' Selected-item colours match Blue, Green and Toffee exactly; each class holds its
                ' own copy.
                Return Color.FromArgb(50, 205, 50)
            End Get
        End Property

        Public ReadOnly Property ListViewItemSelectedBorderColour As Color Implements ITheme.ListViewItemSelectedBorderColour
            Get
                Return Color.FromArgb(0, 100, 0)
            End Get
        End Property

        Public ReadOnly Property ListViewItemSelectedForeColour As Color Implements ITheme.ListViewItemSelectedForeColour
            Get
                Return Color.Black
            End Get
        End Property

        Public ReadOnly Property ListViewItemUnselectedBackColour As Color Implements ITheme.ListViewItemUnselectedBackColour
            Get
                Return Color.FromArgb(232, 167, 177)
            End Get
        End Property

        Public ReadOnly Property ListViewItemUnselectedBorderColour As Color Implements ITheme.ListViewItemUnselectedBorderColour
            Get
                Return Color.FromArgb(99, 0, 0)
            End Get
        End Property

        Public ReadOnly Property ListViewItemUnselectedForeColour As Color Implements ITheme.ListViewItemUnselectedForeColour
            Get
                Return Color.Black
            End Get
        End Property

        Public ReadOnly Property Name As String Implements ITheme.Name
            Get
                ' Each shown theme returns a different literal that equals its class name.
                Return "Red"
            End Get
        End Property

    End Class
End Namespace
