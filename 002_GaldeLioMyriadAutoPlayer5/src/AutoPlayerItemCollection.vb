Imports System.Collections.Specialized
Imports System.IO
Imports GaldeLio.MyriadMediaEngineCore5

''' <summary>
''' The week's schedule. Week order is by hour in the week, then by index in the hour: the day
''' indexer gives a day's items in that order, which the week view stacks top to bottom. Within an
''' hour a PinToPrevious item starts where the item before it ends; a Fixed item keeps its time.
''' The engine reads the schedule from its timer thread, so every read works on a snapshot.
''' </summary>
Public Class AutoPlayerItemCollection
    Implements IEnumerable(Of AutoPlayerItem)

    Public Event CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
    Public Event ItemAdded(sender As Object, e As NotifyCollectionChangedEventArgs)
    Public Event ItemRemoved(sender As Object, e As NotifyCollectionChangedEventArgs)

    Private ReadOnly mItems As New List(Of AutoPlayerItem)

    Private Function InWeekOrder() As List(Of AutoPlayerItem)
        SyncLock mItems
            Return mItems.OrderBy(Function(i) i.StartTime.HourInWeek).ThenBy(Function(i) i.StartTime.IndexInHour).ThenBy(Function(i) i.StartTime.SecondInWeek).ToList()
        End SyncLock
    End Function

    Public Function GetEnumerator() As IEnumerator(Of AutoPlayerItem) Implements IEnumerable(Of AutoPlayerItem).GetEnumerator
        Return InWeekOrder().GetEnumerator()
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

    ''' <summary>The items of one day, 0 being the culture's first day of the week.</summary>
    Default Public ReadOnly Property Item(day As Integer) As List(Of AutoPlayerItem)
        Get
            Return InWeekOrder().Where(Function(i) i.StartTime.DayOfWeek = day).ToList()
        End Get
    End Property

    Public Sub Add(item As AutoPlayerItem)
        SyncLock mItems
            mItems.Add(item)
        End SyncLock
        RaiseEvent ItemAdded(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, item))
    End Sub

    Public Function Remove(item As AutoPlayerItem) As Boolean
        SyncLock mItems
            If Not mItems.Remove(item) Then Return False
        End SyncLock
        RaiseEvent ItemRemoved(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, item))
        Return True
    End Function

    Public Sub Clear()
        SyncLock mItems
            mItems.Clear()
        End SyncLock
        RaiseEvent CollectionChanged(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
    End Sub

    Private Shared Function EndSecond(item As AutoPlayerItem) As Double
        Return item.StartTime.SecondInWeek + item.Duration.TotalSeconds
    End Function

    ''' <summary>Marks every item whose time overlaps another item's.</summary>
    Public Sub CheckForCollisions()
        Dim byStart As List(Of AutoPlayerItem) = InWeekOrder().OrderBy(Function(i) i.StartTime.SecondInWeek).ToList()
        byStart.ForEach(Sub(i) i.HasTimeClash = False)
        For first As Integer = 0 To byStart.Count - 2
            For second As Integer = first + 1 To byStart.Count - 1
                If byStart(second).StartTime.SecondInWeek >= EndSecond(byStart(first)) Then Exit For
                byStart(first).HasTimeClash = True
                byStart(second).HasTimeClash = True
            Next
        Next
    End Sub

    ''' <summary>
    ''' The pinned followers (items of one hour, in order) follow on from startSecond, each where the
    ''' one before it ends, up to the next Fixed item.
    ''' </summary>
    Private Shared Sub FollowOn(followers As List(Of AutoPlayerItem), startSecond As Double)
        For Each follower As AutoPlayerItem In followers
            If follower.StartTime.Type = AutoPlayerItemTime.ItemStartType.Fixed Then Exit For
            follower.StartTime.SecondInWeek = CInt(startSecond)
            startSecond = EndSecond(follower)
        Next
    End Sub

    Private Function HourItems(hourInWeek As Integer) As List(Of AutoPlayerItem)
        Return InWeekOrder().Where(Function(i) i.StartTime.HourInWeek = hourInWeek).ToList()
    End Function

    ''' <summary>Closes the gap a removed item leaves: the pinned items after it move up to its start.</summary>
    Public Sub RepositionItemsAfterDelete(item As AutoPlayerItem)
        Dim followers = HourItems(item.StartTime.HourInWeek).Where(Function(i) i.StartTime.IndexInHour > item.StartTime.IndexInHour).ToList()
        FollowOn(followers, item.StartTime.SecondInWeek)
    End Sub

    ''' <summary>
    ''' The item that plays after current in week order, wrapping to next week. With Nothing, the next
    ''' one from now: the first item not played yet whose time has not passed, else the week's first.
    ''' </summary>
    Public Function GetNextItem(current As AutoPlayerItem) As AutoPlayerItem
        Dim ordered As List(Of AutoPlayerItem) = InWeekOrder()
        If ordered.Count = 0 Then Return Nothing
        Dim position As Integer = ordered.IndexOf(current)
        If current IsNot Nothing AndAlso position >= 0 Then Return ordered((position + 1) Mod ordered.Count)
        Dim nowSecond As Integer = SecondInWeek(Date.Now)
        Return If(ordered.FirstOrDefault(Function(i) i.PlayedStatus <> AutoPlayerItem.ItemPlayStateEnum.Played AndAlso EndSecond(i) > nowSecond), ordered(0))
    End Function

    Public Function GetTodaysItems() As List(Of AutoPlayerItem)
        Return Me(SecondInWeek(Date.Now) \ 86400)
    End Function

    ''' <summary>Reads titles, artists, durations and playlists' items again from the database.</summary>
    Public Function ReadMediaItemsAsync() As Task
        Return Task.Run(Sub()
                            For Each item As AutoPlayerItem In InWeekOrder()
                                If item.Type = AutoPlayerItem.ItemTypeEnum.MediaItemPlaylist Then
                                    If CheckFileExists(item.PadFilename) Then ReadPlaylist(item)
                                ElseIf item.MediaItemIds.Count > 0 Then
                                    Dim media As MediaItem = MyriadDatabase.Media.ReadItem(item.MediaItemIds(0), True)
                                    If media IsNot Nothing AndAlso media.HasLength Then
                                        item.Title = media.ItemTitle
                                        item.Artist = media.ArtistNames
                                        item.Duration = media.MediaLength.Length
                                    End If
                                End If
                            Next
                        End Sub)
    End Function

    ''' <summary>A playlist's items are the media ids at the start of its non-blank lines.</summary>
    Private Shared Sub ReadPlaylist(item As AutoPlayerItem)
        Dim ids As New List(Of Integer)
        Dim length As TimeSpan = TimeSpan.Zero
        For Each line As String In File.ReadAllLines(item.PadFilename).Where(Function(l) l.Trim().Length > 0)
            Dim media As MediaItem = MyriadDatabase.Media.ReadItem(CInt(Val(line.Split(","c)(0))), True)
            If media IsNot Nothing Then
                ids.Add(media.MediaId)
                length += media.MediaLength.Length
            End If
        Next
        item.MediaItemIds.Clear()
        item.MediaItemIds.AddRange(ids)
        item.Duration = length
    End Sub

    ''' <summary>
    ''' Puts the item at the destination: the items of that hour from its index on move one index
    ''' down, and the pinned ones among them follow on from the item's end.
    ''' </summary>
    Private Sub Place(item As AutoPlayerItem, destination As AutoPlayerItemTime.ItemTimeDescriptor)
        item.StartTime = New AutoPlayerItemTime With {.SecondInWeek = CInt(destination.StartTime.TotalSeconds), .Type = destination.StartType, .IndexInHour = destination.NewIndex}
        Dim followers As List(Of AutoPlayerItem) = HourItems(item.StartTime.HourInWeek).Where(Function(i) i.StartTime.IndexInHour >= destination.NewIndex).ToList()
        followers.ForEach(Sub(i) i.StartTime.IndexInHour += 1)
        FollowOn(followers, EndSecond(item))
        SyncLock mItems
            mItems.Add(item)
        End SyncLock
    End Sub

    ''' <summary>Inserts a new media item or playlist, read from the database, at the drag's destination.</summary>
    Public Async Function InsertItemAsync(drag As UIDrag) As Task
        Dim item As New AutoPlayerItem With {.Type = drag.ItemType}
        Await Task.Run(Sub()
                           If drag.ItemType = AutoPlayerItem.ItemTypeEnum.MediaItemPlaylist Then
                               item.PadFilename = drag.PadFilename
                               item.Title = "Playlist: " & Path.GetFileNameWithoutExtension(drag.PadFilename)
                               ReadPlaylist(item)
                           Else
                               Dim media As MediaItem = MyriadDatabase.Media.ReadItem(CInt(Val(drag.MediaId)), False)
                               If media Is Nothing Then Throw New InvalidOperationException("Media Item " & drag.MediaId & " was not found.")
                               item.MediaItemIds.Add(media.MediaId)
                               item.Title = media.ItemTitle
                               item.Artist = media.ArtistNames
                               item.Duration = media.MediaLength.Length
                           End If
                       End Sub)
        Place(item, drag.DestinationTime)
        RaiseEvent CollectionChanged(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
    End Function

    ''' <summary>Moves the dragged schedule item to the drag's destination, closing the gap it leaves.</summary>
    Public Function MoveItemAsync(drag As UIDrag) As Task
        Dim item As AutoPlayerItem = drag.ScheduleItem
        SyncLock mItems
            mItems.Remove(item)
        End SyncLock
        RepositionItemsAfterDelete(item)
        Place(item, drag.DestinationTime)
        RaiseEvent CollectionChanged(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
        Return Task.CompletedTask
    End Function

End Class
