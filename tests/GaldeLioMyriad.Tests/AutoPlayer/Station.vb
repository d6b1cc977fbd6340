Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports GaldeLio.MyriadAutoPlayer5
Imports GaldeLio.MyriadDatabaseCore5
Imports GaldeLio.MyriadMediaEngineCore5
Imports Xunit

' The AutoPlayer's state is process-wide (AutoPlayerGlobal), so its tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What start-up sets up behind the licence check, on a temporary folder: the stand-in database
''' ("Test", three media items of 3, 4 and 2 seconds), the media engine with its time display timer,
''' player 1 and this location's id, an empty schedule, the day names and the Blue theme.
''' </summary>
Friend Class Station
    Implements IDisposable

    ''' <summary>
    ''' A fresh GUID folder per instance keeps each test's files apart and lets Dispose delete the
    ''' whole tree.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "autoplayer-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly DatabaseFolder As String
    Private ReadOnly mTimer As New Microsoft.VisualBasic.MsTimerNative

    Public Shared ReadOnly Property App As Global.GaldeLio.MyriadAutoPlayer5.My.MyApplication
        Get
            Return Global.GaldeLio.MyriadAutoPlayer5.My.MyProject.Application
        End Get
    End Property

    Public Sub New(Optional fadeSeconds As Integer = 1)
        ' Server\Test matches the server path set below and the database name "Test" that is
        ' opened with it.
        DatabaseFolder = Path.Combine(Folder, "Server", "Test")
        Directory.CreateDirectory(DatabaseFolder)
        ' One tab-separated line per item: id, title, artist, seconds and, for 101 only, a picture
        ' file.
        File.WriteAllLines(Path.Combine(DatabaseFolder, "Media.txt"), {
            "101" & vbTab & "First Song" & vbTab & "First Artist" & vbTab & "3" & vbTab & "first.jpg",
            "102" & vbTab & "Second Song" & vbTab & "Second Artist" & vbTab & "4",
            "103" & vbTab & "Third Song" & vbTab & "Third Artist" & vbTab & "2"})
        ' An 8-by-8 picture, so tests can tell it apart from other images by its width.
        Using picture As New Bitmap(8, 8)
            picture.Save(Path.Combine(DatabaseFolder, "first.jpg"), ImageFormat.Jpeg)
        End Using
        ' Each test's fade length is written to this file before the database is opened.
        File.WriteAllText(Path.Combine(DatabaseFolder, "Station.txt"), "PlayerFadeDuration=" & fadeSeconds)

        Dim sharedSettings As New SharedSettings
        With sharedSettings.FileLocations
            .Data = Path.Combine(Folder, "Data")
            .SqlConnectionSettings.ServerNameInstance = Path.Combine(Folder, "Server")
            ' UpdateConnectionString must follow the change of ServerNameInstance, because the
            ' open below uses the resulting ConnectionString.
            .SqlConnectionSettings.UpdateConnectionString()
        End With
        AutoPlayerGlobal.MyriadSharedSettings = sharedSettings
        AutoPlayerGlobal.MyriadDatabase = New MyriadDatabase(Nothing, sharedSettings.FileLocations)
        ' Result blocks until the open ends, and a failed open fails the test inside the
        ' constructor.
        Assert.True(AutoPlayerGlobal.MyriadDatabase.OpenDatabaseAsync("Test", sharedSettings.FileLocations.SqlConnectionSettings.ConnectionString, True, False).Result)

        AutoPlayerGlobal.MediaEngineSettings = New MediaEngineSettings
        AutoPlayerGlobal.MyriadMediaEngine = New MediaEngine(Nothing, AutoPlayerGlobal.MediaEngineSettings, True)
        Assert.True(AutoPlayerGlobal.MyriadMediaEngine.InitialiseEngineAsync("Test", 0).Result)
        ' The timer starts here and is stopped first in Dispose, so Timer_Timer ticks run only
        ' while the engine exists.
        mTimer.Interval = cMediaPlayerTimerUpdateInterval
        AddHandler mTimer.Elapsed, AddressOf Timer_Timer
        mTimer.Enabled = True
        AutoPlayerGlobal.MediaPlayer = New MediaPlayerLocal
        AutoPlayerGlobal.MediaPlayer.InitialisePlayer(1, AutoPlayerGlobal.MediaEngineSettings.Players(1), MediaItem.ContentTypesEnum.Audio, 100, AutoPlayerGlobal.MediaEngineSettings.SmoothStream)
        ' The id comes from the open database, so this call must follow the open. It is stored in
        ' both the shared settings and the database so that play log rows match the shared
        ' settings.
        Dim locationId As Integer = AutoPlayerGlobal.MyriadDatabase.GetLocationId(Environment.MachineName, LocationInfo.SoftwareTypeEnum.Playout, "5", "Test", False)
        sharedSettings.LocationId = locationId
        AutoPlayerGlobal.MyriadDatabase.LocationId = locationId

        ' A new, empty collection for each Station, since the global outlives each test.
        AutoPlayerGlobal.ScheduleItems = New AutoPlayerItemCollection
        GetDayOfWeekNames()
        App.Theme = New Themes.Blue
        App.Volume = 100
    End Sub

    ''' <summary>
    ''' Built from the database's file locations, so it can be read only while
    ''' AutoPlayerGlobal.MyriadDatabase is set.
    ''' </summary>
    Public ReadOnly Property ScheduleFile As String
        Get
            Return Path.Combine(AutoPlayerGlobal.MyriadDatabase.FileLocations.AutoPlayer, "Schedule", "Schedule.xml")
        End Get
    End Property

    Public ReadOnly Property NowPlayingFolder As String
        Get
            Return Path.Combine(AutoPlayerGlobal.MyriadDatabase.FileLocations.AutoPlayer, "NowPlaying")
        End Get
    End Property

    ''' <summary>A schedule item of the stand-in database's media (or a playlist file when padFile is given).</summary>
    Public Shared Function NewItem(secondInWeek As Integer, startType As AutoPlayerItemTime.ItemStartType, index As Integer, duration As Integer, Optional mediaId As Integer = 0, Optional padFile As String = Nothing) As AutoPlayerItem
        ' The title is only a placeholder naming the start second; tests that check titles set
        ' them or read the file back.
        Dim item As New AutoPlayerItem With {.Duration = TimeSpan.FromSeconds(duration), .Title = "Item " & secondInWeek}
        item.StartTime = New AutoPlayerItemTime With {.SecondInWeek = secondInWeek, .Type = startType, .IndexInHour = index}
        If padFile Is Nothing Then
            item.Type = AutoPlayerItem.ItemTypeEnum.MediaItem
            ' Without a mediaId the item still holds one id, 0.
            item.MediaItemIds.Add(mediaId)
        Else
            item.Type = AutoPlayerItem.ItemTypeEnum.MediaItemPlaylist
            item.PadFilename = padFile
        End If
        Return item
    End Function

    ''' <summary>Writes the schedule file from the given items, as the AutoPlayer writes it.</summary>
    Public Sub WriteSchedule(ParamArray items As AutoPlayerItem())
        ' Items already in the global schedule are written too, and all of them are cleared
        ' afterwards, so the main window or ReadAsync loads the schedule from the file alone.
        Directory.CreateDirectory(Path.GetDirectoryName(ScheduleFile))
        For Each item In items
            AutoPlayerGlobal.ScheduleItems.Add(item)
        Next
        Assert.Equal(0, New AutoPlayerSettings With {.Filename = ScheduleFile}.Write())
        AutoPlayerGlobal.ScheduleItems.Clear()
    End Sub

    ''' <summary>Pumps the UI thread's messages until the condition holds; fails after the bound.</summary>
    Public Shared Sub WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 15, Optional what As String = "")
        Dim clock As Stopwatch = Stopwatch.StartNew()
        ' The condition is checked before any pumping, so one that already holds returns at once.
        ' The timeout is checked only between polls, and an exception from the condition ends the
        ' wait.
        While Not condition()
            If clock.Elapsed.TotalSeconds > seconds Then Assert.Fail("Timed out waiting " & what)
            ' DoEvents runs the messages posted to this thread, which is where the
            ' WindowsFormsSynchronizationContext delivers the engine's work.
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The timer stops first so that no tick reaches the engine while it is shut down.
        mTimer.Enabled = False
        ' The null-conditional calls allow for a main window that was already closed, since that
        ' sets these globals to Nothing.
        AutoPlayerGlobal.MediaPlayer?.TerminatePlayerAsync().Wait()
        AutoPlayerGlobal.MyriadMediaEngine?.TerminatePlayersAsync().Wait()
        AutoPlayerGlobal.MyriadDatabase?.CloseDatabase()
        AutoPlayerGlobal.MediaPlayer = Nothing
        AutoPlayerGlobal.MyriadMediaEngine = Nothing
        AutoPlayerGlobal.MyriadDatabase = Nothing
        ' An IOException, such as one from a file still open, is swallowed, and the folder then
        ' stays behind.
        Try
            Directory.Delete(Folder, True)
        Catch ex As IOException
        End Try
    End Sub

End Class
