' Holds the state of one drag in the schedule view. It records whether an existing item is being
' moved or a new one inserted, which item or new media or playlist is involved, the target time
' and index, and the mouse points where the drag began and where it is now. It contains no logic;
' callers set and read these values between the start and the drop of a drag.
Imports System.Drawing

Public Class UIDrag

    Public Enum DragAction
        Move = 1
        Insert = 2
    End Enum

    ''' <summary>
    ''' Fractional like IndexInHour and ItemTimeDescriptor.NewIndex, while HourIndex is a whole
    ''' number.
    ''' </summary>
    Public Property NewHourIndex As Double
    Public Property HourIndex As Integer
    Private mExistingItem As AutoPlayerItem
    ''' <summary>
    ''' Held as a string, while AutoPlayerItem.MediaItemIds holds integers, so a conversion is
    ''' needed when an item is created from it.
    ''' </summary>
    Private mNewMediaId As String
    Private mPadFilename As String
    ''' <summary>
    ''' Bundles the target start, start type and index into one value.
    ''' </summary>
    Private mDestinationTime As AutoPlayerItemTime.ItemTimeDescriptor
    Private mAction As DragAction
    Private mItemType As AutoPlayerItem.ItemTypeEnum
    Private mUIPoint As Point
    Private mUIDragStart As Point
    Public Property UIDragStart As Point
        Get
            Return mUIDragStart
        End Get
        Set(value As Point)
            mUIDragStart = value
        End Set
    End Property


    Public Property UIPoint As Point
        Get
            Return mUIPoint
        End Get
        Set(value As Point)
            mUIPoint = value
        End Set
    End Property

    ''' <summary>
    ''' Writes the same field as the ScheduleItem setter.
    ''' </summary>
    Public Sub SetScheduleItem(ByRef item As AutoPlayerItem)
        mExistingItem = item
    End Sub
    ''' <summary>
    ''' The same item as SetScheduleItem sets.
    ''' </summary>
    Public Property ScheduleItem As AutoPlayerItem
        Get
            Return mExistingItem
        End Get
        Set(value As AutoPlayerItem)
            mExistingItem = value
        End Set
    End Property

    Public Property MediaId As String
        Get
            Return mNewMediaId
        End Get
        Set(value As String)
            mNewMediaId = value
        End Set
    End Property

    Public Property PadFilename As String
        Get
            Return mPadFilename
        End Get
        Set(value As String)
            mPadFilename = value
        End Set
    End Property

    Public Property DestinationTime As AutoPlayerItemTime.ItemTimeDescriptor
        Get
            Return mDestinationTime
        End Get
        Set(value As AutoPlayerItemTime.ItemTimeDescriptor)
            mDestinationTime = value
        End Set
    End Property

    Public Property Action As DragAction
        Get
            Return mAction
        End Get
        Set(value As DragAction)
            mAction = value
        End Set
    End Property

    Public Property ItemType As AutoPlayerItem.ItemTypeEnum
        Get
            Return mItemType
        End Get
        Set(value As AutoPlayerItem.ItemTypeEnum)
            mItemType = value
        End Set
    End Property

End Class
