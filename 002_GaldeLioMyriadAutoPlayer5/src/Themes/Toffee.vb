' Supplies brown and pale-gold colours for the dashboard, grid view header, hour text and list
' views, named "Toffee", through the ITheme interface. Unlike the other themes, the dashboard
' background is worked out on each read by scaling a named library colour rather than being a
' literal. Every other getter returns a constant, no state is kept, and ThemeChanged is raised
' only through OnThemeChanged.
Namespace Themes

    Public Class Toffee
        Implements ITheme

        Public Event ThemeChanged(sender As Object, e As EventArgs) Implements ITheme.ThemeChanged

        Public ReadOnly Property DashboardBackColour As Color Implements ITheme.DashboardBackColour
            Get


                ' Color.Brown has components 165, 42, 42, and the result below is recomputed from
                ' them on every Get rather than cached.
                Dim sourceColor As Color = Color.Brown ' Original color

                ' Calculate the darker shade (20% of each component)
                Dim darkerRed As Byte = CByte(sourceColor.R * 0.2)
                ' CByte rounds to nearest with ties to even: 42 times 0.2 is 8.4, giving 8, and
                ' 165 times 0.2 gives 33, so the final colour is 33, 8, 8. Scaling by 0.2 keeps
                ' every result at or below 51, so the conversion cannot overflow a Byte.
                Dim darkerGreen As Byte = CByte(sourceColor.G * 0.2)
                Dim darkerBlue As Byte = CByte(sourceColor.B * 0.2)

                ' Three-argument FromArgb makes the colour fully opaque.
                Return Color.FromArgb(darkerRed, darkerGreen, darkerBlue)

            End Get
        End Property

        Public Sub OnThemeChanged() Implements ITheme.OnThemeChanged
            ' Sender is this instance; RaiseEvent does nothing when no handler is attached.
            RaiseEvent ThemeChanged(Me, EventArgs.Empty)
        End Sub

        Public ReadOnly Property DashboardTextColour As Color Implements ITheme.DashboardTextColour
            Get
                Return Color.SaddleBrown
            End Get
        End Property

        Public ReadOnly Property GridViewHeaderBackColour As Color Implements ITheme.GridViewHeaderBackColour
            Get
                Return Color.SaddleBrown
            End Get
        End Property

        Public ReadOnly Property GridViewHeaderTextColour As Color Implements ITheme.GridViewHeaderTextColour
            Get
                ' Pale gold serves both as header text here and as the list view background below,
                ' set against saddle-brown header backs.
                Return Color.PaleGoldenrod
            End Get
        End Property

        Public ReadOnly Property HourTextColour As Color Implements ITheme.HourTextColour
            Get
                Return Color.SaddleBrown
            End Get
        End Property

        Public ReadOnly Property ListViewBackColour As Color Implements ITheme.ListViewBackColour
            Get
                Return Color.PaleGoldenrod
            End Get
        End Property

        Public ReadOnly Property ListViewHeaderBackColour As Color Implements ITheme.ListViewHeaderBackColour
            Get
                Return Color.SaddleBrown
            End Get
        End Property

        Public ReadOnly Property ListViewHeaderTextColour As Color Implements ITheme.ListViewHeaderTextColour
            Get
                Return Color.PaleGoldenrod
            End Get
        End Property

        Public ReadOnly Property ListViewItemSelectedBackColour As Color Implements ITheme.ListViewItemSelectedBackColour
            Get
                ' Selected-item colours are the same as in Blue, Green and Red, held separately in
                ' each class.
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
                Return Color.FromArgb(237, 223, 104)
            End Get
        End Property

        Public ReadOnly Property ListViewItemUnselectedBorderColour As Color Implements ITheme.ListViewItemUnselectedBorderColour
            Get
                Return Color.FromArgb(96, 46, 13)
            End Get
        End Property

        Public ReadOnly Property ListViewItemUnselectedForeColour As Color Implements ITheme.ListViewItemUnselectedForeColour
            Get
                Return Color.Black
            End Get
        End Property

        Public ReadOnly Property Name As String Implements ITheme.Name
            Get
                Return "Toffee"
            End Get
        End Property
    End Class

End Namespace
