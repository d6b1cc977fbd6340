' Runs a schedule-driven audio player. A 100 ms timer calls EngineTick, which compares the
' schedule's next item with the current second of the week and then cues, plays, closes or fades
' the shared media player. Player action events come back through mPlayer_ActionEvent, which
' updates State, CurrentItem and the played flags and raises the engine's own item events. Setting
' CurrentItem or NextItem refreshes the bound texts, the now-playing image and an HTML now-playing
' file built from a template. InitialiseAudioDirectories sets mPlayer and the fade length that the
' tick relies on, so it has to run before Start.
Imports GaldeLio.MyriadMediaEngineCore5
Imports GaldeLio.MyriadDatabaseCore5
Imports GaldeLio.MyriadPlayoutCore5
Imports GaldeLio.Multimedia5
Imports GaldeLio.SmoothStream5
Imports System.ComponentModel
Imports System.Drawing
Imports System.IO
Imports System.Threading
Imports System.Windows.Threading
Imports BR = GaldeLio.Common5.General
Imports System.Text.RegularExpressions

''' <summary>
''' Implements INotifyPropertyChanged so a UI can bind to the text, flag, image and state
''' properties. Implements IDisposable so the timer can be stopped and an in-progress tick waited
''' for.
''' </summary>
Public Class AutoPlayerEngine
    Implements IDisposable
    Implements INotifyPropertyChanged


    Public Event PropertyChanged As PropertyChangedEventHandler _
       Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' ItemStarted fires when the player starts an item. ListItemStarted fires on each playlist
    ''' entry change and whenever the player reports a new media item.
    ''' </summary>
    Public Event ItemStarted(sender As Object, e As PlayListItemEventArgs)
    Public Event ListItemStarted(sender As Object, e As PlayListItemEventArgs)
    Public Event LevelChanged(sender As Object, e As LevelChangedEventArgs)
    Public Event ItemEnded(sender As Object, e As PlayListItemEventArgs)
    Public Event ItemPaused(sender As Object, e As PlayListItemEventArgs)
    Public Event PositionChanged(sender As Object, e As EventArgs)

    ''' <summary>
    ''' Item is Protected Friend, so only this assembly or derived classes can read it. The ByRef
    ''' parameter only stores the reference.
    ''' </summary>
    Public Class PlayListItemEventArgs : Inherits EventArgs
        Protected Friend Item As AutoPlayerItem
        Public Sub New(ByRef oItem As AutoPlayerItem)
            Item = oItem
        End Sub
    End Class

    ''' <summary>
    ''' Carries the left and right levels taken directly from the player's LevelsStructure.
    ''' </summary>
    Public Class LevelChangedEventArgs : Inherits EventArgs
        Protected Friend Left As Single
        Protected Friend Right As Single
        Public Sub New(ByRef fLeft As Single, ByRef fRight As Single)
            Left = fLeft
            Right = fRight
        End Sub
    End Class
    ''' <summary>The UI thread's context, which PropertyChanged is raised on.</summary>
    Public Property Dispatcher As SynchronizationContext
    ''' <summary>
    ''' Set once a tick starts a fade-out toward a fixed-start item, so later ticks don't start it
    ''' again. It is cleared only when the player reports ActionEnum.None.
    ''' </summary>
    Private mbFading As Boolean

#Region " Properties "

    Public Enum ReturnCodeEnum
        OK
        InvalidOperation
        InvalidParameter
        ItemOrItemsNotFound
        OperationFailed
        SomeErrorsOccurred
        PlayoutSystemError
    End Enum

#End Region

    ''' <summary>
    ''' Set only from mPlayer_ActionEvent, following the actions the player reports. EngineTick
    ''' branches on this value.
    ''' </summary>
    Public Enum PlayerStateEnum
        Idle
        Playing
        Paused
        Cued
    End Enum

    ''' <summary>
    ''' The member names are compared with the uppercased tag text, so the names themselves are the
    ''' tag syntax. The numeric values play no part in matching.
    ''' </summary>
    Public Enum OcpTagsEnum
        OCP_NOW_ITEMTITLE = 1
        OCP_NOW_ARTISTNAMES = 2
        OCP_NOW_PICTUREFILENAME = 3
    End Enum

    ''' <summary>
    ''' Stays Nothing until InitialiseAudioDirectories assigns it. WithEvents wires the Handles
    ''' methods below at that point.
    ''' </summary>
    Private WithEvents mPlayer As MediaPlayerLocal
    Private WithEvents mMediaEngine As MediaEngine
    Private mCurrentImage As Image = My.Resources.ImageResources.NoImage
    Private ReadOnly mPlayTimer As Timers.Timer
    ''' <summary>
    ''' Reset while a tick runs and Set when the tick ends, so Dispose can wait for a running tick.
    ''' It starts signalled, so no wait occurs when no tick has run.
    ''' </summary>
    Private ReadOnly mTimerEvent As ManualResetEvent
    Private mCurrentItem As AutoPlayerItem
    Private mNextItem As AutoPlayerItem
    ''' <summary>
    ''' Copied from the last started item's StartTime. The Idle branch of EngineTick lets a
    ''' PinToPrevious item start only when this index is above zero.
    ''' </summary>
    Private mLastItemIndex As Integer
    ''' <summary>
    ''' Hour-in-week of the last started item, seeded from the clock in the constructor. A
    ''' PinToPrevious item must fall in this same hour to start.
    ''' </summary>
    Private mCurrentHour As Integer
    ''' <summary>
    ''' Reapplied to the player after each cue in EngineTick.
    ''' </summary>
    Private _Volume As Single = 100
    ''' <summary>
    ''' Player played time recorded at the moment a playlist moved to its next entry. TimePlayed
    ''' subtracts it so that playlist time counts from the current entry.
    ''' </summary>
    Private mTimePlayed As TimeSpan = TimeSpan.Zero
    ''' <summary>
    ''' Read from station settings during initialisation. It widens the window before a fixed start
    ''' in which a fade begins.
    ''' </summary>
    Private _FadeLength As TimeSpan
    Private _CanPlay As Boolean
    Private _CanEject As Boolean
    Private _NowPlayingText As String = String.Empty
    Private _NextToPlayText As String = String.Empty
    Private _State As PlayerStateEnum = PlayerStateEnum.Idle
    Private disposedValue As Boolean


    ''' <summary>
    ''' Binds mPlayer, then makes sure the base, Schedule and NowPlaying directories exist. The
    ''' first directory that cannot be created shows a message box and returns OperationFailed. It
    ''' then copies the template, saves settings and reads the fade length. Any other exception
    ''' returns PlayoutSystemError.
    ''' </summary>
    Public Function InitialiseAudioDirectories() As ReturnCodeEnum
        EnterMethod()

        Try

            mPlayer = MediaPlayer
            Dim sBaseDDF As String = MyriadDatabase.FileLocations.AutoPlayer
            Dim sDir As String = sBaseDDF
            If My.Computer.FileSystem.DirectoryExists(sDir) = False Then
                Append("Creating AutoPlayer directory", DebugMode.Normal, DebugIndent.None)
                Try
                    Directory.CreateDirectory(sDir)
                Catch ex As Exception
                    MsgBox("Myriad AutoPlayer could not create the required directory:" & StrDup(2, Environment.NewLine) & sDir & StrDup(2, Environment.NewLine) & "Please create this directory to use Myriad AutoPlayer.", vbCritical)
                    ExitMethod()
                    Return ReturnCodeEnum.OperationFailed
                End Try
            End If

            sDir = Path.Combine(sBaseDDF, "Schedule")
            If My.Computer.FileSystem.DirectoryExists(sDir) = False Then
                Append("Creating Schedule directory", DebugMode.Normal, DebugIndent.None)
                Try
                    Directory.CreateDirectory(sDir)
                Catch ex As Exception
                    MsgBox("Myriad AutoPlayer could not create the required directory:" & StrDup(2, Environment.NewLine) & sDir & StrDup(2, Environment.NewLine) & "Please create this directory to use Myriad AutoPlayer.", vbCritical)
                    ExitMethod()
                    Return ReturnCodeEnum.OperationFailed
                End Try
            End If

            sDir = Path.Combine(sBaseDDF, "NowPlaying")
            If My.Computer.FileSystem.DirectoryExists(sDir) = False Then
                Append("Creating Now Playing directory", DebugMode.Normal, DebugIndent.None)
                Try
                    Directory.CreateDirectory(sDir)
                Catch ex As Exception
                    MsgBox("Myriad AutoPlayer could not create the required directory:" & StrDup(2, Environment.NewLine) & sDir & StrDup(2, Environment.NewLine) & "Please create this directory to use Myriad AutoPlayer.", vbCritical)
                    ExitMethod()
                    Return ReturnCodeEnum.OperationFailed
                End Try
            End If

            ' Must come after the NowPlaying directory is created, because CopyNowPlayingTemplate
            ' does nothing when that directory is missing.
            CopyNowPlayingTemplate()

            ' A failure to save settings is ignored and does not stop initialisation.
            Try
                My.Settings.Save()
            Catch
            End Try

            ' The station settings of shared playout log 0 supply the fade duration used by
            ' EngineTick's fade window.
            _FadeLength = MyriadDatabase.GetSharedPlayoutLog(0, True).StationSettings.Qae.PlayerFadeDuration
            ' Returns through the function name, so ExitMethod at the end still runs.
            InitialiseAudioDirectories = ReturnCodeEnum.OK

        Catch ex As Exception
            InitialiseAudioDirectories = ReturnCodeEnum.PlayoutSystemError
            Append("InitialiseAudioEngine Error: " & ex.Message, DebugMode.Normal, DebugIndent.None)
        End Try

        ExitMethod()
    End Function

    ''' <summary>
    ''' Copies template.htm from the application folder into NowPlaying. CopyFile without overwrite
    ''' throws when the target exists, and that error is swallowed, so an existing template is kept.
    ''' </summary>
    Private Sub CopyNowPlayingTemplate()
        Dim sTemplate As String = Path.Combine(My.Application.Info.DirectoryPath, "template.htm")
        If CheckFileExists(sTemplate) = True Then
            Dim sDir As String = Path.Combine(MyriadDatabase.FileLocations.AutoPlayer, "NowPlaying")
            If My.Computer.FileSystem.DirectoryExists(sDir) = True Then
                sDir = Path.Combine(sDir, "template.htm")
                Try
                    My.Computer.FileSystem.CopyFile(sTemplate, sDir)
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

    Public Property CurrentImage As Image
        Get
            Return mCurrentImage
        End Get
        Set(value As Image)
            ' Disposes the old image before storing the new one, so no one may use the previous
            ' Image after a replacement. Unlike the text setters, there is no equality check, so
            ' every assignment notifies.
            If mCurrentImage IsNot Nothing Then mCurrentImage.Dispose()
            mCurrentImage = value
            ' PropertyChanged is marshalled to the UI thread through Dispatcher because these
            ' setters run on timer and task threads. Dispatcher must be assigned before the engine
            ' starts.
            Dispatcher.Send(Sub() RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("CurrentImage")), Nothing)
        End Set
    End Property

    Public Property NowPlayingText As String
        Get
            Return _NowPlayingText
        End Get
        Set(value As String)
            ' Returning on an unchanged value avoids a redundant cross-thread notification.
            ' CanPlay, CanEject and State follow the same rule.
            If value = _NowPlayingText Then Return
            _NowPlayingText = value

            Dispatcher.Send(Sub() RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("NowPlayingText")), Nothing)
        End Set
    End Property

    Public Property NextToPlayText As String
        Get
            Return _NextToPlayText
        End Get
        Set(value As String)
            If value = _NextToPlayText Then Return
            _NextToPlayText = value

            Dispatcher.Send(Sub() RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("NextToPlayText")), Nothing)
        End Set
    End Property

    Public Property CanPlay As Boolean
        Get
            Return _CanPlay
        End Get
        Set(value As Boolean)
            If value = _CanPlay Then Return
            _CanPlay = value

            Dispatcher.Send(Sub() RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("CanPlay")), Nothing)
        End Set
    End Property

    Public Property CanEject As Boolean
        Get
            Return _CanEject
        End Get
        Set(value As Boolean)
            If value = _CanEject Then
                Return
            End If

            _CanEject = value

            Dispatcher.Send(Sub() RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("CanEject")), Nothing)
        End Set
    End Property

    ''' <summary>
    ''' Clearing CurrentItem blanks the texts, disables Play and Eject, and loads the placeholder
    ''' image before the timer starts. The tick then restarts the timer itself.
    ''' </summary>
    Public Function Start() As ReturnCodeEnum

        CurrentItem = Nothing
        Try
            mPlayTimer.Start()
            Return ReturnCodeEnum.OK

        Catch ex As Exception
            Return ReturnCodeEnum.OperationFailed

        End Try
    End Function

    ''' <summary>
    ''' The value is stored even before a player exists. The player volume and the PropertyChanged
    ''' event happen only once mPlayer is set, and this event is raised on the caller's thread
    ''' rather than through Dispatcher.
    ''' </summary>
    <Bindable(True)>
    Public Property Volume As Integer
        Get
            Return _Volume
        End Get
        Set(value As Integer)
            If value = _Volume Then Return

            _Volume = value
            If Not mPlayer Is Nothing Then
                mPlayer.CurrentVolume = _Volume
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Volume"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Both terms come from the player's current media item, so for a playlist this is that entry's
    ''' length minus the time played within it.
    ''' </summary>
    Public ReadOnly Property TimeRemaining As TimeSpan
        Get
            Return TotalLength - TimePlayed
        End Get
    End Property

    ''' <summary>
    ''' A single media item reports the player's played time directly. A playlist subtracts
    ''' mTimePlayed: for example, 130 s played with the entry starting at 100 s gives 30 s. Any
    ''' exception, such as no player yet, yields zero.
    ''' </summary>
    Public ReadOnly Property TimePlayed As TimeSpan
        Get
            Try
                If CurrentItem Is Nothing Then
                    Return TimeSpan.Zero
                ElseIf CurrentItem.Type = AutoPlayerItem.ItemTypeEnum.MediaItem Then
                    Return mPlayer.State.PlayedTimeActual
                Else
                    Return mPlayer.State.PlayedTimeActual - mTimePlayed
                End If

            Catch ex As Exception
                Return TimeSpan.Zero
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Zero whenever the player or its current media item can't be reached, because the failing
    ''' chain is caught.
    ''' </summary>
    Public ReadOnly Property TotalLength As TimeSpan
        Get
            Try
                Return mPlayer.State.MediaItem.MediaLength.Length
            Catch ex As Exception
                Return TimeSpan.Zero
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The Else arm covers values outside the enum, which are reported as Idle.
    ''' </summary>
    Public ReadOnly Property StateDescription As String
        Get
            Select Case State
                Case PlayerStateEnum.Cued
                    Return "Cued"
                Case PlayerStateEnum.Idle
                    Return "Idle"
                Case PlayerStateEnum.Paused
                    Return "Paused"
                Case PlayerStateEnum.Playing
                    Return "Playing"
                Case Else
                    Return "Idle"
            End Select
        End Get
    End Property

    Public Property State As PlayerStateEnum
        Get
            Return _State
        End Get
        Set(ByVal value As PlayerStateEnum)
            If value = _State Then Return

            _State = value

            ' Both notifications go in one Send, so State and StateDescription bindings update
            ' together.
            Dispatcher.Send(Sub()
                                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("State"))
                                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("StateDescription"))
                            End Sub, Nothing)
        End Set
    End Property

    ''' <summary>
    ''' Creates the 100 ms timer but doesn't start it; Start does that.
    ''' </summary>
    Public Sub New()
        mMediaEngine = MyriadMediaEngine
        mTimerEvent = New ManualResetEvent(True)
        mPlayTimer = New Timers.Timer With {.Interval = 100.0}
        AddHandler mPlayTimer.Elapsed, AddressOf EngineTick

        ' initialise current hour to detect hour change
        mCurrentHour = Int(SecondInWeek(Now) / HOUR_IN_SEC)
    End Sub

    ''' <summary>Replaces OCP tags with corresponding metadata</summary>
    Private Function ReplaceOCPTags(ByRef str As String, item As AutoPlayerItem) As String
        EnterMethod()

        ' Walks the matches from left to right, copying the text between them with 1-based Mid.
        ' Match.Index is 0-based, so Mid(str, pos, Index - pos + 1) stops just before the tag.
        ' Example: in "ab<OCP_X>c" the tag is at index 2, so "ab" is copied. pos then becomes
        ' 2+7+1=10, and the tail from position 10 is "c".
        Dim strOut As String = ""

        ' Matches "<OCP_" in any letter case, followed by everything up to the first ">".
        Dim regOCP As New Regex("(?i)[<][O][C][P][_]([^>]*)[>]")

        Dim matches As MatchCollection = regOCP.Matches(str)
        Dim count As Integer = matches.Count

        ' A nonzero count converts to True.
        If count Then
            Dim pos As Integer = 1
            For i As Integer = 0 To count - 1

                strOut &= Mid(str, pos, matches(i).Index - pos + 1)

                ' Uppercasing and stripping the brackets turns "<ocp_now_itemtitle>" into
                ' "OCP_NOW_ITEMTITLE", which is then compared with the enum member name.
                Dim sTag As String = matches(i).Value.ToUpper.Replace("<", "").Replace(">", "")

                If sTag = OcpTagsEnum.OCP_NOW_ITEMTITLE.ToString Then
                    ' A single media item uses its own title. Other items use the current entry's
                    ' media title and fall back to the item title.
                    If item.Type = AutoPlayerItem.ItemTypeEnum.MediaItem Then
                        strOut &= item.Title
                    Else
                        If item.MediaItem IsNot Nothing Then
                            strOut &= item.MediaItem.ItemTitle
                        Else
                            strOut &= item.Title
                        End If
                    End If
                ElseIf sTag = OcpTagsEnum.OCP_NOW_ARTISTNAMES.ToString Then
                    If item.Type = AutoPlayerItem.ItemTypeEnum.MediaItem Then
                        strOut &= item.Artist
                    Else
                        If item.MediaItem IsNot Nothing Then
                            strOut &= item.MediaItem.ArtistNames
                        Else
                            ' With no media item, the artist tag also falls back to the item's
                            ' title.
                            strOut &= item.Title
                        End If
                    End If
                ElseIf sTag = OcpTagsEnum.OCP_NOW_PICTUREFILENAME.ToString Then
                    ' Gives the fixed image name that CreateNowPlayingFileAsync writes beside
                    ' NowPlaying.htm.
                    strOut &= "NowPlaying.jpg"
                Else
                    ' Unknown tags are copied back unchanged.
                    strOut &= matches(i).Value
                End If

                pos = matches(i).Index + matches(i).Length + 1
            Next
            ' Appends the text after the last match.
            strOut &= Mid(str, matches(count - 1).Index + matches(count - 1).Length + 1)
        Else
            strOut = str
        End If

        ExitMethod("strOut: " & strOut)
        Return strOut
    End Function

    ''' <summary>
    ''' Reference comparison means reassigning the same object does nothing, while an equal clone
    ''' refreshes everything. A non-null item refreshes the text, enables Play and Eject, reloads
    ''' the image and rewrites the HTML file. It also records the item's hour and index for the
    ''' PinToPrevious check.
    ''' </summary>
    Public Property CurrentItem As AutoPlayerItem
        Get
            Return mCurrentItem
        End Get
        Set(value As AutoPlayerItem)
            If Object.ReferenceEquals(value, mCurrentItem) Then Exit Property
            mCurrentItem = value

            If mCurrentItem Is Nothing Then
                NowPlayingText = String.Empty
                CanPlay = False
                CanEject = False
                ' Still reloads the image, which then falls back to NoImage.
                GetCurrentImageAsync()
            Else
                NowPlayingText = GetTitle(mCurrentItem)
                CanPlay = True
                CanEject = True
                GetCurrentImageAsync()
                CreateNowPlayingFileAsync(mCurrentItem)
                mCurrentHour = mCurrentItem.StartTime.HourInWeek
                mLastItemIndex = mCurrentItem.StartTime.IndexInHour
            End If
        End Set
    End Property

    ''' <summary>
    ''' Appends " (Next Week)" when the next start second is earlier than the current second of the
    ''' week, meaning the schedule has wrapped. For example, now at second 600000 and next at 3600
    ''' shows it as next week.
    ''' </summary>
    Public Property NextItem As AutoPlayerItem
        Get
            Return mNextItem
        End Get
        Set(ByVal value As AutoPlayerItem)
            If Object.ReferenceEquals(value, mNextItem) Then Exit Property
            mNextItem = value

            If mNextItem Is Nothing Then
                NextToPlayText = String.Empty
            Else
                Dim sText As String = GetTitle(mNextItem)
                If mNextItem.StartTime.SecondInWeek < SecondInWeek(Now) Then sText &= " (Next Week)"
                NextToPlayText = sText
            End If

        End Set
    End Property


    ''' <summary>
    ''' Stops the timer so no new tick starts, then pauses playback. It waits up to one second for a
    ''' running tick to Set mTimerEvent before closing it and detaching the handler. Failures are
    ''' swallowed, and disposedValue is set either way.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then

                Try
                    mPlayTimer.Stop()
                    mPlayer.PauseAsync(MediaPlayerState.PlayerEventArgs.ActionSourceEnum.Unknown)
                    mTimerEvent.WaitOne(1000)
                    mTimerEvent.Close()
                    RemoveHandler mPlayTimer.Elapsed, AddressOf EngineTick
                    mPlayTimer.Dispose()
                Catch ex As Exception
                End Try

            End If

        End If
        Me.disposedValue = True
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Ignores Nothing. Otherwise it reports the current schedule item as a list item start.
    ''' </summary>
    Private Sub mPlayer_MediaItemChangedEvent(ByVal sender As MediaPlayerBase, ByVal newMediaItem As MediaItem) Handles mPlayer.MediaItemChangedEvent
        If newMediaItem Is Nothing Then Return

        RaiseEvent ListItemStarted(Me, New PlayListItemEventArgs(CurrentItem))
    End Sub

    ''' <summary>
    ''' Forwards the player's meter levels and position changes unchanged.
    ''' </summary>
    Private Sub mPlayer_CurrentLevelsChanged(sender As MediaPlayerBase, levels As LevelsStructure) Handles mPlayer.CurrentLevelsChanged
        RaiseEvent LevelChanged(Me, New LevelChangedEventArgs(levels.LeftLevel, levels.RightLevel))
    End Sub

    Private Sub mPlayer_ActualPositionChangedEvent(sender As MediaPlayerBase, e As AudioPlayer.PositionChangedEventArgs) Handles mPlayer.ActualPositionChangedEvent
        RaiseEvent PositionChanged(Me, EventArgs.Empty)
    End Sub


    ''' <summary>Sets AutoPlayerItem now playing image</summary>
    Private Sub GetCurrentImage()
        ' Runs on a thread-pool task through GetCurrentImageAsync. It prefers the first image's
        ' medium thumbnail, then the full image. A missing image entry throws and is logged, which
        ' also ends in NoImage.
        Dim img As Image = Nothing
        Try
            If CurrentItem?.MediaItem IsNot Nothing Then
                If CheckFileExists(CurrentItem.MediaItem.ImageLocations(0).MediumThumbnailLocation) Then
                    img = Image.FromFile(CurrentItem.MediaItem.ImageLocations(0).MediumThumbnailLocation)
                ElseIf CheckFileExists(CurrentItem.MediaItem.ImageLocations(0).Location) Then
                    img = Image.FromFile(CurrentItem.MediaItem.ImageLocations(0).Location)
                End If
            End If

        Catch ex As Exception
            Append("Error: " & ex.Message, DebugMode.Normal, DebugIndent.None)

        End Try

        If img Is Nothing Then
            img = My.Resources.ImageResources.NoImage
        End If
        ' Always assigned, which makes the setter dispose the previous image and notify.
        CurrentImage = img

    End Sub

    ''' <summary>Called to move to the next AutoPlayerItem in the list</summary>
    Private Async Sub EngineTick(sender As Object, e As Timers.ElapsedEventArgs)
        ' Stops its own timer for the whole tick and Resets mTimerEvent for Dispose. The timer
        ' restarts only after the body, including awaits, so ticks don't overlap even when a tick
        ' takes longer than 100 ms.
        Dim oTimer As Timers.Timer = DirectCast(sender, Timers.Timer)
        oTimer.Stop()
        mTimerEvent.Reset()
        Try
            Dim iSecondInWeek As Integer = SecondInWeek(Now)
            ' Computed before the state switch. Only the Idle branch uses this copy.
            Dim oNextItem As AutoPlayerItem = ScheduleItems.GetNextItem(CurrentItem)
            Dim bJustRan As Boolean

            Select Case State

                Case PlayerStateEnum.Paused, PlayerStateEnum.Playing
                    NextItem = ScheduleItems.GetNextItem(CurrentItem)
                    ' Acts only when a different next item exists. It compares both by reference
                    ' and by mGUID, so a clone of the current item doesn't count.
                    If NextItem IsNot Nothing AndAlso Not Object.ReferenceEquals(NextItem, CurrentItem) AndAlso Not Equals(NextItem.mGUID, CurrentItem.mGUID) Then
                        ' A playlist or a paused item is closed, not faded, when a fixed next
                        ' start is due. The difference is a whole number of seconds, so only 0
                        ' falls in the 0–0.5 window. For example, a start at 1000 checked at
                        ' second 1000 closes the player.
                        If CurrentItem.Type = AutoPlayerItem.ItemTypeEnum.MediaItemPlaylist Or State = PlayerStateEnum.Paused Then
                            Dim timeToStart As TimeSpan = TimeSpan.FromSeconds(NextItem.StartTime.SecondInWeek - SecondInWeek(Now))
                            If mNextItem.StartTime.Type = AutoPlayerItemTime.ItemStartType.Fixed _
                                    AndAlso Between(timeToStart.TotalSeconds, 0.0, 0.5) _
                                    AndAlso mPlayer IsNot Nothing _
                                    AndAlso mPlayer.State.Status Then

                                Await mPlayer.CloseAsync(MediaPlayerState.PlayerEventArgs.ActionSourceEnum.Unknown)
                            End If

                        ElseIf Not mbFading Then
                            ' For a playing single item, the fade window reaches the fade length
                            ' plus half a second. With a 5 s fade length, fading starts when the
                            ' fixed start is 0–5 s away. The fade runs from the current played
                            ' time over the remaining seconds.
                            Dim timeToStart As TimeSpan = TimeSpan.FromSeconds(NextItem.StartTime.SecondInWeek - SecondInWeek(Now))
                            If mNextItem.StartTime.Type = AutoPlayerItemTime.ItemStartType.Fixed _
                            AndAlso Between(timeToStart.TotalSeconds, 0.0, _FadeLength.TotalSeconds + 0.5) Then

                                mbFading = True
                            End If
                            If mbFading Then
                                Await mPlayer.FadeAsync(mPlayer.State.PlayedTimeActual, timeToStart, -1.0F, MediaPlayerState.VolumeChangeReasonEnum.Fade)
                            End If
                        End If
                    End If

                Case PlayerStateEnum.Cued
                    ' A cued item is played on the next tick. A single item cued in the Idle
                    ' branch therefore starts one tick after it is cued.
                    Await mPlayer.PlayAsync(MediaPlayerState.PlayerEventArgs.ActionSourceEnum.Unknown)

                Case PlayerStateEnum.Idle
                    If oNextItem IsNot Nothing Then
                        ' A fixed item starts on its own second or the one after, which gives one
                        ' second of slack. For example, a start of 3600 is accepted at seconds
                        ' 3600 and 3601.
                        If oNextItem.StartTime.Type = AutoPlayerItemTime.ItemStartType.Fixed AndAlso (oNextItem.StartTime.SecondInWeek = iSecondInWeek OrElse oNextItem.StartTime.SecondInWeek = iSecondInWeek - 1) Then
                            bJustRan = True
                        ElseIf oNextItem.StartTime.Type = AutoPlayerItemTime.ItemStartType.PinToPrevious AndAlso mLastItemIndex > 0 AndAlso oNextItem.StartTime.HourInWeek = mCurrentHour AndAlso oNextItem.StartTime.SecondInWeek <= iSecondInWeek Then
                            bJustRan = True
                        End If
                    End If

                    If bJustRan Then
                        If oNextItem.Type = AutoPlayerItem.ItemTypeEnum.MediaItem Then
                            ' If the read returns Nothing, the player and CurrentItem are left as
                            ' they are. The item can then be tried again while its start condition
                            ' still holds.
                            Dim oMediaItem As MediaItem = MyriadDatabase.Media.ReadItem(oNextItem.MediaItemIds(0), 0, MediaItem.AdditionalInfoEnum.LoopsWithTransitions, True, False)
                            If oMediaItem IsNot Nothing Then
                                oNextItem.MediaItem = oMediaItem

                                ' Closes any loaded item before the new one is cued.
                                If mPlayer IsNot Nothing AndAlso mPlayer.State.Status Then Await mPlayer.CloseAsync(MediaPlayerState.PlayerEventArgs.ActionSourceEnum.Unknown)

                                oMediaItem.Loops.Clear()

                                ' Set before cueing so that the CuedItem and StartedPlayingItem
                                ' handlers see the new item.
                                CurrentItem = oNextItem
                                Await mPlayer.CueItemAsync(oMediaItem, Nothing)
                                mPlayer.CurrentVolume = _Volume
                            End If

                        ElseIf oNextItem.Type = AutoPlayerItem.ItemTypeEnum.MediaItemPlaylist Then
                            If mPlayer IsNot Nothing AndAlso mPlayer.State.Status Then Await mPlayer.CloseAsync(MediaPlayerState.PlayerEventArgs.ActionSourceEnum.Unknown)

                            ' Loads one hour of the schedule log named by PadFilename, starting
                            ' from now, and builds the MediaList from its items.
                            Dim scheduleLogFile As New ScheduledLogFile(MyriadDatabase, 0, False)
                            Await scheduleLogFile.LoadFileAsync(oNextItem.PadFilename, Now, True, ScheduledLogFile.LoadPeriodEnum.Hour, -1.0F)

                            Dim pList As New MediaList(scheduleLogFile.MediaItems, False)
                            For Each oListItem As MediaListItem In pList.Items
                                ' Each entry gets its images and cleared loops, so the image and
                                ' HTML updates work as the list advances.
                                oListItem.MediaItem.SetImageLocations(MyriadDatabase.Media.ReadItemImages(oListItem.MediaItem.MediaId, False))
                                oListItem.MediaItem.Loops.Clear()
                            Next

                            oNextItem.MediaList = pList
                            CurrentItem = oNextItem
                            ' A list is cued and played in the same tick. A single item is played
                            ' by the Cued branch on the next tick.
                            Await mPlayer.CueListAsync(pList, Nothing)
                            mPlayer.CurrentVolume = _Volume
                            Await mPlayer.PlayAsync(MediaPlayerState.PlayerEventArgs.ActionSourceEnum.Unknown)
                        End If

                        ' After a start, NextItem moves on to the item after the new current one.
                        ' When nothing started, NextItem shows the waiting candidate.
                        NextItem = ScheduleItems.GetNextItem(CurrentItem)
                    Else
                        NextItem = oNextItem
                    End If

            End Select

        Catch ex As Exception
        End Try

        ' Restarted even after a swallowed exception, so one failing tick doesn't stop scheduling.
        ' mTimerEvent is Set last so that Dispose can proceed.
        oTimer.Start()
        mTimerEvent.Set()
    End Sub

    ''' <summary>
    ''' Runs fire-and-forget on a worker thread. It fills the template's tags for the item, writes
    ''' NowPlaying.tmp, and renames it to NowPlaying.htm so the finished page replaces the old one
    ''' in one step. It then replaces NowPlaying.jpg.
    ''' </summary>
    Private Async Sub CreateNowPlayingFileAsync(item As AutoPlayerItem)
        EnterMethod()

        Await Task.Run(
            Sub()
                Dim sRootDir As String = Path.Combine(MyriadDatabase.FileLocations.AutoPlayer, "NowPlaying")
                Dim sTemplateFilename As String = Path.Combine(sRootDir, "template.htm")
                Dim sTmpFilename As String = Path.Combine(sRootDir, "NowPlaying.tmp")
                Dim sFilename As String = Path.Combine(sRootDir, "NowPlaying.htm")
                Dim sImageFilename As String = Path.Combine(sRootDir, "NowPlaying.jpg")

                ' Without a template, nothing is written, including the image.
                If CheckFileExists(sTemplateFilename) = False Then
                    ExitMethod()
                    Return
                End If

                Append("Reading template file", DebugMode.Normal, DebugIndent.None)
                Dim sData As String = ""
                Try
                    sData = File.ReadAllText(sTemplateFilename)

                Catch ex As Exception
                    ExitMethod("Error: " & ex.Message)
                    Return
                End Try

                ' A whitespace-only template is treated as empty.
                If sData.Trim.Length = 0 Then
                    ExitMethod("Error: Template.htm file is empty")
                    Return
                End If
                sData = ReplaceOCPTags(sData, item)

                Try
                    ' Removes a stale temp file first. DeleteFile throws when the file is missing,
                    ' and that error is swallowed.
                    My.Computer.FileSystem.DeleteFile(sTmpFilename)
                Catch ex As Exception
                End Try

                Try
                    File.WriteAllText(sTmpFilename, sData)

                    Try
                        My.Computer.FileSystem.DeleteFile(sFilename)
                    Catch ex As Exception
                    End Try
                    ' RenameFile takes only the new name, so the file stays in NowPlaying.
                    My.Computer.FileSystem.RenameFile(sTmpFilename, "NowPlaying.htm")

                Catch ex As Exception
                End Try

                ' Removes a temp file left behind by a failed write or rename. After a successful
                ' rename the file is gone and the error is swallowed.
                Try
                    My.Computer.FileSystem.DeleteFile(sTmpFilename)
                Catch ex As Exception
                End Try

                Try
                    ' The old image is removed so that Save or CopyFile don't collide with an
                    ' existing file.
                    My.Computer.FileSystem.DeleteFile(sImageFilename)
                Catch ex As Exception
                End Try

                ' bUseNoImage is set only inside the MediaItem branch, so other item types end
                ' without a NowPlaying.jpg being written here.
                Dim bUseNoImage As Boolean = False
                Dim sImage As String = ""
                If item.Type = AutoPlayerItem.ItemTypeEnum.MediaItem Then
                    Try
                        ' Tries the full image first and falls back to the medium thumbnail, the
                        ' reverse of the order in GetCurrentImage.
                        sImage = item.MediaItem.ImageLocations(0).Location

                        If CheckFileExists(sImage) = False Then
                            sImage = item.MediaItem.ImageLocations(0).MediumThumbnailLocation
                        End If

                        ' Any failure switches to NoImage.jpg: no media item, no image entry, or
                        ' an unreadable file.
                        Using oImage As Image = Image.FromFile(sImage)
                            If (oImage IsNot Nothing) Then
                                oImage.Save(sImageFilename)
                            Else
                                bUseNoImage = True
                            End If
                        End Using
                    Catch ex As Exception
                        bUseNoImage = True
                    End Try
                End If

                If bUseNoImage = True Then
                    Dim sNoImage As String = Path.Combine(Application.StartupPath, "NoImage.jpg")
                    If CheckFileExists(sNoImage) = True Then
                        Try
                            My.Computer.FileSystem.CopyFile(sNoImage, sImageFilename)
                        Catch ex As Exception
                            Append(String.Format("Error copying {0} to {1} : ", sNoImage, sImageFilename) & ex.Message, DebugMode.Normal, DebugIndent.None)
                        End Try
                    End If
                End If
            End Sub
       )

        ExitMethod()
    End Sub



#Region " mPlayer Event Handling "

    ''' <summary>
    ''' Translates player actions into State, CurrentItem and played flags, and raises the engine's
    ''' item events. Unhandled actions fall to Case Else.
    ''' </summary>
    Private Async Sub mPlayer_ActionEvent(sender As MediaPlayerBase, e As MediaPlayerState.PlayerEventArgs) Handles mPlayer.ActionEvent
        ' handle playout state change
        Select Case e.Action

            Case MediaPlayerState.PlayerEventArgs.ActionEnum.None ' no media item
                ' Clearing mbFading re-arms the fade for the next item. Resetting mTimePlayed
                ' restarts the playlist offset.
                mbFading = False
                CurrentItem = Nothing
                NowPlayingText = String.Empty
                State = PlayerStateEnum.Idle
                mTimePlayed = TimeSpan.Zero

            Case MediaPlayerState.PlayerEventArgs.ActionEnum.ClosedItem
                ' ItemEnded receives a clone that carries the final played time, or Nothing if no
                ' item was current. The live item and every schedule entry with the same mGUID are
                ' marked Played.
                Dim oItem As AutoPlayerItem = CurrentItem
                Dim oCurrentItem As AutoPlayerItem = Nothing
                If oItem IsNot Nothing Then
                    oCurrentItem = oItem.Clone
                    oCurrentItem.TimePlayed = mPlayer.State.PlayedTimeActual
                    oItem.PlayedStatus = AutoPlayerItem.ItemPlayStateEnum.Played
                    oItem.IsPlaying = False

                    For Each listItem As AutoPlayerItem In ScheduleItems
                        If listItem.mGUID.CompareTo(oItem?.mGUID) = 0 Then
                            listItem.PlayedStatus = AutoPlayerItem.ItemPlayStateEnum.Played
                            listItem.IsPlaying = False
                        End If
                    Next
                End If
                RaiseEvent ItemEnded(Me, New PlayListItemEventArgs(oCurrentItem))

            Case MediaPlayerState.PlayerEventArgs.ActionEnum.CuedItem
                State = PlayerStateEnum.Cued

            Case MediaPlayerState.PlayerEventArgs.ActionEnum.PausedItem
                State = PlayerStateEnum.Paused
                RaiseEvent ItemPaused(Me, New PlayListItemEventArgs(CurrentItem))

            Case MediaPlayerState.PlayerEventArgs.ActionEnum.StartedPlayingItem
                State = PlayerStateEnum.Playing

                CurrentItem.IsPlaying = True
                CurrentItem.PlayedStatus = AutoPlayerItem.ItemPlayStateEnum.Playing

                RaiseEvent ItemStarted(Me, New PlayListItemEventArgs(CurrentItem))

                ' Awaited after ItemStarted, so listeners are told before the slow metadata read.
                Await ScheduleItems.ReadMediaItemsAsync() ' read item meta data from db (slow)


            Case MediaPlayerState.PlayerEventArgs.ActionEnum.PlayingNextItem
                With DirectCast(e, MediaPlayerState.PlayerListItemChangedEventArgs)
                    ' The played time at the change becomes the offset that TimePlayed subtracts,
                    ' so elapsed time restarts for the new entry.
                    mTimePlayed = mPlayer.State.PlayedTimeActual
                    State = PlayerStateEnum.Playing
                    CurrentItem.IsPlaying = True
                    CurrentItem.PlayedStatus = AutoPlayerItem.ItemPlayStateEnum.Playing
                    CurrentItem.MediaItem = .NewListItem.MediaItem
                    ' For example, PadFilename "Evening.txt" gives "Playlist: Evening (Title by
                    ' Artist)".
                    NowPlayingText = "Playlist: " & Path.GetFileNameWithoutExtension(CurrentItem.PadFilename) & " (" & .NewListItem.MediaItem.ItemTitle & " by " & .NewListItem.MediaItem.ArtistNames & ")"

                    RaiseEvent ListItemStarted(Me, New PlayListItemEventArgs(CurrentItem))

                    Await ScheduleItems.ReadMediaItemsAsync() ' read item meta data from db (slow)

                    ' Neither call is awaited; the HTML file and image refresh in the background.
                    CreateNowPlayingFileAsync(CurrentItem)
                    GetCurrentImageAsync()
                End With

            Case Else

        End Select

    End Sub

#End Region

    ''' <summary>
    ''' Stamps each new play log with this location and the automation mode, then stores the logs
    ''' one after another. The first failure ends the loop and is logged.
    ''' </summary>
    Private Async Sub mMediaEngine_NewPlayLogsAvailableEvent(sender As MediaEngine, e As MediaEngine.NewPlayLogsAvailableEventArgs) Handles mMediaEngine.NewPlayLogsAvailableEvent
        EnterMethod()
        Try
            ' Add these logs to the database
            For Each oPlayLogItem As PlayHistory.PlayLogItem In sender.GetPlayLogs(True)

                oPlayLogItem.PlayedLocationId = AutoPlayerGlobal.MyriadSharedSettings.LocationId
                oPlayLogItem.OnAirMode = PlayHistory.PlayLogItem.OnAirModeFlags.Automation

                Await MyriadDatabase.PlayLog.AddPlayLogAsync(oPlayLogItem, True)

            Next

        Catch ex As Exception
            AppendException(DebugMode.Normal, ex)
        End Try

        ExitMethod()
    End Sub


    ''' <summary>
    ''' Fire-and-forget. GetCurrentImage runs on the thread pool, and the CurrentImage setter then
    ''' notifies through Dispatcher.
    ''' </summary>
    Public Async Sub GetCurrentImageAsync()
        EnterMethod()
        Await Task.Run(AddressOf GetCurrentImage)
        ExitMethod()
    End Sub

    ''' <summary>
    ''' Closes the player only when it is Playing or Paused. Idle and Cued return OK without acting.
    ''' </summary>
    Public Async Function StopAsync() As Task(Of ReturnCodeEnum)
        Try
            Select Case State
                Case PlayerStateEnum.Playing, PlayerStateEnum.Paused
                    Await mPlayer.CloseAsync(MediaPlayerState.PlayerEventArgs.ActionSourceEnum.Unknown)
            End Select
            Return ReturnCodeEnum.OK

        Catch ex As Exception
            Return ReturnCodeEnum.OperationFailed
        End Try
    End Function

    ''' <summary>
    ''' Maps the player's Boolean result to OK or OperationFailed.
    ''' </summary>
    Public Async Function PauseAsync() As Task(Of ReturnCodeEnum)
        If Await mPlayer.PauseAsync(MediaPlayerState.PlayerEventArgs.ActionSourceEnum.Unknown) Then
            Return ReturnCodeEnum.OK
        End If
        Return ReturnCodeEnum.OperationFailed
    End Function

    ''' <summary>
    ''' Uses PlayAsync, so this also starts a cued item.
    ''' </summary>
    Public Async Function ResumeAsync() As Task(Of ReturnCodeEnum)
        If Await mPlayer.PlayAsync(MediaPlayerState.PlayerEventArgs.ActionSourceEnum.Unknown) Then
            Return ReturnCodeEnum.OK
        End If

        Return ReturnCodeEnum.OperationFailed
    End Function

End Class ' class AutoPlayerEngine
