Imports GaldeLio.MyriadAutoPlayer5.Themes

Public Class ThemeManager
    ''' <summary>
    ''' Builds new instances on every call, so handlers attached to one call's themes miss
    ''' another call's.
    ''' </summary>
    Public Shared Function GetThemes() As List(Of ITheme)
        ' Create a new list of themes
        Dim themes As New List(Of ITheme)

        ' Add themes to the list
        themes.Add(New Blue)
        themes.Add(New Red)
        themes.Add(New Toffee)
        themes.Add(New Green)

        Return themes
    End Function
End Class
