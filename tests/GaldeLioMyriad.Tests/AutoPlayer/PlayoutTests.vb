Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports GaldeLio.MyriadAutoPlayer5
Imports GaldeLio.MyriadMediaEngineCore5
Imports Xunit
Imports StartType = GaldeLio.MyriadAutoPlayer5.AutoPlayerItemTime.ItemStartType

''' <summary>
''' Automatic playout, as the main window joins the engine, on the stand-in player, engine and
''' database, with schedules that start a few seconds from now.
''' </summary>
Public Class PlayoutTests

    ''' <summary>
    ''' A second in the week lead seconds from now, with span seconds more before the hour ends, so
    ''' that a chain of pinned items stays in one hour.
    ''' </summary>
    Private Shared Function SoonInThisHour(lead As Integer, span As Integer) As Integer
        ' Waits, for up to 90 seconds, until the current second in the hour leaves room for lead,
        ' span and 5 more; with lead 4 and span 20 that means before second 3571 (59:31), so a
        ' call at 59:40 waits about 20 seconds for the hour to turn.
        Station.WaitFor(Function() Date.Now.Minute * 60 + Date.Now.Second < 3600 - lead - span - 5, seconds:=90, what:="for the next hour")
        Return SecondInWeek(Date.Now) + lead
    End Function

    ''' <summary>
    ''' Reads the play log file in the database folder; giving an empty array before the file exists
    ''' lets callers wait on Length from zero.
    ''' </summary>
    Private Shared Function PlayLog(station As Station) As String()
        Dim fileName As String = Path.Combine(station.DatabaseFolder, "PlayLog.txt")
        Return If(File.Exists(fileName), File.ReadAllLines(fileName), {})
    End Function

    <Fact>
    Public Sub Playout_FixedItemOnItsSecond_PinnedItemFollows_PlaylistPlaysItsItems()
        Using station As New Station
            Dim padFile As String = Path.Combine(station.Folder, "evening.cls")
            ' One media id and name per line, in playing order: 103 before 101, as the dashboard
            ' texts below expect.
            File.WriteAllLines(padFile, {"103,Third", "101,First"})
            ' The chain runs 3 + 4 seconds for the songs plus 5 for the playlist item, 12 in all,
            ' which a span of 20 covers.
            Dim start As Integer = SoonInThisHour(4, 20)
            station.WriteSchedule(Station.NewItem(start, StartType.Fixed, 1, 3, 101), Station.NewItem(start + 3, StartType.PinToPrevious, 2, 4, 102),
                                  Station.NewItem(start + 7, StartType.PinToPrevious, 3, 5, padFile:=padFile))
            MainFormTests.WithMainForm(
                Sub(form)
                    Dim dashboard As UDashboard = form.ctlDashboard
                    Dim engine As AutoPlayerEngine = AutoPlayerGlobal.AutoPlayerEngine

                    Station.WaitFor(Function() dashboard.lblNowPlaying.Text = "First Song by First Artist")
                    ' The fixed item must start on its own second; the clock may have moved on by
                    ' at most one second when the label is first seen.
                    Assert.InRange(SecondInWeek(Date.Now), start, start + 1)
                    Station.WaitFor(Function() dashboard.lblNext.Text = "Second Song by Second Artist")
                    Station.WaitFor(Function() dashboard.lblNowPlaying.Text = "Second Song by Second Artist")
                    ' The pictures before are disposed: the dashboard shows the second item's, also after the week editor.
                    Station.WaitFor(Function() dashboard.picMediaItemImage.BackgroundImage Is engine.CurrentImage AndAlso engine.CurrentImage.Width <> 8)
                    ' Opening the week editor, going back and then calling Refresh paints the
                    ' dashboard at once, and painting a disposed BackgroundImage would throw.
                    dashboard.cmdEditSchedule.PerformClick()
                    form.cmdDashboard.PerformClick()
                    dashboard.Refresh()
                    Station.WaitFor(Function() dashboard.lblNowPlaying.Text = "Playlist: evening (Third Song by Third Artist)")
                    ' Once every item of this week has begun, the next one is the first item
                    ' again, one week on, hence the suffix.
                    Station.WaitFor(Function() dashboard.lblNext.Text = "First Song by First Artist (Next Week)")
                    Station.WaitFor(Function() dashboard.lblNowPlaying.Text = "Playlist: evening (First Song by First Artist)")
                    Assert.True(engine.TimeRemaining > TimeSpan.FromSeconds(2))
                    Station.WaitFor(Function() AutoPlayerGlobal.ScheduleItems.All(Function(i) i.PlayedStatus = AutoPlayerItem.ItemPlayStateEnum.Played))
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub Fade_ThePlayingItemFadesAndCloses_AndTheNextFixedItemStartsOnItsSecond()
        Using station As New Station(fadeSeconds:=1)
            Dim start As Integer = SoonInThisHour(3, 10)
            ' Item 102 runs 4 seconds from start, but the fixed item 101 starts at start + 2, so
            ' the first item has to be cut short.
            station.WriteSchedule(Station.NewItem(start, StartType.Fixed, 1, 4, 102), Station.NewItem(start + 2, StartType.Fixed, 2, 3, 101))
            MainFormTests.WithMainForm(
                Sub(form)
                    Dim player As MediaPlayerLocal = AutoPlayerGlobal.MediaPlayer
                    Dim engine As AutoPlayerEngine = AutoPlayerGlobal.AutoPlayerEngine
                    Station.WaitFor(Function() engine.NowPlayingText = "Second Song by Second Artist")

                    ' quietest starts at full volume, and the condition samples CurrentVolume on
                    ' every 20 ms poll, so it ends as the lowest volume seen while the first item
                    ' played and was cut.
                    Dim quietest As Single = 100
                    Station.WaitFor(Function()
                                        quietest = Math.Min(quietest, player.CurrentVolume)
                                        Return engine.NowPlayingText = "First Song by First Artist"
                                    End Function)
                    ' The second fixed item must start on its own second, at most one second late,
                    ' despite the fade of the item before it.
                    Assert.InRange(SecondInWeek(Date.Now), start + 2, start + 3)
                    ' A reading at or below 60 shows that the volume was lowered before the first
                    ' item closed.
                    Assert.InRange(quietest, 0, 60)
                    Station.WaitFor(Function() player.CurrentVolume = 100, what:="for the volume of the next item")
                    Station.WaitFor(Function() PlayLog(station).Length = 1)
                    Assert.InRange(CInt(PlayLog(station)(0).Split(ControlChars.Tab)(6)), 1, 3)
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub DashboardButtons_PauseResumeEject_AndVolumeReachesThePlayerAndTheScheduleFile()
        Using station As New Station
            Dim start As Integer = SoonInThisHour(3, 10)
            station.WriteSchedule(Station.NewItem(start, StartType.Fixed, 1, 4, 102))
            MainFormTests.WithMainForm(
                Sub(form)
                    Dim dashboard As UDashboard = form.ctlDashboard
                    Dim engine As AutoPlayerEngine = AutoPlayerGlobal.AutoPlayerEngine
                    ' Both buttons must be enabled before they are clicked, because PerformClick
                    ' does nothing on a disabled button.
                    Station.WaitFor(Function() engine.State = AutoPlayerEngine.PlayerStateEnum.Playing AndAlso dashboard.btnPlayPause.Enabled AndAlso dashboard.btnEject.Enabled)

                    dashboard.btnPlayPause.PerformClick()
                    Station.WaitFor(Function() engine.State = AutoPlayerEngine.PlayerStateEnum.Paused AndAlso dashboard.lvwItems.Items(0).SubItems(2).Text = "PAUSED")
                    dashboard.btnPlayPause.PerformClick()
                    Station.WaitFor(Function() engine.State = AutoPlayerEngine.PlayerStateEnum.Playing AndAlso dashboard.lvwItems.Items(0).SubItems(2).Text = "NOW PLAYING")

                    ' Setting Value from code raises ValueChanged just as a drag does. The checks
                    ' follow without any wait, so the player volume and the schedule file must
                    ' both change within this assignment.
                    dashboard.trackVolume.Value = 40
                    Assert.Equal(40, AutoPlayerGlobal.MediaPlayer.CurrentVolume)
                    Assert.Contains("<Volume>40</Volume>", File.ReadAllText(station.ScheduleFile))

                    dashboard.btnEject.PerformClick()
                    Station.WaitFor(Function() engine.State = AutoPlayerEngine.PlayerStateEnum.Idle AndAlso AutoPlayerGlobal.MediaPlayer.State.Status = MediaPlayerState.StatusEnum.Closed)
                    Assert.Equal(AutoPlayerItem.ItemPlayStateEnum.Played, AutoPlayerGlobal.ScheduleItems.Single().PlayedStatus)
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub NowPlayingPage_HoldsTheItemsTitleAndArtist_AndItsPicture()
        Using station As New Station
            Dim start As Integer = SoonInThisHour(3, 5)
            station.WriteSchedule(Station.NewItem(start, StartType.Fixed, 1, 3, 101))
            Dim page As String = Path.Combine(station.NowPlayingFolder, "NowPlaying.htm")
            Dim picture As String = Path.Combine(station.NowPlayingFolder, "NowPlaying.jpg")
            MainFormTests.WithMainForm(
                Sub(form)
                    ' The page may exist before it names this item, so the wait also requires the
                    ' title text and the picture file.
                    Station.WaitFor(Function() File.Exists(page) AndAlso File.ReadAllText(page).Contains("First Song") AndAlso File.Exists(picture))
                    Dim html As String = File.ReadAllText(page)
                    Assert.Contains("<h1>First Song</h1>", html)
                    Assert.Contains("<h2>First Artist</h2>", html)
                    ' The page refers to the picture by its bare file name, so both files must sit
                    ' in the same folder.
                    Assert.Contains("<img src=""NowPlaying.jpg""", html)
                    ' Image.FromFile keeps the file locked until the image is disposed, so the
                    ' Using frees it again. A width of 8 identifies first.jpg, the picture Station
                    ' creates for item 101.
                    Station.WaitFor(Function()
                                        Using image As Image = Image.FromFile(picture)
                                            Return image.Width = 8
                                        End Using
                                    End Function, what:="for the item's picture")
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub PlayLog_EachPlayedItemIsStoredWithThisLocationAndAutomationMode()
        Using station As New Station
            Dim start As Integer = SoonInThisHour(3, 10)
            station.WriteSchedule(Station.NewItem(start, StartType.Fixed, 1, 2, 103), Station.NewItem(start + 2, StartType.PinToPrevious, 2, 3, 101))
            MainFormTests.WithMainForm(
                Sub(form)
                    Station.WaitFor(Function() PlayLog(station).Length = 2)
                    ' The asserts below read the fields by position: 1 is the location, 2 the mode
                    ' and 3 the media id, with rows in playing order.
                    Dim rows = PlayLog(station).Select(Function(l) l.Split(ControlChars.Tab)).ToList()
                    Dim locationId As String = AutoPlayerGlobal.MyriadSharedSettings.LocationId.ToString()
                    Assert.Equal({"103", "101"}, rows.Select(Function(r) r(3)))
                    Assert.All(rows, Sub(r) Assert.Equal({locationId, "Automation"}, {r(1), r(2)}))
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub ClosingTheMainWindow_ClosesThePlayer_TerminatesTheEngine_ClosesTheDatabase_AndSavesTheSettings()
        Using station As New Station
            Dim start As Integer = SoonInThisHour(3, 10)
            station.WriteSchedule(Station.NewItem(start, StartType.Fixed, 1, 4, 102))
            ' ShowMainForm is used instead of WithMainForm so that the player and database can be
            ' captured before the close and checked after it.
            Dim form As frmMain = MainFormTests.ShowMainForm()
            Dim player As MediaPlayerLocal = AutoPlayerGlobal.MediaPlayer
            Dim database = AutoPlayerGlobal.MyriadDatabase
            Station.WaitFor(Function() player.State.Status = MediaPlayerState.StatusEnum.Playing)
            ' A fresh marker lets Reload below prove that closing saved the settings, since Reload
            ' replaces the in-memory values with the stored ones.
            Dim marker As String = "Test " & Guid.NewGuid().ToString()
            Global.GaldeLio.MyriadAutoPlayer5.My.MySettings.Default.LastDatabase = marker

            ' After the close the globals are Nothing, which Station.Dispose allows for with its
            ' null-conditional calls.
            MainFormTests.CloseMainForm(form)

            Assert.Equal(MediaPlayerState.StatusEnum.Closed, player.State.Status)
            Assert.Null(AutoPlayerGlobal.MediaPlayer)
            Assert.Null(AutoPlayerGlobal.MyriadMediaEngine)
            Assert.Null(AutoPlayerGlobal.MyriadDatabase)
            ' The captured database object is closed, not just unlinked: reading through it
            ' throws.
            Assert.Throws(Of InvalidOperationException)(Sub() database.Media.ReadItem(101, True))
            Global.GaldeLio.MyriadAutoPlayer5.My.MySettings.Default.Reload()
            Assert.Equal(marker, Global.GaldeLio.MyriadAutoPlayer5.My.MySettings.Default.LastDatabase)
        End Using
    End Sub

    ''' <summary>
    ''' The lowercase tag in the third case is replaced too, so tag matching ignores case, while an
    ''' unknown OCP tag is left as written.
    ''' </summary>
    <Theory>
    <InlineData("plain text", "plain text")>
    <InlineData("<p><OCP_NOW_ITEMTITLE></p>", "<p>First Song</p>")>
    <InlineData("<ocp_now_artistnames>-<OCP_NOW_ITEMTITLE><OCP_NOW_PICTUREFILENAME>!", "First Artist-First SongNowPlaying.jpg!")>
    <InlineData("a<OCP_UNKNOWN>b<OCP_NOW_ITEMTITLE>", "a<OCP_UNKNOWN>bFirst Song")>
    Public Sub OcpTags_AreReplacedWherePresent_AndUnknownTagsStay(template As String, expected As String)
        Dim item = Station.NewItem(0, StartType.Fixed, 1, 3, 101)
        item.Title = "First Song"
        item.Artist = "First Artist"
        Dim replace As MethodInfo = GetType(AutoPlayerEngine).GetMethod("ReplaceOCPTags", BindingFlags.Instance Or BindingFlags.NonPublic)
        ' GetUninitializedObject makes the engine without running its constructor or field
        ' initialisers, so these cases rely on ReplaceOCPTags using no state those would set.
        Dim engine = Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(AutoPlayerEngine))
        Assert.Equal(expected, replace.Invoke(engine, {template, item}))
    End Sub

    <Fact>
    Public Sub NextItem_ThatWrapsToNextWeek_IsShownWithNextWeek()
        ' A plain SynchronizationContext serves as Dispatcher because no window runs in this test.
        Dim engine As New AutoPlayerEngine With {.Dispatcher = New SynchronizationContext()}
        Dim now As Integer = SecondInWeek(Date.Now)
        ' earlier starts a minute before now and later a minute after, so only earlier's next play
        ' falls in the following week.
        Dim earlier = Station.NewItem(now - 60, StartType.Fixed, 1, 3)
        earlier.Title = "Earlier"
        Dim later = Station.NewItem(now + 60, StartType.Fixed, 1, 3)
        later.Title = "Later"

        engine.NextItem = earlier
        Assert.Equal("Earlier (Next Week)", engine.NextToPlayText)
        engine.NextItem = later
        Assert.Equal("Later", engine.NextToPlayText)
        engine.Dispose()
    End Sub

End Class
