''' <summary>
''' A Windows Forms dashboard control that shows the current and next item, today's schedule, play
''' progress, peak levels and volume for an AutoPlayerEngine. SetEngine must be called before
''' engine-driven updates can happen: it binds labels and buttons to engine properties and hooks the
''' engine's events through the WithEvents field. Engine events are marshalled onto the UI thread,
''' either with Invoke/BeginInvoke or through the SynchronizationContext captured in the
''' constructor, and most of them end by rebuilding the schedule list. A 100 ms timer sets schedule
''' items back to Queued at midnight. The volume trackbar pushes its value to the engine and the
''' application, then raises VolumeChanged.
''' </summary>
Public Class UDashboard

#Region "events"
    Public Event EditScheduleClick(sender As Object, e As EventArgs)
    ''' <summary>
    ''' Carries no data; handlers of VolumeChanged can read the new level from
    ''' My.Application.Volume, which is set just before the event is raised.
    ''' </summary>
    Public Class VolumeChangedEventArgs
        Inherits EventArgs
    End Class
    Public Event VolumeChanged(sender As Object, e As VolumeChangedEventArgs)

#End Region
#Region "Member vars"
    ''' <summary>
    ''' Supplied by SetEngine. Until then the position timer does nothing and volume changes reach
    ''' only the application setting.
    ''' </summary>
    Private WithEvents mEngine As AutoPlayerEngine
    Private mPositionTimer As Timer
    Private WithEvents mTheme As Themes.ITheme
    ''' <summary>
    ''' Stays True until UDashboard_Load finishes, so trackbar changes made earlier (including by
    ''' SetVolume) are not sent to the engine or raised as VolumeChanged.
    ''' </summary>
    Private mbLoading As Boolean = True
    ''' <summary>
    ''' Captured right after InitializeComponent, so it belongs to the thread that built the
    ''' control; LevelChanged posts its updates through it.
    ''' </summary>
    Private ReadOnly mSyncContext As System.Threading.SynchronizationContext
#End Region
#Region "Load events"
    Private Sub UDashboard_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.SuspendLayout()
        'start mini-progress timer
        mPositionTimer = New Timer With {.Interval = 100}
        AddHandler mPositionTimer.Tick, AddressOf PositionTimerTick
        mPositionTimer.Start()
        ' Row 3 takes a 100 percent share, so it absorbs whatever height the other rows leave.
        tlpTop.RowStyles(3).SizeType = SizeType.Percent
        tlpTop.RowStyles(3).Height = 100
        mbLoading = False
        Me.ResumeLayout()
    End Sub

    Public Sub ShowClashPanel(ByRef bShow As Boolean)
        pnlClash.Visible = bShow
    End Sub
#End Region
#Region "Timer Events"
    Private Delegate Sub PositionTimerTickDelegate(sender As Object, e As Timers.ElapsedEventArgs)
    Private Sub PositionTimerTick(sender As Object, e As EventArgs)
        If mEngine IsNot Nothing Then
            ' The timer is paused while the reset below runs and restarted afterwards, whether or
            ' not a reset happened.
            Me.mPositionTimer.Stop()
            ' Matches only during 00:00:00. With a 100 ms interval several ticks can fall in that
            ' second, and each one repeats the same reset. Items that are Playing keep their
            ' status; every other item becomes Queued for the new day.
            If Now.Hour = 0 Then
                If Now.Minute = 0 Then
                    If Now.Second = 0 Then
                        Using er = AutoPlayerGlobal.ScheduleItems.GetEnumerator
                            While er.MoveNext
                                If er.Current.PlayedStatus <> AutoPlayerItem.ItemPlayStateEnum.Playing Then
                                    er.Current.PlayedStatus = AutoPlayerItem.ItemPlayStateEnum.Queued
                                End If
                            End While
                        End Using
                    End If
                End If
            End If
            Me.mPositionTimer.Start()
        End If
    End Sub
#End Region '------
#Region "Utilities"
    Public Sub SaveSettings()
        Try
            ' If writing the settings throws, the list is not refreshed and the exception is
            ' discarded here.
            My.Application.AutoPlayerSettings.Write()
            ShowScheduleList()
        Catch ex As Exception

        End Try
    End Sub
    Public Sub SetTheme(ByRef theme As Themes.ITheme)
        ' Assigning the WithEvents field only subscribes to ThemeChanged; the colours are applied
        ' when the theme raises that event, not by this call.
        mTheme = theme
        ctlProgressNow.SetTheme(theme)
    End Sub
    Public Sub SetEngine(ByRef Engine As AutoPlayerEngine)
        mEngine = Engine
        ' Each binding is cleared before it is added again, so calling SetEngine a second time
        ' replaces the bindings rather than adding duplicates.
        lblNowPlaying.DataBindings.Clear()
        lblNowPlaying.DataBindings.Add("Text", mEngine, "NowPlayingText")
        lblNext.DataBindings.Clear()
        lblNext.DataBindings.Add("Text", mEngine, "NextToPlayText")
        picMediaItemImage.DataBindings.Clear()
        picMediaItemImage.DataBindings.Add("BackgroundImage", mEngine, "CurrentImage")
        btnPlayPause.DataBindings.Clear()
        btnPlayPause.DataBindings.Add("Enabled", mEngine, "CanPlay")
        btnEject.DataBindings.Clear()
        btnEject.DataBindings.Add("Enabled", mEngine, "CanEject")

    End Sub

#End Region
#Region "Volume and Mute"
    Private Sub cmdEditSchedule_Click(sender As Object, e As EventArgs) Handles cmdEditSchedule.Click
        RaiseEvent EditScheduleClick(sender, e)
    End Sub

    Public Sub SetVolume(ByRef volume As Integer)
        ' Clamps to the trackbar range; for example, with a maximum of 100, a request of 150 sets
        ' 100.
        If volume > trackVolume.Maximum Then
            trackVolume.Value = trackVolume.Maximum
        ElseIf volume < trackVolume.Minimum Then
            trackVolume.Value = trackVolume.Minimum
        Else
            trackVolume.Value = volume
        End If
        ' Setting Value raises ValueChanged only when the value differs, so this explicit call
        ' makes sure the engine, the application volume and the label update even when it is
        ' unchanged. When the value did change, the handler runs twice.
        trackVolume_ValueChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub trackVolume_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles trackVolume.MouseDown
        lblVolume.Visible = True
    End Sub

    Private Sub trackVolume_ValueChanged(sender As Object, e As EventArgs) Handles trackVolume.ValueChanged
        'stop picking up events during initialisation
        If mbLoading Then Exit Sub
        'set volume 
        If mEngine IsNot Nothing Then
            mEngine.Volume = trackVolume.Value
        End If
        My.Application.Volume = trackVolume.Value
        lblVolume.Text = trackVolume.Value & "%"
        RaiseEvent VolumeChanged(sender, New VolumeChangedEventArgs)
    End Sub

#End Region
#Region "mEngine Events"
    Private Sub mTheme_ThemeChanged(sender As Object, e As EventArgs) Handles mTheme.ThemeChanged
        With mTheme
            lblNextCaption.ForeColor = .DashboardTextColour
            lblNext.ForeColor = .DashboardTextColour
            lblNowPlaying.ForeColor = .DashboardTextColour
            lblTitle.ForeColor = .DashboardTextColour
            cmdEditSchedule.ForeColor = .DashboardTextColour
            lblPosition.ForeColor = .DashboardTextColour
            lblRemaining.ForeColor = .DashboardTextColour
            lblVolume.ForeColor = .DashboardTextColour
            pnlPeakLeft.Colour = .DashboardTextColour
            pnlPeakRight.Colour = .DashboardTextColour
            Me.BackColor = mTheme.DashboardBackColour
        End With
    End Sub
    ''' <summary>
    ''' The bindings to the changed engine property read it again: Mono's bindings do not follow
    ''' INotifyPropertyChanged. The engine raises PropertyChanged on the UI thread.
    ''' </summary>
    Private Sub mEngine_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles mEngine.PropertyChanged
        For Each bound As Control In {lblNowPlaying, lblNext, picMediaItemImage, btnPlayPause, btnEject}
            For Each binding As Binding In bound.DataBindings
                ' Only bindings on the changed property are re-read; a NowPlayingText change
                ' refreshes lblNowPlaying's Text and nothing else.
                If binding.BindingMemberInfo.BindingField = e.PropertyName Then binding.ReadValue()
            Next
        Next
    End Sub
    'item ended
    Private Sub mEngine_ItemEnded(sender As Object, e As AutoPlayerEngine.PlayListItemEventArgs) Handles mEngine.ItemEnded
        If Me.IsDisposed Then Exit Sub
        ' Invoke runs the reset synchronously on the UI thread. Reusing the PositionChanged
        ' handler queues a clock refresh, and zero levels drop both peak meters.
        Me.Invoke(Sub()
                      'reset progress clock
                      mEngine_PositionChanged(mEngine, EventArgs.Empty)
                      mEngine_LevelChanged(mEngine, New AutoPlayerEngine.LevelChangedEventArgs(0, 0))
                      ctlProgressNow.SetMediaItem(Nothing)
                      ShowScheduleList()
                  End Sub)
    End Sub

    Private Sub mEngine_ItemPaused(sender As Object, e As AutoPlayerEngine.PlayListItemEventArgs) Handles mEngine.ItemPaused
        ' Image 1 is the image shown while paused; the started handlers and the resume branch
        ' restore image 0.
        Me.Invoke(New MethodInvoker(Sub() btnPlayPause.Image = imgButtons.Images(1)))
    End Sub
    '----- start item
    Private Sub mEngine_ItemStarted(sender As Object, e As AutoPlayerEngine.PlayListItemEventArgs) Handles mEngine.ItemStarted
        ' Playlist-type items are skipped here and handled by mEngine_ListItemStarted, which takes
        ' the media item from the event instead of from the player's state.
        If e.Item.Type <> AutoPlayerItem.ItemTypeEnum.MediaItemPlaylist Then
            Me.BeginInvoke(Sub()
                               ctlProgressNow.SetMediaItem(DirectCast(AutoPlayerGlobal.MediaPlayer, GaldeLio.MyriadMediaEngineCore5.MediaPlayerBase).State.MediaItem)
                               btnPlayPause.Image = imgButtons.Images(0)
                               ShowScheduleList()
                           End Sub)
        End If

    End Sub
    '-----------
    Private Sub mEngine_LevelChanged(sender As Object, e As AutoPlayerEngine.LevelChangedEventArgs) Handles mEngine.LevelChanged
        ' Post is asynchronous, so the engine thread does not wait for the meters to repaint.
        mSyncContext.Post(
            Sub()
                ' Levels arrive on a 0 to 100 scale and the meters take fractions; for example, a
                ' level of 75 gives 0.75.
                pnlPeakLeft.Value = e.Left / 100
                pnlPeakRight.Value = e.Right / 100
            End Sub, Nothing)
    End Sub
    Private Sub mEngine_ListItemStarted(sender As Object, e As AutoPlayerEngine.PlayListItemEventArgs) Handles mEngine.ListItemStarted
        If Me.IsDisposed Then Exit Sub
        If e.Item.Type = AutoPlayerItem.ItemTypeEnum.MediaItemPlaylist AndAlso e.Item.MediaItem IsNot Nothing Then

            BeginInvoke(Sub()
                            Me.ctlProgressNow.SetMediaItem(e.Item.MediaItem)
                            btnPlayPause.Image = imgButtons.Images(0)

                            ShowScheduleList()

                        End Sub)
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the whole list from today's items each time. When an item is Playing, its status
    ''' text depends on mEngine.State, so the engine must already be set by then.
    ''' </summary>
    Public Sub ShowScheduleList()
        ___BRDebug.EnterMethod()

        lvwItems.SuspendLayout()

        lvwItems.Items.Clear()

        Dim thisItems As List(Of AutoPlayerItem) = AutoPlayerGlobal.ScheduleItems.GetTodaysItems
        Dim strTitle, strStatus As String
        For Each scheduleItem As AutoPlayerItem In thisItems
            If scheduleItem.PlayedStatus = AutoPlayerItem.ItemPlayStateEnum.Playing Then
                If mEngine.State = AutoPlayerEngine.PlayerStateEnum.Paused Then
                    strStatus = "PAUSED"
                Else
                    strStatus = "NOW PLAYING"
                End If
            Else
                strStatus = scheduleItem.PlayedStatus.ToString
            End If

            strTitle = GetTitle(scheduleItem)

            Dim lvwNew As ListViewItem
            lvwNew = lvwItems.Items.Add(scheduleItem.StartTime.ToString("HH:MM:SS"))
            lvwNew.SubItems.Add(strTitle)
            lvwNew.SubItems.Add(strStatus)
        Next scheduleItem 'next item in list
        lvwItems.ResumeLayout()

        ___BRDebug.ExitMethod()
    End Sub

#End Region
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        mSyncContext = Threading.SynchronizationContext.Current
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Private Sub trackVolume_MouseUp(sender As Object, e As MouseEventArgs) Handles trackVolume.MouseUp
        lblVolume.Visible = False
    End Sub

    ''' <summary>
    ''' Resizes the columns in lvwItems using the size of the list
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub lvwItems_SizeChanged(sender As Object, e As EventArgs) Handles lvwItems.SizeChanged
        ' Reserves room for a vertical scrollbar plus a 10 px margin. For example, a 537 px client
        ' width with a 17 px scrollbar gives 510 px, split 102/306/102 by the 20/60/20 ratios
        ' below.
        Dim listWidth As Integer = lvwItems.ClientRectangle.Width - SystemInformation.VerticalScrollBarWidth - 10

        ' Columns are set only once all three exist, which avoids index errors while the designer
        ' is still building the list.
        If lvwItems.Columns.Count >= 3 Then

            lvwItems.Columns.Item(0).Width = CInt(listWidth * 0.2)
            lvwItems.Columns.Item(1).Width = CInt(listWidth * 0.6)
            lvwItems.Columns.Item(2).Width = CInt(listWidth * 0.2)
        End If

    End Sub

    Private Sub mEngine_PositionChanged(sender As Object, e As EventArgs) Handles mEngine.PositionChanged
        If Me.IsDisposed Then Exit Sub
        Me.BeginInvoke(Sub()
                           'set progress bar in player
                           Dim wvf = Me.ctlProgressNow.WaveformDisplay
                           ' The waveform's position is set between turning AutoRedraw off and on
                           ' again, as one update.
                           wvf.AutoRedraw = False
                           wvf.PlayPositionTime = mEngine.TimePlayed
                           wvf.AutoRedraw = True
                           'set time progress
                           lblPosition.Text = RoundUpToSecond(mEngine.TimePlayed).ToString("hh\:mm\:ss")
                           Dim tsRemaining As TimeSpan = mEngine.TimeRemaining
                           ' A minus sign is added only for a positive remaining time, so zero
                           ' shows as 00:00:00. The hh format shows the hours part of the
                           ' TimeSpan, so any whole days are not displayed.
                           lblRemaining.Text = If(tsRemaining > TimeSpan.Zero, "-", "") & RoundUpToSecond(tsRemaining).ToString("hh\:mm\:ss")
                       End Sub)
    End Sub

    Private Sub pnlListContainer_SizeChanged(sender As Object, e As EventArgs) Handles pnlListContainer.SizeChanged
        'if i dont have the on error here VS launches the error cathcer when the layout on the form is being designed
        On Error Resume Next
        'set list to use all space available
        lvwItems.Size = New Point(pnlListContainer.ClientRectangle.Width - 8, pnlListContainer.ClientRectangle.Height - 8)


    End Sub
    Private Sub UDashboard_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        On Error Resume Next
        tlpMain.Location = New Point(5, 5)
        ' Keeps a 5 px border on every side of the control.
        tlpMain.Size = New Point(Me.ClientRectangle.Width - 10, Me.ClientRectangle.Height - 10)

    End Sub

    ''' <summary>
    ''' The button's Enabled state follows the engine's CanPlay binding. The image and list update
    ''' after the await, which resumes on the UI thread.
    ''' </summary>
    Private Async Sub btnPlayPause_Click(sender As Object, e As EventArgs) Handles btnPlayPause.Click
        'If I am paused
        If mEngine.State = AutoPlayerEngine.PlayerStateEnum.Paused Then
            'I want to play so ask engine to play
            Await mEngine.ResumeAsync
            btnPlayPause.Image = imgButtons.Images(0)
        Else
            Await mEngine.PauseAsync
            btnPlayPause.Image = imgButtons.Images(1)
        End If
        ShowScheduleList()
    End Sub
    'stop file
    Private Async Sub btnEject_Click(sender As Object, e As EventArgs) Handles btnEject.Click
        ' The button is enabled only while the engine's CanEject binding allows it.
        Await mEngine.StopAsync
    End Sub

End Class
