Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports GaldeLio.MyriadAutoPlayer5
Imports Xunit
Imports StartType = GaldeLio.MyriadAutoPlayer5.AutoPlayerItemTime.ItemStartType

''' <summary>
''' The week schedule editor of the main window: drops on a day column and on an item, deleting,
''' and the item tooltip. Drag and drop is raised by calling the handlers the framework would call.
''' </summary>
Public Class WeekViewTests

    ''' <summary>
    ''' Schedule times count seconds from the start of the week, so 2 * 86400 = 172800 is the
    ''' midnight that starts day 2, and adding 36000 (10 hours) gives 10:00:00 on that day.
    ''' </summary>
    Private Const Day2 As Integer = 2 * 86400

    ''' <summary>Calls a control's event handler (sender, e) or its On... method (e).</summary>
    Private Shared Sub Raise(target As Object, handler As String, e As EventArgs)
        ' Non-public members are searched too, because handlers such as pnlView_DragEnter are
        ' private. The name is looked up on the runtime type of target.
        Dim method As MethodInfo = target.GetType().GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        ' A method with one parameter is treated as an On... override and gets only e. Otherwise
        ' target is passed as the sender, the way a raised event would pass it.
        method.Invoke(target, If(method.GetParameters().Length = 1, {e}, {target, e}))
    End Sub

    ''' <summary>
    ''' The framework gives drag coordinates in screen pixels, so callers convert to screen first.
    ''' Key state 0 means no key or button is held, all effects are allowed, and the effect starts
    ''' as None.
    ''' </summary>
    Private Shared Function Drag(data As IDataObject, screenPoint As Point) As DragEventArgs
        Return New DragEventArgs(data, 0, screenPoint.X, screenPoint.Y, DragDropEffects.All, DragDropEffects.None)
    End Function

    Private Shared Function ItemControls(form As frmMain) As List(Of UItem)
        ' Sorting by second in week makes index 0 the earliest item, whatever order the controls
        ' sit in inside the panel.
        Return form.ctlWeek.pnlView.Controls.OfType(Of UItem)().OrderBy(Function(c) c.Item.StartTime.SecondInWeek).ToList()
    End Function

    ''' <summary>Runs body on the week editor of a main window showing three items of day 2's 10 o'clock hour.</summary>
    Private Shared Sub OpenEditor(station As Station, body As Action(Of frmMain))
        ' The items start at 10:00:00, 10:00:03 and 10:00:07 with media ids 101, 102 and 103. The
        ' fourth argument acts as the length in seconds (3, 4, 2), as the asserted start times
        ' below bear out, so each pinned item starts where the previous one ends and day 2's
        ' content ends at 10:00:09.
        station.WriteSchedule(Station.NewItem(Day2 + 36000, StartType.Fixed, 1, 3, 101), Station.NewItem(Day2 + 36003, StartType.PinToPrevious, 2, 4, 102),
                              Station.NewItem(Day2 + 36007, StartType.PinToPrevious, 3, 2, 103))
        MainFormTests.WithMainForm(
            Sub(form)
                ' Clicking the dashboard's edit button opens the week editor. The body runs only
                ' once all three item controls exist.
                form.ctlDashboard.cmdEditSchedule.PerformClick()
                Station.WaitFor(Function() ItemControls(form).Count = 3)
                body(form)
            End Sub)
    End Sub

    <Fact>
    Public Sub PlaylistDroppedOnADayColumn_IsAddedAfterThatDaysLastItem_AndSaved()
        Using station As New Station
            Dim padFile As String = Path.Combine(station.Folder, "news.cls")
            ' Each line holds a media id and a title, and the ids are kept in file order: 103
            ' before 101.
            File.WriteAllLines(padFile, {"103,Third", "101,First"})
            OpenEditor(station,
                Sub(form)
                    Dim week As UListView = form.ctlWeek
                    ' Painting the view first means the private day-line positions read next
                    ' belong to the current layout.
                    week.Refresh()
                    Dim lines = DirectCast(GetType(UListView).GetField("mLinePositions", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(week), Integer())
                    Dim overDay2 As Point = week.PointToScreen(New Point(lines(2) - 10, 60))
                    Dim data As New DataObject(DataFormats.Text, "!PAD Path=" & padFile & " Title=News")

                    ' Enter, Over and Drop are raised in the order a real drag sends them.
                    Raise(week, "pnlView_DragEnter", Drag(data, overDay2))
                    Raise(week, "pnlView_DragOver", Drag(data, overDay2))
                    Raise(week, "pnlView_DragDrop", Drag(data, overDay2))

                    Dim added As AutoPlayerItem = AutoPlayerGlobal.ScheduleItems(2).Last()
                    ' The title comes from the pad file's name without its extension, not from the
                    ' Title=News part of the dropped text.
                    Assert.Equal("Playlist: news", added.Title)
                    Assert.Equal({103, 101}, added.MediaItemIds.ToArray())
                    ' The playlist's length is the sum of its items: 2 s for 103 plus 3 s for 101
                    ' gives 5 s.
                    Assert.Equal(TimeSpan.FromSeconds(5), added.Duration)
                    ' The playlist goes after the day's last item, so 10:00:07 plus 2 s gives
                    ' 10:00:09, and it becomes fourth in the hour after indexes 1 to 3.
                    Assert.Equal(Day2 + 36009, added.StartTime.SecondInWeek)
                    Assert.Equal(4.0, added.StartTime.IndexInHour)
                    Assert.Equal(4, ItemControls(form).Count)
                    ' The drop also writes the schedule file, which now refers to the pad file.
                    Assert.Contains("news.cls", File.ReadAllText(station.ScheduleFile))
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub ItemDroppedOnAnotherItem_MovesThere_AndAPlaylistDroppedOnAnItemIsInsertedThere()
        Using station As New Station
            Dim padFile As String = Path.Combine(station.Folder, "jingles.cls")
            File.WriteAllLines(padFile, {"103,Third"})
            OpenEditor(station,
                Sub(form)
                    ' The format is named after UItem's full type name, and the payload is the
                    ' third control itself (media 103, 2 s long).
                    Dim move As New DataObject(GetType(UItem).FullName, ItemControls(form)(2))
                    ' Dropped on the second control, the item takes that control's place. The
                    ' check waits until index 1 of day 2 holds Third Song before reading the
                    ' times.
                    Raise(ItemControls(form)(1), "OnDragDrop", Drag(move, Point.Empty))
                    Station.WaitFor(Function() AutoPlayerGlobal.ScheduleItems(2)(1).Title = "Third Song", what:="for the move")
                    ' Start times are recomputed from the lengths: First Song at 10:00:00 for 3 s,
                    ' Third Song at 10:00:03 for 2 s, then Second Song at 10:00:05.
                    Assert.Equal({Day2 + 36000, Day2 + 36003, Day2 + 36005}, AutoPlayerGlobal.ScheduleItems.Select(Function(i) i.StartTime.SecondInWeek))

                    Dim insert As New DataObject(DataFormats.Text, "!PAD Path=" & padFile)
                    ' ItemControls sorts again, so index 2 is now Second Song at 10:00:05, and the
                    ' playlist is inserted in its place.
                    Raise(ItemControls(form)(2), "OnDragDrop", Drag(insert, Point.Empty))
                    Station.WaitFor(Function() AutoPlayerGlobal.ScheduleItems.Count() = 4, what:="for the insert")
                    Assert.Equal({"First Song", "Third Song", "Playlist: jingles", "Second Song"}, AutoPlayerGlobal.ScheduleItems.Select(Function(i) i.Title))
                    ' The jingles playlist holds only 103, which is 2 s long, so Second Song moves
                    ' from 10:00:05 to 10:00:07.
                    Assert.Equal({Day2 + 36000, Day2 + 36003, Day2 + 36005, Day2 + 36007}, AutoPlayerGlobal.ScheduleItems.Select(Function(i) i.StartTime.SecondInWeek))
                    Assert.Contains("jingles.cls", File.ReadAllText(station.ScheduleFile))
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub DeletingTheSelectedItemWithTheDeleteKey_ClosesTheGapInTheScheduleAndTheDayColumn_AndSavesTheSchedule()
        Using station As New Station
            OpenEditor(station,
                Sub(form)
                    ' Selecting First Song (3 s, media 101) makes it the item the Delete key
                    ' removes, as the asserts below show.
                    ItemControls(form)(0).Item.IsSelected = True
                    ' Where each control that moves up was last painted: the box's own repaints come before the move.
                    Dim paintedAtTop As New Dictionary(Of UItem, Integer)
                    For Each moved As UItem In ItemControls(form).Skip(1)
                        ' A value of -1 marks a control that has not painted since its hook was
                        ' added. No control's Top is -1 after the move, so the wait below holds
                        ' until every moved control has repainted.
                        paintedAtTop(moved) = -1
                        AddHandler moved.Paint, Sub() paintedAtTop(moved) = moved.Top
                    Next
                    ' Answers Yes on the confirmation box once it shows.
                    Using answer As New Timer With {.Interval = 50}
                        ' The confirmation box is modal, so OnKeyDown returns only after it
                        ' closes. The timer ticks inside that box's message loop and clicks a Yes
                        ' button on any form other than the main window; & is removed because it
                        ' marks a mnemonic, and ticks that find no such button do nothing.
                        AddHandler answer.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot form).SelectMany(Function(f) f.Controls.OfType(Of Button)()).FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Yes")?.PerformClick()
                        answer.Start()
                        Raise(form, "OnKeyDown", New KeyEventArgs(Keys.Delete))
                    End Using

                    ' Deleting the 3 s item pulls the pinned items up by 3 s: Second Song moves
                    ' from 10:00:03 to 10:00:00 and Third Song from 10:00:07 to 10:00:04.
                    Assert.Equal({Day2 + 36000, Day2 + 36004}, AutoPlayerGlobal.ScheduleItems.Select(Function(i) i.StartTime.SecondInWeek))
                    ' The remaining controls move up in the day column, and the first now sits at
                    ' top 2.
                    Assert.Equal({2, 94}, ItemControls(form).Select(Function(c) c.Top))
                    ' Each draws its new start time again once the message loop has run.
                    Station.WaitFor(Function() paintedAtTop.All(Function(p) p.Value = p.Key.Top), seconds:=2, what:="for the moved items to repaint")
                    Dim saved As String = File.ReadAllText(station.ScheduleFile)
                    ' Media 101 is gone from the saved file, and Third Song's new start, 4 seconds
                    ' into the hour, has been written.
                    Assert.DoesNotContain("<HDRef>101</HDRef>", saved)
                    Assert.Contains("<SecondInHour>4</SecondInHour>", saved)
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub ItemTooltip_ShowsTitleArtistMediaIdsStartEndAndLength()
        Using station As New Station
            Dim padFile As String = Path.Combine(station.Folder, "news.cls")
            File.WriteAllLines(padFile, {"103,Third", "101,First"})
            ' 65 s after 10:00 is 10:01:05. With a length of 185 s the song ends at 10:04:10, and
            ' its length shows as 00:03:05.
            Dim song = Station.NewItem(Day2 + 36000 + 65, StartType.Fixed, 1, 185, 101)
            song.Title = "First Song"
            song.Artist = "First Artist"
            ' At 36250 s, which is 10:04:10, the playlist follows the song directly. Its 5 s
            ' length matches the Length line asserted below.
            Dim playlist = Station.NewItem(Day2 + 36250, StartType.PinToPrevious, 2, 5, padFile:=padFile)
            playlist.Title = "Playlist: news"
            playlist.MediaItemIds.AddRange({103, 101})
            Using tip As New ToolTip, target As New Control

                SetAutoPlayerItemToolTip(tip, target, song)
                ' Line breaks are normalised to vbCrLf so the comparison holds whatever
                ' Environment.NewLine is. Every line ends with a break, the last one included.
                Assert.Equal("""First Song"" by First Artist" & vbCrLf & "Media Item 101" & vbCrLf & "Start time: 10:01:05" & vbCrLf &
                             "End time: 10:04:10" & vbCrLf & "Length: 00:03:05" & vbCrLf, tip.GetToolTip(target).Replace(Environment.NewLine, vbCrLf))

                SetAutoPlayerItemToolTip(tip, target, playlist)
                Dim text As String = tip.GetToolTip(target)
                Assert.StartsWith("Playlist: news", text)
                ' Each media id of the playlist gets its own line with that item's title. Contains
                ' does not check the order of these lines.
                Assert.Contains("Media Item 103: ""Third Song""", text)
                Assert.Contains("Media Item 101: ""First Song""", text)
                Assert.Contains("Length: 00:00:05", text)
            End Using
        End Using
    End Sub

End Class
