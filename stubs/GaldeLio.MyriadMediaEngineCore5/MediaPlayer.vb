' Stand-in for the maker's media players. A player is a device: this one plays no audio. It keeps
' the state a player keeps, advances the position with real elapsed time, fades the volume, and
' raises the events a player raises. The engine's time display timer (Timer_Timer) moves it on.
Imports System.Threading
Imports GaldeLio.Multimedia5
Imports GaldeLio.MyriadMediaEngineCore5.PlayHistory

Public Structure LevelsStructure
    Public LeftLevel As Single
    Public RightLevel As Single
End Structure

Public Class MediaPlayerState

    ''' <summary>Closed is 0: a player with nothing loaded reads as False.</summary>
    Public Enum StatusEnum
        Closed = 0
        Cued = 1
        Playing = 2
        Paused = 3
    End Enum

    Public Enum VolumeChangeReasonEnum
        User = 0
        Fade = 1
    End Enum

    Public Class PlayerEventArgs
        Inherits EventArgs

        Public Enum ActionEnum
            None
            CuedItem
            StartedPlayingItem
            PausedItem
            PlayingNextItem
            ClosedItem
        End Enum

        Public Enum ActionSourceEnum
            Unknown
        End Enum

        Public ReadOnly Property Action As ActionEnum

        Public Sub New(action As ActionEnum)
            Me.Action = action
        End Sub
    End Class

    Public Class PlayerListItemChangedEventArgs
        Inherits PlayerEventArgs

        Public ReadOnly Property NewListItem As MediaListItem

        Public Sub New(newListItem As MediaListItem)
            MyBase.New(ActionEnum.PlayingNextItem)
            Me.NewListItem = newListItem
        End Sub
    End Class

    Private ReadOnly mClock As New Stopwatch
    Private mPlayedBefore As TimeSpan

    Public Property Status As StatusEnum
    Public Property MediaItem As MediaItem

    ''' <summary>How long the loaded item (for a list: the whole list) has played.</summary>
    Public ReadOnly Property PlayedTimeActual As TimeSpan
        Get
            Return mPlayedBefore + mClock.Elapsed
        End Get
    End Property

    Friend Sub Load(item As MediaItem)
        mClock.Reset()
        mPlayedBefore = TimeSpan.Zero
        MediaItem = item
        Status = If(item Is Nothing, StatusEnum.Closed, StatusEnum.Cued)
    End Sub

    Friend Sub Run(playing As Boolean)
        If playing Then mClock.Start() Else mClock.Stop()
        Status = If(playing, StatusEnum.Playing, StatusEnum.Paused)
    End Sub

End Class

Public MustInherit Class MediaPlayerBase

    Public Event ActionEvent(sender As MediaPlayerBase, e As MediaPlayerState.PlayerEventArgs)
    Public Event MediaItemChangedEvent(sender As MediaPlayerBase, newMediaItem As MediaItem)
    Public Event CurrentLevelsChanged(sender As MediaPlayerBase, levels As LevelsStructure)
    Public Event ActualPositionChangedEvent(sender As MediaPlayerBase, e As AudioPlayer.PositionChangedEventArgs)

    Public ReadOnly Property State As New MediaPlayerState

    Protected Sub OnAction(e As MediaPlayerState.PlayerEventArgs)
        RaiseEvent ActionEvent(Me, e)
        If TypeOf e Is MediaPlayerState.PlayerListItemChangedEventArgs Then RaiseEvent MediaItemChangedEvent(Me, State.MediaItem)
    End Sub

    Protected Sub OnPosition(level As Single)
        RaiseEvent ActualPositionChangedEvent(Me, New AudioPlayer.PositionChangedEventArgs With {.Position = State.PlayedTimeActual})
        RaiseEvent CurrentLevelsChanged(Me, New LevelsStructure With {.LeftLevel = level, .RightLevel = level})
    End Sub

End Class

Public Class MediaPlayerLocal
    Inherits MediaPlayerBase

    Private Shared ReadOnly mLivePlayers As New List(Of MediaPlayerLocal)
    Private Shared ReadOnly mTickLock As New Object
    Private ReadOnly mLock As New Object
    Private mList As MediaList
    Private mListIndex As Integer
    ''' <summary>List position at which the current list item began.</summary>
    Private mItemStart As TimeSpan

    ''' <summary>0 to 100.</summary>
    Public Property CurrentVolume As Single = 100

    Public Sub InitialisePlayer(playerNumber As Integer, settings As MediaEngineSettings.PlayerSettings, contentType As MediaItem.ContentTypesEnum, volume As Integer, smoothStream As SmoothStream5.SmoothStreamSettings)
        CurrentVolume = volume
        SyncLock mLivePlayers
            mLivePlayers.Add(Me)
        End SyncLock
    End Sub

    Public Function CueItemAsync(item As MediaItem, owner As Object) As Task(Of Boolean)
        Return Task.FromResult(Cue(item, Nothing))
    End Function

    Public Function CueListAsync(list As MediaList, owner As Object) As Task(Of Boolean)
        Return Task.FromResult(list.Items.Count > 0 AndAlso Cue(list.Items(0).MediaItem, list))
    End Function

    Private Function Cue(item As MediaItem, list As MediaList) As Boolean
        SyncLock mLock
            If State.Status <> MediaPlayerState.StatusEnum.Closed Then Return False
            State.Load(item)
            mList = list
            mListIndex = 0
            mItemStart = TimeSpan.Zero
        End SyncLock
        OnAction(New MediaPlayerState.PlayerEventArgs(MediaPlayerState.PlayerEventArgs.ActionEnum.CuedItem))
        Return True
    End Function

    Public Function PlayAsync(source As MediaPlayerState.PlayerEventArgs.ActionSourceEnum) As Task(Of Boolean)
        Dim firstOfList As MediaListItem = Nothing
        SyncLock mLock
            Select Case State.Status
                Case MediaPlayerState.StatusEnum.Cued
                    If mList IsNot Nothing Then firstOfList = mList.Items(0)
                Case MediaPlayerState.StatusEnum.Paused
                Case Else
                    Return Task.FromResult(False)
            End Select
            State.Run(True)
        End SyncLock
        OnAction(New MediaPlayerState.PlayerEventArgs(MediaPlayerState.PlayerEventArgs.ActionEnum.StartedPlayingItem))
        If firstOfList IsNot Nothing Then OnAction(New MediaPlayerState.PlayerListItemChangedEventArgs(firstOfList))
        Return Task.FromResult(True)
    End Function

    Public Function PauseAsync(source As MediaPlayerState.PlayerEventArgs.ActionSourceEnum) As Task(Of Boolean)
        SyncLock mLock
            If State.Status <> MediaPlayerState.StatusEnum.Playing Then Return Task.FromResult(False)
            State.Run(False)
        End SyncLock
        OnAction(New MediaPlayerState.PlayerEventArgs(MediaPlayerState.PlayerEventArgs.ActionEnum.PausedItem))
        Return Task.FromResult(True)
    End Function

    Public Function CloseAsync(source As MediaPlayerState.PlayerEventArgs.ActionSourceEnum) As Task(Of Boolean)
        Return Task.FromResult(Close())
    End Function

    ''' <summary>Ramps CurrentVolume to the target (-1: silence) over the duration, then closes.</summary>
    Public Async Function FadeAsync(startPosition As TimeSpan, duration As TimeSpan, targetVolume As Single, reason As MediaPlayerState.VolumeChangeReasonEnum) As Task(Of Boolean)
        Dim startVolume As Single = CurrentVolume
        Dim target As Single = Math.Max(targetVolume, 0)
        Dim clock As Stopwatch = Stopwatch.StartNew()
        While clock.Elapsed < duration AndAlso State.Status <> MediaPlayerState.StatusEnum.Closed
            CurrentVolume = CSng(startVolume + (target - startVolume) * clock.Elapsed.Ticks / duration.Ticks)
            Await Task.Delay(50)
        End While
        CurrentVolume = target
        Return Close()
    End Function

    Public Function TerminatePlayerAsync() As Task
        Close()
        SyncLock mLivePlayers
            mLivePlayers.Remove(Me)
        End SyncLock
        Return Task.CompletedTask
    End Function

    Private Function Close() As Boolean
        SyncLock mLock
            If State.Status = MediaPlayerState.StatusEnum.Closed Then Return False
            LogPlay(State.PlayedTimeActual - mItemStart)
            State.Load(Nothing)
            mList = Nothing
        End SyncLock
        OnAction(New MediaPlayerState.PlayerEventArgs(MediaPlayerState.PlayerEventArgs.ActionEnum.ClosedItem))
        OnAction(New MediaPlayerState.PlayerEventArgs(MediaPlayerState.PlayerEventArgs.ActionEnum.None))
        Return True
    End Function

    Private Sub LogPlay(playedLength As TimeSpan)
        If playedLength <= TimeSpan.Zero Then Return
        MediaEngine.Current?.AddPlayLog(New PlayLogItem With {
            .MediaId = State.MediaItem.MediaId, .ItemTitle = State.MediaItem.ItemTitle, .ArtistNames = State.MediaItem.ArtistNames,
            .PlayedDateTimeUtc = Date.UtcNow - playedLength, .PlayedLength = playedLength})
    End Sub

    ''' <summary>Moves the position on: the next list item, or the close at the end of the item.</summary>
    Private Sub Tick()
        Dim nextItem As MediaListItem = Nothing
        Dim ended As Boolean
        SyncLock mLock
            If State.Status <> MediaPlayerState.StatusEnum.Playing Then Return
            Dim itemEnd As TimeSpan = mItemStart + State.MediaItem.MediaLength.Length
            If State.PlayedTimeActual >= itemEnd Then
                If mList IsNot Nothing AndAlso mListIndex < mList.Items.Count - 1 Then
                    LogPlay(itemEnd - mItemStart)
                    mListIndex += 1
                    mItemStart = itemEnd
                    nextItem = mList.Items(mListIndex)
                    State.MediaItem = nextItem.MediaItem
                Else
                    ended = True
                End If
            End If
        End SyncLock
        If ended Then
            Close()
            Return
        End If
        If nextItem IsNot Nothing Then OnAction(New MediaPlayerState.PlayerListItemChangedEventArgs(nextItem))
        OnPosition(CurrentVolume)
    End Sub

    Private Shared Function LivePlayers() As List(Of MediaPlayerLocal)
        SyncLock mLivePlayers
            Return mLivePlayers.ToList()
        End SyncLock
    End Function

    Friend Shared Function TerminateAllAsync() As Task
        Return Task.WhenAll(LivePlayers().Select(Function(p) p.TerminatePlayerAsync()))
    End Function

    ''' <summary>Called by the engine's timer; while one tick still runs, the next is skipped.</summary>
    Friend Shared Sub TickAll()
        If Not Monitor.TryEnter(mTickLock) Then Return
        Try
            LivePlayers().ForEach(Sub(p) p.Tick())
        Finally
            Monitor.Exit(mTickLock)
        End Try
    End Sub

End Class
