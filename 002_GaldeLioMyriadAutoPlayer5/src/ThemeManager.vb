Imports GaldeLio.MyriadAutoPlayer5.Themes

Public Class ThemeManager
    ''' <summary>
    ''' Builds new instances on every call, so handlers attached to one call's themes miss
    ''' another call's.
    ''' </summary>
    Public Shared Function GetThemes() As List(Of ITheme)
        ' Create a new list of themes
        Dim themes As New List(Of ITheme)

        Dim blue = New Blue
        Dim red = New Red
        Dim toffee = New Toffee
        Dim green = New Green

        ' Add themes to the list
        themes.Add(blue)
        themes.Add(red)
        themes.Add(toffee)
        themes.Add(green)

        Return themes
    End Function
End Class
