' Supplies a fixed set of blue-toned colours for the dashboard, grid view header, hour text and
' list views, plus the name "Blue", through the ITheme interface. Every property getter returns a
' constant and the class keeps no fields, so repeated reads give equal values.
' ThemeManager.GetThemes creates a new Blue each time it runs, so a handler attached to
' ThemeChanged on one instance hears nothing raised on another.
Namespace Themes

    Public Class Blue
        Implements ITheme

        ''' <summary>
        ''' Raised only by OnThemeChanged below; no property getter raises it.
        ''' </summary>
        Public Event ThemeChanged(sender As Object, e As EventArgs) Implements ITheme.ThemeChanged

        Public Sub OnThemeChanged() Implements ITheme.OnThemeChanged
            ' Passes this instance as sender with EventArgs.Empty; with no handler attached,
            ' RaiseEvent does nothing rather than failing.
            RaiseEvent ThemeChanged(Me, EventArgs.Empty)
        End Sub

        Public ReadOnly Property DashboardBackColour As Color Implements ITheme.DashboardBackColour
            Get
                ' Three-argument FromArgb takes red, green and blue with alpha fixed at 255, so
                ' this is opaque with only the blue channel set, at 50 of 255.
                Return Color.FromArgb(0, 0, 50)
            End Get
        End Property

        Public ReadOnly Property DashboardTextColour As Color Implements ITheme.DashboardTextColour
            Get
                Return Color.DarkBlue
            End Get
        End Property

        Public ReadOnly Property GridViewHeaderBackColour As Color Implements ITheme.GridViewHeaderBackColour
            Get
                Return Color.DarkBlue
            End Get
        End Property

        Public ReadOnly Property GridViewHeaderTextColour As Color Implements ITheme.GridViewHeaderTextColour
            Get
                Return Color.White
            End Get
        End Property

        Public ReadOnly Property HourTextColour As Color Implements ITheme.HourTextColour
            Get
                Return Color.DarkBlue
            End Get
        End Property

        Public ReadOnly Property ListViewBackColour As Color Implements ITheme.ListViewBackColour
            Get
                Return Color.CornflowerBlue
            End Get
        End Property

        Public ReadOnly Property ListViewHeaderBackColour As Color Implements ITheme.ListViewHeaderBackColour
            Get
                Return Color.DarkBlue
            End Get
        End Property

        Public ReadOnly Property ListViewHeaderTextColour As Color Implements ITheme.ListViewHeaderTextColour
            Get
                Return Color.White
            End Get
        End Property

        Public ReadOnly Property ListViewItemSelectedBackColour As Color Implements ITheme.ListViewItemSelectedBackColour
            Get
                ' The selected-item back, border and text colours here match those in Green, Red
                ' and Toffee; each class keeps its own copy, so changing a value here affects only
                ' Blue.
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
                Return Color.FromArgb(182, 201, 234)
            End Get
        End Property

        Public ReadOnly Property ListViewItemUnselectedBorderColour As Color Implements ITheme.ListViewItemUnselectedBorderColour
            Get
                Return Color.FromArgb(0, 0, 99)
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
                Return "Blue"
            End Get
        End Property

    End Class

End Namespace
