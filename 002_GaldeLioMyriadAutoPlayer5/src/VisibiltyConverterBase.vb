Imports System.Windows

''' <summary>
''' Base of the multi-value visibility converters: _Visibility is given for a match and
''' _InVisibility otherwise. _SetVisibilityWhenTrue says which Boolean result is a match.
''' </summary>
Public Class VisibiltyConverterBase

    Public Property SetVisibilityWhenTrue As Boolean
        Get
            Return _SetVisibilityWhenTrue
        End Get
        Set(value As Boolean)
            _SetVisibilityWhenTrue = value
        End Set
    End Property
    Protected _SetVisibilityWhenTrue As Boolean = True

    Public Property Visibility As Visibility
        Get
            Return _Visibility
        End Get
        Set(value As Visibility)
            _Visibility = value
        End Set
    End Property
    Protected _Visibility As Visibility = Visibility.Visible

    Public Property InVisibility As Visibility
        Get
            Return _InVisibility
        End Get
        Set(value As Visibility)
            _InVisibility = value
        End Set
    End Property
    Protected _InVisibility As Visibility = Visibility.Collapsed

End Class
