' Supplies a fixed set of green-toned colours for the dashboard, grid view header, hour text and
' list views, plus the name "Green", through the ITheme interface. Every getter returns a constant
' and the class holds no fields, so two instances give identical colours. ThemeChanged is raised
' only when a caller invokes OnThemeChanged, and ThemeManager.GetThemes makes a new Green each
' time it runs, so handlers must be attached to the instance that will later raise the event.
Namespace Themes
    Public Class Green
        Implements ITheme
        Public ReadOnly Property DashboardBackColour As Color Implements ITheme.DashboardBackColour
            Get
                ' Opaque colour with red 0, green 50 and blue 0 out of 255; alpha is 255 because
                ' the three-argument FromArgb sets it.
                Return Color.FromArgb(0, 50, 0)
            End Get
        End Property
        Public ReadOnly Property DashboardTextColour As Color Implements ITheme.DashboardTextColour
            Get
                Return Color.DarkGreen
            End Get
        End Property
        Public ReadOnly Property GridViewHeaderBackColour As Color Implements ITheme.GridViewHeaderBackColour
            Get
                Return Color.DarkGreen
            End Get
        End Property
        Public ReadOnly Property GridViewHeaderTextColour As Color Implements ITheme.GridViewHeaderTextColour
            Get
                Return Color.White
            End Get
        End Property
        Public ReadOnly Property HourTextColour As Color Implements ITheme.HourTextColour
            Get
                Return Color.DarkGreen
            End Get
        End Property
        Public ReadOnly Property ListViewBackColour As Color Implements ITheme.ListViewBackColour
            Get
                Return Color.YellowGreen
            End Get
        End Property
        Public ReadOnly Property ListViewHeaderBackColour As Color Implements ITheme.ListViewHeaderBackColour
            Get
                Return Color.DarkGreen
            End Get
        End Property
        Public ReadOnly Property ListViewHeaderTextColour As Color Implements ITheme.ListViewHeaderTextColour
            Get
                Return Color.White
            End Get
        End Property
        Public ReadOnly Property ListViewItemSelectedBackColour As Color Implements ITheme.ListViewItemSelectedBackColour
            Get
                ' Selected-item colours are the same three values used by Blue, Red and Toffee,
                ' written out again here rather than shared.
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
                Return "Green"
            End Get
        End Property
        ''' <summary>
        ''' The event and its raiser sit at the end of this class but behave as in the other themes:
        ''' OnThemeChanged is the only place the event is raised.
        ''' </summary>
        Public Event ThemeChanged(sender As Object, e As EventArgs) Implements ITheme.ThemeChanged

        Public Sub OnThemeChanged() Implements ITheme.OnThemeChanged
            ' Sender is this instance; with no subscribers, RaiseEvent is a no-op.
            RaiseEvent ThemeChanged(Me, EventArgs.Empty)
        End Sub
    End Class
End Namespace
