' Represents one entry in the auto-player schedule: the media ids it refers to, its on-screen
' rectangles, start time, duration, play state and UI flags. A new item gets a fresh GUID and
' starts as Queued. Clone builds a detached copy that keeps the same GUID. The Title and Artist
' getters return the stored text with platform line breaks removed.
Imports GaldeLio.MyriadMediaEngineCore5

Public Class AutoPlayerItem

    ''' <summary>
    ''' Clone copies these ids one by one into the new item's own list, so later changes to either
    ''' list leave the other alone.
    ''' </summary>
    Property MediaItemIds As New List(Of Integer)
    Property UIRects As New List(Of System.Drawing.Rectangle)
    ''' <summary>
    ''' Clone copies Duration but leaves TimePlayed at zero and MediaItem and MediaList unset in the
    ''' copy.
    ''' </summary>
    Property Duration As TimeSpan = TimeSpan.Zero
    Property TimePlayed As TimeSpan = TimeSpan.Zero
    Property MediaItem As MediaItem
    Property MediaList As MediaList

    ''' <summary>
    ''' Values start at 1, so an item whose Type is never set holds 0, which matches neither member.
    ''' </summary>
    Public Enum ItemTypeEnum
        MediaItem = 1
        MediaItemPlaylist = 2
    End Enum

    Public Enum ItemPlayStateEnum
        Unknown = 0
        Queued = 1
        Playing = 2
        Played = 3
        WouldNotPlay = 4
        Dropped = 5
    End Enum

    ''' <summary>
    ''' Clone copies this value, so an item and its clone share one GUID.
    ''' </summary>
    Protected Friend mGUID As Guid
    Protected mTitle As String
    Protected mArtist As String
    Protected mStartTime As AutoPlayerItemTime
    Private mPlayState As ItemPlayStateEnum
    Protected mIsLocked As Boolean
    Protected mIsPlaying As Boolean
    Protected mIsSelected As Boolean
    Protected mUIMoving As Boolean
    Protected mType As ItemTypeEnum
    Protected mPadFilename As String
    Protected mTimeClash As Boolean

    ''' <summary>
    ''' Title and Artist start as empty strings.
    ''' </summary>
    Sub New()
        mGUID = Guid.NewGuid()
        mTitle = ""
        mArtist = ""
        ' StartTime starts as a fresh instance because Clone calls mStartTime.Clone and needs it
        ' not to be Nothing.
        mStartTime = New AutoPlayerItemTime
        ' New items start as Queued, not Unknown.
        mPlayState = ItemPlayStateEnum.Queued
        mPadFilename = ""
    End Sub

    Function Clone() As AutoPlayerItem
        Debug.EnterMethod()

        Dim returnObj As New AutoPlayerItem
        ' Starts with one element; the array is resized to each string's length before that string
        ' is copied.
        Dim tempChars(0) As Char

        With returnObj
            .mGUID = mGUID
            ' This copies the raw field, so any line breaks that the Title getter removes are kept
            ' in the copy.
            ' Len gives 0 for a Nothing field, which is copied as "".
            Array.Resize(tempChars, Len(mTitle))
            mTitle?.CopyTo(0, tempChars, 0, Len(mTitle))
            .mTitle = New String(tempChars)

            ' If Title and Artist have equal lengths, Array.Resize keeps the same array, but
            ' mTitle was already built as a new string, so overwriting the array does not change
            ' it.
            Array.Resize(tempChars, Len(mArtist))
            mArtist?.CopyTo(0, tempChars, 0, Len(mArtist))
            .mArtist = New String(tempChars)

            .mStartTime = mStartTime.Clone
            .mPlayState = mPlayState
            .mIsLocked = mIsLocked
            .mIsPlaying = mIsPlaying
            .mIsSelected = mIsSelected
            .mUIMoving = mUIMoving
            For i = 0 To MediaItemIds.Count - 1
                .MediaItemIds.Add(MediaItemIds(i))
            Next
            For i = 0 To UIRects.Count - 1
                ' Rebuilding from Left, Top, Width and Height gives a rectangle equal to the
                ' source.
                .UIRects.Add(New System.Drawing.Rectangle(UIRects(i).Left, UIRects(i).Top, UIRects(i).Width, UIRects(i).Height))
            Next
            .mType = mType
            .Duration = Duration
            .mPadFilename = mPadFilename
            .mTimeClash = mTimeClash
        End With

        Debug.ExitMethod()
        Return returnObj
    End Function

    Property HasTimeClash As Boolean
        Get
            Return mTimeClash
        End Get
        Set(ByVal value As Boolean)
            mTimeClash = value
        End Set
    End Property

    Property PadFilename As String
        Get
            Return mPadFilename
        End Get
        Set(ByVal value As String)
            mPadFilename = value
        End Set
    End Property

    Property UIMoving As Boolean
        Get
            Return mUIMoving
        End Get
        Set(ByVal value As Boolean)
            mUIMoving = value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the given object itself, so later changes the caller makes to it show
    ''' through this item.
    ''' </summary>
    Property StartTime As AutoPlayerItemTime
        Get
            Return mStartTime
        End Get
        Set(ByVal value As AutoPlayerItemTime)
            mStartTime = value
        End Set
    End Property

    Property PlayedStatus As ItemPlayStateEnum
        Get
            Return mPlayState
        End Get
        Set(ByVal value As ItemPlayStateEnum)
            mPlayState = value
        End Set
    End Property

    Property IsLocked As Boolean
        Get
            Return mIsLocked
        End Get
        Set(ByVal value As Boolean)
            mIsLocked = value
        End Set
    End Property

    Property IsPlaying As Boolean
        Get
            Return mIsPlaying
        End Get
        Set(ByVal value As Boolean)
            mIsPlaying = value
        End Set
    End Property

    Property IsSelected As Boolean
        Get
            Return mIsSelected
        End Get
        Set(ByVal value As Boolean)
            mIsSelected = value
        End Set
    End Property

    Property Title As String
        Get
            ' Only the Environment.NewLine sequence is removed; on Windows, "A" & vbCrLf & "B"
            ' reads back as "AB", while a lone line feed stays.
            If Not String.IsNullOrEmpty(mTitle) Then
                Return mTitle.Replace(Environment.NewLine, "")
            Else
                Return ""
            End If
        End Get
        Set(ByVal value As String)
            ' Stores the raw value, Nothing included; the getter turns Nothing into "".
            mTitle = value
        End Set
    End Property

    Property Artist As String
        Get
            If Not String.IsNullOrEmpty(mArtist) Then
                ' Same rule as Title: Nothing or "" reads back as "", and NewLine sequences are
                ' removed.
                Return mArtist.Replace(Environment.NewLine, "")
            Else
                Return ""
            End If
        End Get
        Set(ByVal value As String)
            mArtist = value
        End Set
    End Property

    Property Type As ItemTypeEnum
        Get
            Return mType
        End Get
        Set(ByVal value As ItemTypeEnum)
            mType = value
        End Set
    End Property

End Class
