Imports System.IO
Imports GaldeLio.MyriadAutoPlayer5
Imports Xunit
Imports StartType = GaldeLio.MyriadAutoPlayer5.AutoPlayerItemTime.ItemStartType

''' <summary>The schedule model and its file: through AutoPlayerSettings and AutoPlayerItemCollection.</summary>
Public Class ScheduleTests

    ''' <summary>
    ''' Read from AutoPlayerGlobal on every call rather than cached, so each assertion sees
    ''' whichever collection the global holds at that moment.
    ''' </summary>
    Private Shared Function Schedule() As AutoPlayerItemCollection
        Return AutoPlayerGlobal.ScheduleItems
    End Function

    ''' <summary>
    ''' Projects start seconds in enumeration order, so a single comparison checks both the times
    ''' and the order.
    ''' </summary>
    Private Shared Function Starts(items As IEnumerable(Of AutoPlayerItem)) As Integer()
        Return items.Select(Function(i) i.StartTime.SecondInWeek).ToArray()
    End Function

    <Fact>
    Public Sub ScheduleFile_WriteThenRead_KeepsVolumeItemsAndReadsTitlesFromTheDatabase()
        Using station As New Station
            Dim padFile As String = Path.Combine(station.Folder, "morning show.cls")
            File.WriteAllLines(padFile, {"101,First", "", "102,Second"})
            ' 30 hours into the week is day 1 at 06:00, so this item starts at 06:01:30 on day 1.
            Dim song = Station.NewItem(30 * 3600 + 90, StartType.Fixed, 1, 3, 101)
            song.IsLocked = True
            ' The stale title is not kept: reading takes title, artist and duration from the
            ' database by id.
            song.Title = "old title"
            ' The playlist is written with 0 seconds. The 7 seconds it has after reading are 101's
            ' 3 plus 102's 4, with the blank line in the pad file skipped.
            Dim playlist = Station.NewItem(31 * 3600, StartType.PinToPrevious, 2, 0, padFile:=padFile)
            ' Volume is 65 when the file is written and 100 after, so only reading the file can
            ' bring it back to 65.
            Station.App.Volume = 65
            station.WriteSchedule(song, playlist)
            Station.App.Volume = 100

            Dim settings As New AutoPlayerSettings With {.Filename = station.ScheduleFile}
            ' ReadAsync gives 0 on success and -1 on failure, as the next test shows.
            Assert.Equal(0, settings.ReadAsync().Result)

            Assert.Equal(65, Station.App.Volume)
            Dim items = Schedule().ToList()
            Assert.Equal(2, items.Count)
            With items(0)
                Assert.Equal({101}, .MediaItemIds.ToArray())
                Assert.Equal("First Song", .Title)
                Assert.Equal("First Artist", .Artist)
                Assert.Equal(TimeSpan.FromSeconds(3), .Duration)
                Assert.Equal(30 * 3600 + 90, .StartTime.SecondInWeek)
                Assert.Equal(StartType.Fixed, .StartTime.Type)
                Assert.True(.IsLocked)
            End With
            With items(1)
                Assert.Equal(AutoPlayerItem.ItemTypeEnum.MediaItemPlaylist, .Type)
                ' The title comes from the pad file name "morning show.cls", with the extension
                ' dropped and each word capitalised.
                Assert.Equal("Playlist: Morning Show", .Title)
                Assert.Equal(padFile, .PadFilename)
                Assert.Equal({101, 102}, .MediaItemIds.ToArray())
                Assert.Equal(TimeSpan.FromSeconds(7), .Duration)
                Assert.Equal(StartType.PinToPrevious, .StartTime.Type)
                Assert.Equal(2.0, .StartTime.IndexInHour)
                Assert.False(.IsLocked)
            End With
        End Using
    End Sub

    <Fact>
    Public Sub ScheduleFile_Read_DropsOnlyInvalidItems_AndRefusesMissingOrForeignFiles()
        Using station As New Station
            Dim item = Function(type As Integer, content As String) String.Format("<Item><Type>{0}</Type>{1}</Item>", type, content)
            ' Each bad variant below changes exactly one tag of Good, so each drop is due to that
            ' tag alone.
            Const Good As String = "<HDRef>101</HDRef><SecondInHour>0</SecondInHour><StartType>2</StartType><Hour>10</Hour><Index>1</Index><IsLocked>false</IsLocked>"
            Directory.CreateDirectory(Path.GetDirectoryName(station.ScheduleFile))
            ' Of the seven items only the first survives. The others are dropped: hour 168 lies
            ' past the week's last hour, 167; index 0 is refused; so are start type 3, media 999
            ' that is absent from the database, an item with no HDRef, and a playlist whose file
            ' is missing.
            File.WriteAllText(station.ScheduleFile, "<MyriadSimpleScheduler><Volume>80</Volume><ScheduleItems>" &
                item(1, Good) &
                item(1, Good.Replace("<Hour>10</Hour>", "<Hour>168</Hour>")) &
                item(1, Good.Replace("<Index>1</Index>", "<Index>0</Index>")) &
                item(1, Good.Replace("<StartType>2</StartType>", "<StartType>3</StartType>")) &
                item(1, Good.Replace("<HDRef>101</HDRef>", "<HDRef>999</HDRef>")) &
                item(1, Good.Replace("<HDRef>101</HDRef>", "")) &
                item(2, "<Filename>" & Path.Combine(station.Folder, "missing.cls") & "</Filename><Hour>11</Hour><Index>1</Index>") &
                "</ScheduleItems></MyriadSimpleScheduler>")
            Dim settings As New AutoPlayerSettings With {.Filename = station.ScheduleFile}

            Assert.Equal(0, settings.ReadAsync().Result)
            Assert.Equal({10 * 3600}, Starts(Schedule()))
            Assert.Equal(80, Station.App.Volume)

            File.WriteAllText(station.ScheduleFile, "<SomethingElse />")
            ' A file whose root element is not MyriadSimpleScheduler is refused with this message.
            Assert.Equal(-1, settings.ReadAsync().Result)
            Assert.Equal("File is not a valid settings file.", settings.mstrLastError)
            settings.Filename = Path.Combine(station.Folder, "none.xml")
            Assert.Equal(-1, settings.ReadAsync().Result)
            Assert.Contains("none.xml", settings.mstrLastError)
            ' Both failed reads leave the schedule from the earlier good read in place.
            Assert.Single(Schedule())
        End Using
    End Sub

    <Fact>
    Public Sub Clone_CopiesTitleAndArtistTextAsItIs_AndANothingTitleAsEmpty()
        Dim item = Station.NewItem(36000, StartType.Fixed, 1, 3, 101)
        item.Title = Nothing
        ' The artist mixes CJK characters, an emoji outside the Basic Multilingual Plane and a
        ' Latin letter with a stroke, so any re-encoding in Clone would show.
        item.Artist = "東京事変 🎸 Ørjan"

        Dim copy As AutoPlayerItem = item.Clone()

        Assert.Equal("", copy.Title)
        Assert.Equal("東京事変 🎸 Ørjan", copy.Artist)
    End Sub

    <Fact>
    Public Sub GetNextItem_FollowsWeekOrder_SkipsWhatIsOverFromNow_AndWrapsToNextWeek()
        Dim schedule As New AutoPlayerItemCollection
        Assert.Null(schedule.GetNextItem(Nothing))
        ' Counting from the start of the week's last hour, played runs from second 3500 to 3540
        ' and pinned from 3540 to 3599, the week's last second; over holds only second 0 of the
        ' week.
        Dim lastHour As Integer = modAutoPlayer5.SecondsInWeek - 3600
        Dim over = Station.NewItem(0, StartType.Fixed, 1, 1)
        Dim played = Station.NewItem(lastHour + 3500, StartType.Fixed, 1, 40)
        played.PlayedStatus = AutoPlayerItem.ItemPlayStateEnum.Played
        Dim pinned = Station.NewItem(lastHour + 3540, StartType.PinToPrevious, 2, 59)
        ' The items are added out of week order, so the next item must be found by start time, not
        ' by the order of Add.
        schedule.Add(pinned)
        schedule.Add(over)
        schedule.Add(played)

        ' With Nothing the search starts from now. over has ended unless now is second 0, and
        ' played starts before pinned, so pinned can win only because Played items are passed
        ' over.
        Assert.Same(pinned, schedule.GetNextItem(Nothing))
        ' Given an item, the next one in week order is returned even when it is Played, and after
        ' the week's last item the search wraps round to second 0.
        Assert.Same(played, schedule.GetNextItem(over))
        Assert.Same(pinned, schedule.GetNextItem(played))
        Assert.Same(over, schedule.GetNextItem(pinned))
    End Sub

    <Fact>
    Public Sub CheckForCollisions_MarksOnlyOverlappingItems()
        Dim schedule As New AutoPlayerItemCollection
        ' first spans 36000 to 36120 and overlapping starts inside it. afterFirst starts on
        ' first's end second, which does not count as overlap, and later starts well after.
        Dim first = Station.NewItem(36000, StartType.Fixed, 1, 120)
        Dim overlapping = Station.NewItem(36060, StartType.Fixed, 2, 60)
        Dim afterFirst = Station.NewItem(36120, StartType.PinToPrevious, 3, 60)
        Dim later = Station.NewItem(36300, StartType.Fixed, 4, 60)
        ' The items are added in reverse, so the check cannot rely on insertion order.
        For Each item In {later, afterFirst, overlapping, first}
            schedule.Add(item)
        Next

        schedule.CheckForCollisions()
        Assert.Equal({True, True, False, False}, {first.HasTimeClash, overlapping.HasTimeClash, afterFirst.HasTimeClash, later.HasTimeClash})

        ' After the overlap is removed, a second check clears first's flag, so each check
        ' recomputes the flags rather than only setting them.
        schedule.Remove(overlapping)
        schedule.CheckForCollisions()
        Assert.False(first.HasTimeClash)
    End Sub

    <Fact>
    Public Sub DayIndexer_GivesTheDaysItemsByHourThenIndex()
        Dim schedule As New AutoPlayerItemCollection
        Dim day1 As Integer = 86400
        ' On day 1, 3600 and 3700 share hour 1 with indexes 1 and 2, 7200 is in hour 2, and 2 *
        ' day1 belongs to day 2.
        For Each item In {Station.NewItem(day1 + 7200, StartType.Fixed, 1, 10), Station.NewItem(day1 + 3700, StartType.PinToPrevious, 2, 10),
                          Station.NewItem(2 * day1, StartType.Fixed, 1, 10), Station.NewItem(day1 + 3600, StartType.Fixed, 1, 10)}
            schedule.Add(item)
        Next

        Assert.Equal({day1 + 3600, day1 + 3700, day1 + 7200}, Starts(schedule(1)))
        ' A day with no items gives an empty sequence, not Nothing.
        Assert.Empty(schedule(3))
    End Sub

    <Fact>
    Public Sub RepositionItemsAfterDelete_PinnedItemsCloseTheGapUpToTheNextFixedItem()
        Dim schedule As New AutoPlayerItemCollection
        ' A fixed item heads a chain of three pinned items, ending at 36180. A second fixed item
        ' with its own pinned follower starts 1620 seconds later.
        Dim items = {Station.NewItem(36000, StartType.Fixed, 1, 60), Station.NewItem(36060, StartType.PinToPrevious, 2, 60),
                     Station.NewItem(36120, StartType.PinToPrevious, 3, 30), Station.NewItem(36150, StartType.PinToPrevious, 4, 30),
                     Station.NewItem(37800, StartType.Fixed, 5, 60), Station.NewItem(37860, StartType.PinToPrevious, 6, 60)}
        For Each item In items
            schedule.Add(item)
        Next

        ' Remove comes first, and the removed item is then passed in to show where the gap is.
        schedule.Remove(items(1))
        schedule.RepositionItemsAfterDelete(items(1))

        ' The 60-second gap closes: 36120 moves to 36060 and 36150 to 36090, while the fixed item
        ' at 37800 and its follower keep their times.
        Assert.Equal({36000, 36060, 36090, 37800, 37860}, Starts(schedule))
    End Sub

    <Fact>
    Public Sub InsertAndMove_TakeTheTargetsPlace_AndTheHoursPinnedItemsFollow()
        ' A Station is needed because inserting reads media 103 from the database.
        Using station As New Station
            Dim fixedItem = Station.NewItem(36000, StartType.Fixed, 1, 60, 101)
            Dim second = Station.NewItem(36060, StartType.PinToPrevious, 2, 60, 102)
            Dim third = Station.NewItem(36120, StartType.PinToPrevious, 3, 60, 103)
            For Each item In {fixedItem, second, third}
                Schedule().Add(item)
            Next
            Dim changes As Integer
            AddHandler Schedule().CollectionChanged, Sub() changes += 1

            Dim insert As New UIDrag With {.Action = UIDrag.DragAction.Insert, .ItemType = AutoPlayerItem.ItemTypeEnum.MediaItem, .MediaId = "103",
                                           .DestinationTime = New AutoPlayerItemTime.ItemTimeDescriptor(TimeSpan.FromSeconds(36060), StartType.PinToPrevious, 2)}
            ' The inserted item takes position 2 at 36060 with 103's 2 seconds. That pushes second
            ' to 36062 and third to 36122, and the indexes are renumbered 1 to 4.
            Schedule().InsertItemAsync(insert).Wait()

            Dim inserted = Schedule().ToList()(1)
            Assert.Equal("Third Song", inserted.Title)
            Assert.Equal({36000, 36060, 36062, 36122}, Starts(Schedule()))
            Assert.Equal({1.0, 2, 3, 4}, Schedule().Select(Function(i) i.StartTime.IndexInHour).ToArray())

            Dim move As New UIDrag With {.Action = UIDrag.DragAction.Move, .ScheduleItem = third,
                                         .DestinationTime = New AutoPlayerItemTime.ItemTimeDescriptor(TimeSpan.FromSeconds(36060), StartType.PinToPrevious, 2)}
            ' Moving third into position 2 puts its 60 seconds at 36060, so inserted follows at
            ' 36120 and second at 36122.
            Schedule().MoveItemAsync(move).Wait()

            Assert.Equal({fixedItem, third, inserted, second}, Schedule().ToArray())
            Assert.Equal({36000, 36060, 36120, 36122}, Starts(Schedule()))
            ' The two operations together must raise exactly two events, however many items they
            ' shift.
            Assert.Equal(2, changes)
        End Using
    End Sub

End Class
