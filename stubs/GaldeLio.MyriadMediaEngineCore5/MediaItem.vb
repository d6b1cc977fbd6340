' Stand-in for the maker's media item classes: what the database stand-in reads for one item, and
' lists of items for the player.
Public Class MediaItem

    Public Enum AdditionalInfoEnum
        None = 0
        LoopsWithTransitions = 1
    End Enum

    Public Enum ContentTypesEnum
        Audio = 1
    End Enum

    Public Property MediaId As Integer
    Public Property ItemTitle As String = ""
    Public Property ArtistNames As String = ""
    Public Property MediaLength As New MediaLength
    Public ReadOnly Property ImageLocations As New List(Of ImageLocation)
    ''' <summary>Loop points of the item's audio.</summary>
    Public ReadOnly Property Loops As New List(Of TimeSpan)

    Public ReadOnly Property HasLength As Boolean
        Get
            Return MediaLength.HasLength
        End Get
    End Property

    Public Sub SetImageLocations(locations As IEnumerable(Of ImageLocation))
        ImageLocations.Clear()
        ImageLocations.AddRange(locations)
    End Sub

End Class

Public Class MediaLength
    Public Property Length As TimeSpan

    Public ReadOnly Property HasLength As Boolean
        Get
            Return Length > TimeSpan.Zero
        End Get
    End Property
End Class

Public Class ImageLocation
    Public Property Location As String = ""
    Public Property MediumThumbnailLocation As String = ""
End Class

Public Class MediaListItem
    Public Property MediaItem As MediaItem
End Class

Public Class MediaList
    Public ReadOnly Property Items As New List(Of MediaListItem)

    Public Sub New(mediaItems As IEnumerable(Of MediaItem), readOnlyList As Boolean)
        Items.AddRange(mediaItems.Select(Function(m) New MediaListItem With {.MediaItem = m}))
    End Sub
End Class

''' <summary>One media item as the media browser shows (and drags) it.</summary>
Public Class MediaItemViewModel
    Public Property MediaItem As MediaItem
End Class
