Namespace Themes

    ''' <summary>
    ''' A colour scheme for the dashboard and the week view. OnThemeChanged raises ThemeChanged so
    ''' that the controls showing the theme repaint in its colours.
    ''' </summary>
    Public Interface ITheme
        Event ThemeChanged(sender As Object, e As EventArgs)
        Sub OnThemeChanged()
        ReadOnly Property DashboardBackColour As Color
        ReadOnly Property DashboardTextColour As Color
        ReadOnly Property GridViewHeaderBackColour As Color
        ReadOnly Property GridViewHeaderTextColour As Color
        ReadOnly Property HourTextColour As Color
        ReadOnly Property ListViewBackColour As Color
        ReadOnly Property ListViewHeaderBackColour As Color
        ReadOnly Property ListViewHeaderTextColour As Color
        ReadOnly Property ListViewItemSelectedBackColour As Color
        ReadOnly Property ListViewItemSelectedBorderColour As Color
        ReadOnly Property ListViewItemSelectedForeColour As Color
        ReadOnly Property ListViewItemUnselectedBackColour As Color
        ReadOnly Property ListViewItemUnselectedBorderColour As Color
        ReadOnly Property ListViewItemUnselectedForeColour As Color
        ReadOnly Property Name As String
    End Interface

End Namespace
