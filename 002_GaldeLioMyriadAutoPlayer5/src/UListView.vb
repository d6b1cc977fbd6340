Imports System.Collections.Specialized
Imports GaldeLio.Common5
Imports GaldeLio.MyriadAutoPlayer5.Themes
Imports GaldeLio.MyriadMediaEngineCore5

Public Class UListView
    ''' <summary>
    ''' The height of an item control; each takes this height plus a 2 pixel gap in its day column.
    ''' </summary>
    Const C_ITEMHEIGHT As Integer = 90

    Private ReadOnly mDayPanels(6) As Panel
    Private ReadOnly mDayFont As Font

    ''' <summary>
    ''' WithEvents, so assigning a new collection moves the change handlers to it.
    ''' </summary>
    Private WithEvents mItems As AutoPlayerItemCollection

    Private ReadOnly mLinePositions(6) As Integer
    Private mbSaving As Boolean

    '! Dragging items
    Private mDragItem As AutoPlayerItem
    Private mInsertHolder As UInsertHolder

    '! Theming
    Private WithEvents mTheme As ITheme
    Private ReadOnly mTitleFont As Font
    Private ReadOnly mTimeFont As Font

    Private mbLoaded As Boolean

    Public Event SelectInAudioBrowser(ByVal sender As Object, ByVal e As UItem.SelectCartEventArgs)
    Public Event GoToInWeekView(ByVal sender As Object, ByVal e As UItem.GoToInWeekViewEventArgs)

    ''' <summary>
    ''' Font instance owned and disposed by this control; callers must not dispose it.
    ''' </summary>
    Public ReadOnly Property ItemTitleFont As Font
        Get
            Return mTitleFont
        End Get
    End Property

    Public ReadOnly Property ItemTimeFont As Font
        Get
            Return mTimeFont
        End Get
    End Property

    Public Sub SetItems(ByRef items As AutoPlayerItemCollection)
        mItems = items
        RecreateControls()
        Me.Refresh()
    End Sub

    Private Sub SaveToFile()
        ' Guards against a nested save while Write is still running.
        If mbSaving Then Return
        mbSaving = True
        My.Application.AutoPlayerSettings.Write()
        mbSaving = False
    End Sub

    ''' <summary>
    ''' Removing from mItems raises ItemRemoved, which takes away and disposes this control.
    ''' </summary>
    Public Sub DeleteItem(ByRef ctlItem As UItem)
        RemoveHandler ctlItem.MouseMove, AddressOf ItemMouseMove
        mItems.Remove(ctlItem.Item)
        mItems.CheckForCollisions()
        PositionControls()
        Me.Refresh()
        SaveToFile()
    End Sub

    Private Sub ItemMouseMove(sender As Object, e As MouseEventArgs)

        ' The point is kept across calls and shared by all item controls, so the tooltip is
        ' rebuilt only when the pointer position, measured in the sending item's coordinates,
        ' changes.
        Static ptOldLocation As Point = e.Location

        If Not e.Location.Equals(ptOldLocation) Then
            ptOldLocation = e.Location
            Dim sControl As UItem = TryCast(sender, UItem)

            ' --- just to be on the safe side
            If sControl Is Nothing OrElse sControl.Item Is Nothing Or sControl.Item.StartTime Is Nothing Then
                tipMain.Hide(sControl)
                tipMain.RemoveAll()
                Return
            End If

            Call SetAutoPlayerItemToolTip(tipMain, sControl, sControl.Item)

        End If
    End Sub

    Public Sub ItemSelected(ByRef item As UItem)
        ' Leaves the passed control's own flag alone; only the others are cleared.
        For Each itemCtl As UItem In pnlView.Controls.OfType(Of UItem)()
            If itemCtl IsNot item Then
                itemCtl.Item.IsSelected = False
                itemCtl.Refresh()
            End If
        Next
    End Sub

    Public Sub DeleteSelectedItem()
        Dim selItem As AutoPlayerItem = Nothing

        ' Keeps the last selected item found; if several are selected only that one is offered for
        ' deletion.
        For Each ctl As UItem In pnlView.Controls.OfType(Of UItem)().Where(Function(ctl1) ctl1.Item.IsSelected)
            selItem = ctl.Item
        Next

        Dim rc As MsgBoxResult
        Dim bChanged As Boolean

        bChanged = False
        If selItem IsNot Nothing Then
            ' DefaultButton2 makes No the default, so pressing Enter does not delete.
            rc = MsgBox("Delete """ & selItem.Title & """?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2)
            If rc = MsgBoxResult.Yes Then
                ScheduleItems.Remove(selItem)
                bChanged = True
            End If
        End If

        If bChanged Then
            ' --- Also check for collisions
            ScheduleItems.CheckForCollisions()
            PositionControls()
            Me.Refresh()
        End If
    End Sub

    Public Sub New()
        InitializeComponent()

        mTitleFont = New Font("Segoe UI", 11, FontStyle.Regular)
        mTimeFont = New Font("Segoe UI", 9, FontStyle.Regular)
        mDayFont = New Font("Segoe UI", 12, FontStyle.Bold)
        ' The theme must exist before the loop, as the header panels take their colours from it.
        mTheme = New Blue

        For iDay As Integer = 0 To 6

            ' --- Create label and label panel for the day header
            mDayPanels(iDay) = New Panel()
            Dim sDayName As String = DayOfWeekName(iDay)

            ' --- setup the named panel
            With mDayPanels(iDay)
                ' The "pnl" and "lbl" names are looked up by mTheme_ThemeChanged through
                ' Controls.Find; renaming them breaks that lookup.
                .Name = "pnl" & sDayName
                .Font = mDayFont
                .Text = sDayName
                ' Header height follows the day font; the resize handler places pnlView directly
                ' under the first header.
                .Height = TextRenderer.MeasureText(.Text, .Font).Height
                .BackColor = mTheme.ListViewHeaderBackColour
                .ForeColor = mTheme.ListViewHeaderTextColour
            End With

            ' --- Setup the label for the day
            Dim dayLabel As New Label()
            With dayLabel
                .Name = "lbl" & sDayName
                .Font = mDayFont
                .Left = 0
                .Top = -2
                .AutoEllipsis = True
                .Width = mDayPanels(iDay).Width
                .Height = mDayPanels(iDay).Height
                ' Anchoring keeps the label filling its panel when PositionDayPanels later resizes
                ' the panel.
                .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
                .Text = sDayName
                .TextAlign = ContentAlignment.MiddleCenter
            End With

            mDayPanels(iDay).Controls.Add(dayLabel)
            Me.Controls.Add(mDayPanels(iDay))
        Next

    End Sub

    Private Sub SelectCartInBrowser(ByVal sender As Object, ByVal e As UItem.SelectCartEventArgs)
        RaiseEvent SelectInAudioBrowser(sender, e)
    End Sub

    Private Sub GoToItemInWeekView(ByVal sender As Object, ByVal e As UItem.GoToInWeekViewEventArgs)
        RaiseEvent GoToInWeekView(sender, e)
    End Sub

    Private Sub PositionDayPanels()
        ''! Position the days
        On Error Resume Next

        ' On Error Resume Next skips a failing panel and places the rest.
        For iDay As Integer = 0 To 6
            Dim dayPanel As Panel = mDayPanels(iDay)
            If iDay = 0 Then
                dayPanel.Left = 0
            Else
                ' Each header starts at the previous column's right edge and takes one column's
                ' width.
                dayPanel.Left = mLinePositions(iDay - 1)
            End If
            dayPanel.Width = mLinePositions(0)
            ' Headers are raised above pnlView on every paint.
            dayPanel.BringToFront()
        Next
    End Sub

    Public Sub AddItem(item As AutoPlayerItem)
        mItems.Add(item)
        SaveToFile()
    End Sub

    Private Sub pnlView_DragDrop(sender As Object, e As DragEventArgs) Handles pnlView.DragDrop

        If mDragItem IsNot Nothing Then
            For Each oldItemCtl As UItem In pnlView.Controls.OfType(Of UItem)().Where(Function(ctl1) ctl1.Item.IsSelected)
                oldItemCtl.Item.IsSelected = False
            Next
            mDragItem.IsSelected = True
            mDragItem.UIMoving = False
            ' The start time comes from the holder's day, so this must run before
            ' RemoveInsertHolder clears mInsertHolder; the scroll below needs the holder too.
            mDragItem.StartTime = GetNextStartTimeForDay(mInsertHolder.Day)
            ' Adding to mItems raises its change events, which rebuild every item control, and
            ' then saves.
            AddItem(mDragItem)
            mDragItem = Nothing
            pnlView.ScrollControlIntoView(mInsertHolder)
            RemoveInsertHolder()
            mItems.CheckForCollisions()
            Refresh()

        End If

        SaveToFile()

    End Sub

    Private Sub RemoveInsertHolder()
        pnlView.Controls.Remove(mInsertHolder)
        mInsertHolder = Nothing
    End Sub

    Private Sub pnlView_DragEnter(sender As Object, e As DragEventArgs) Handles pnlView.DragEnter

        Dim bAllowDropData As Boolean
        Dim sClickDragData As String = ""

        ' Data from a WPF drag source. Any failure reading it is swallowed and the drop refused;
        ' items without a length are refused too.
        If e.Data.GetDataPresent("GongSolutions.Wpf.DragDrop") Then
            Try
                Dim mediaItem = GetMediaItemFromGongDragDrop(e.Data)
                If mediaItem IsNot Nothing Then
                    If mediaItem.HasLength Then
                        mDragItem = New AutoPlayerItem
                        With mDragItem
                            .Type = AutoPlayerItem.ItemTypeEnum.MediaItem
                            .MediaItemIds.Add(mediaItem.MediaId)
                            .Title = mediaItem.ItemTitle
                            .Artist = mediaItem.ArtistNames
                            .Duration = mediaItem.MediaLength.Length
                            .UIMoving = True
                            bAllowDropData = True
                        End With
                    End If
                End If
            Catch ex As Exception
            End Try
        ElseIf e.Data.GetDataPresent(DataFormats.Text) Then

            sClickDragData = CStr(e.Data.GetData(DataFormats.Text))

            If sClickDragData.StartsWith("!PAD ", StringComparison.Ordinal) Then
                Dim sPathPls As String = GetStringSection2(sClickDragData, "Path", "=", False, " ", True)
                If CheckFileExists(sPathPls) Then
                    Dim stabLocations As String() = System.IO.File.ReadAllLines(sPathPls)

                    If stabLocations.Length > 0 Then

                        Dim durTotalTime As TimeSpan = TimeSpan.Zero

                        ' --- Create a DragItem
                        mDragItem = New AutoPlayerItem
                        With mDragItem
                            ' --- Set the type to a playlist
                            .Type = AutoPlayerItem.ItemTypeEnum.MediaItemPlaylist
                            For Each sLine As String In stabLocations
                                ' The length is converted to Boolean, so any non-blank line
                                ' counts.
                                If sLine.Trim.Length Then
                                    Dim iCartID As Integer = CInt(Val(Split(sLine, ",")(0)))

                                    ' --- Let's take a look at that media item
                                    Dim itmCart As MediaItem = MyriadDatabase.Media.ReadItem(iCartID, False)

                                    ' --- if it exists in the database add to the things to do
                                    If itmCart IsNot Nothing Then
                                        ' --- Add the cart to the media id list
                                        .MediaItemIds.Add(iCartID)

                                        ' --- Add the carts length to the total
                                        durTotalTime += itmCart.MediaLength.Length
                                    End If
                                End If
                            Next

                            Dim fInfo As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(sPathPls)
                            ' Example: "Morning.pls" gives the title "Playlist: Morning"; a name without
                            ' an extension stays whole.
                            .Title = "Playlist: " & Replace(fInfo.Name, fInfo.Extension, "")
                            .PadFilename = sPathPls
                            .Duration = durTotalTime
                            .UIMoving = True
                        End With

                        ' --- if it didn't have a length there is no point allowing a drag operation
                        If durTotalTime > TimeSpan.Zero Then
                            bAllowDropData = True
                        Else
                            mDragItem = Nothing
                            e.Effect = DragDropEffects.None
                        End If
                    End If
                Else
                    ' A missing playlist file refuses the drop and leaves without refreshing.
                    e.Effect = DragDropEffects.None
                    Exit Sub
                End If
            End If

        End If

        If bAllowDropData = True Then
            e.Effect = DragDropEffects.Copy

            ' --- Adds an insert holder to the panel and
            mInsertHolder = New UInsertHolder
            pnlView.Controls.Add(mInsertHolder)

        Else
            e.Effect = DragDropEffects.None
        End If

        pnlView.Refresh()
    End Sub

    Private Sub pnlView_DragLeave(sender As Object, e As EventArgs) Handles pnlView.DragLeave
        ' --- This drag and drop action is finished.
        mDragItem = Nothing
        RemoveInsertHolder()
    End Sub

    Private Sub pnlView_DragOver(sender As Object, e As DragEventArgs) Handles pnlView.DragOver
        ' --- If there is a drag item set then reposition things as we move across the screen
        '     This gives a visual indication what what day the item will be added to.
        If mDragItem IsNot Nothing Then
            Dim ptDrag As Point

            ' --- convert the current position to a control coordinnate
            ptDrag = PointToClient(New Point(e.X, e.Y))

            For iDay As Integer = 0 To 6
                ' Picks the first column whose right edge lies beyond the pointer. Past the last
                ' edge nothing matches and Day keeps its previous value. The point is in this
                ' control's coordinates, not pnlView's.
                If ptDrag.X < mLinePositions(iDay) Then
                    mInsertHolder.Day = iDay
                    Exit For
                End If
            Next

            ' --- reposition items as there will be a space for the holder to use leaving a gap
            PositionItems()
        End If
    End Sub

    Private Sub UListView_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        pnlView.BringToFront()
        UListView_Resize(sender, e)
        mbLoaded = True
    End Sub

    Private Sub mItems_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles mItems.CollectionChanged
        RecreateControls()
    End Sub

    Private Sub mItems_ItemAdded(sender As Object, e As NotifyCollectionChangedEventArgs) Handles mItems.ItemAdded
        RecreateControls()
    End Sub

    Private Sub mItems_ItemRemoved(sender As Object, e As NotifyCollectionChangedEventArgs) Handles mItems.ItemRemoved
        ' --- Remove Cart from UI
        Dim removeList As New List(Of UItem)

        ' Controls are matched to removed items by mGUID, not by reference.
        For Each ctlItem As UItem In pnlView.Controls.OfType(Of UItem)
            If e.OldItems IsNot Nothing Then
                For Each item As AutoPlayerItem In e.OldItems
                    If item.mGUID = ctlItem.Item.mGUID Then
                        removeList.Add(ctlItem)
                    End If
                Next
            End If
        Next

        For Each item As UItem In removeList
            ' The collection closes the gap left by each removed item before its control goes.
            mItems.RepositionItemsAfterDelete(item.Item)
            pnlView.Controls.Remove(item)
            item.Dispose()
        Next

        Me.Refresh()
    End Sub

    Private Sub PositionControls()

        ' --- Loop through each day
        For iDay As Integer = 0 To 6
            ' --- Loop through each item in the list for the day
            ' And adjust the top value for each control for the day
            Dim lDayItems As List(Of AutoPlayerItem) = mItems(iDay)

            ' --- set the initial top position
            Dim iTopPos As Integer = 2

            For Each item As AutoPlayerItem In lDayItems
                ' --- Look for the gui that matches the item
                For Each ctlItem As UItem In pnlView.Controls.OfType(Of UItem)()
                    ' An item with no control takes no slot, so later items move up. Items stack
                    ' in list order, not by start time.
                    If ctlItem.Item.mGUID = item.mGUID Then
                        ' --- move it to the new position
                        ctlItem.Top = iTopPos
                        ' --- and repaint it, as its start time may have changed
                        ctlItem.Invalidate()

                        ' --- calculate the next top position
                        iTopPos += C_ITEMHEIGHT + 2 ' --- including a 2 pixel gap between items

                        ' --- Exit the inner loog to speed up the processing
                        Exit For
                    End If
                Next
            Next

        Next ' --- of day loop
    End Sub

    Private Sub RecreateControls()

        EnterMethod()

        ' --- Get the current scroll position
        Dim ptOldScrollPosition As Point = pnlView.AutoScrollPosition

        pnlView.SuspendLayout()

        ' --- Delete all controls
        ' (Make a copy of the list first as we delete the items from the list while we delete each control)
        Dim list As List(Of UItem) = pnlView.Controls.OfType(Of UItem).ToList()

        ' Walks backwards so removing a control does not shift those still to go. Handlers are
        ' detached first so disposed controls stay unsubscribed.
        For i As Integer = list.Count - 1 To 0 Step -1
            RemoveHandler list(i).SelectInAudioBrowser, AddressOf SelectCartInBrowser
            RemoveHandler list(i).GoToInWeekView, AddressOf GoToItemInWeekView
            RemoveHandler list(i).MouseMove, AddressOf ItemMouseMove
            pnlView.Controls.RemoveAt(i)
            list(i).Dispose()
        Next

        ' --- Loop through each day
        For iDay As Integer = 0 To 6
            ' --- Loop through each item in the list for the day
            ' And create the UItem for each item
            Dim iTempTopPos As Integer = 2
            Dim lTempListItems As List(Of AutoPlayerItem) = mItems(iDay)

            For Each itemSchedule As AutoPlayerItem In lTempListItems

                ' --- Create the ui for the new item
                If itemSchedule IsNot Nothing Then
                    Dim item As New UItem
                    item.ViewContainer = Me

                    With item
                        ' --- Is this the correct position ?
                        ' --- Starting to adjust fot the first day offest in the new panel display
                        .Left = itemSchedule.StartTime.DayOfWeek * mLinePositions(0) + 2
                        .Top = iTempTopPos
                        .Height = C_ITEMHEIGHT
                        .Width = mLinePositions(0) - 4
                        ' --- Assign the item from the list to the item control
                        .Item = itemSchedule
                        .SetTheme(mTheme)
                        pnlView.Controls.Add(item)
                        .BringToFront()

                        ' wire the upper layer handlers up
                        AddHandler .SelectInAudioBrowser, AddressOf SelectCartInBrowser
                        AddHandler .GoToInWeekView, AddressOf GoToItemInWeekView
                        AddHandler .MouseMove, AddressOf ItemMouseMove

                        ' --- Calculate the top pos for the next item
                        iTempTopPos += C_ITEMHEIGHT + 2 ' --- including a 2 pixel gap between items
                    End With
                End If
            Next
        Next ' --- of day loop

        ' --- Needed so new themes get all the formatting
        mTheme.OnThemeChanged()

        ' --- Set the scroll position to where it was before re-creating the controls
        pnlView.AutoScrollPosition = ptOldScrollPosition
        pnlView.ResumeLayout()
        pnlView.Refresh()

        ExitMethod()

        Return

    End Sub

    Private Sub PositionItems()
        With mInsertHolder
            .Visible = False

            'the -mLinePositions(0) is important, as the inserted holder is the first element in the list and is initially displayed directly below the header
            .Left = mLinePositions(.Day) - mLinePositions(0) + 3
            .Height = C_ITEMHEIGHT
            .Width = mLinePositions(0) - 4

            Dim lstDayItems As List(Of AutoPlayerItem) = mItems(.Day)

            If lstDayItems.Count = 0 Then
                .Top = 2
            Else
                ' Places the holder right below the day's last item, each slot being 90 pixels
                ' plus a 2 pixel gap. Example: three items give 2 + 3 * 92 = 278. With no items
                ' the formula also yields 2.
                .Top = 2 + (lstDayItems.Count * (C_ITEMHEIGHT + 2))
            End If

            .Visible = True
        End With
        pnlView.Refresh()
    End Sub

    Private Sub CalculateLinePositions()

        ' --- Calculate the size of each day based on the dimensions of the group box dislaying the schedule.
        Dim recRect As Rectangle
        Dim sngDaySize As Single

        recRect = Me.DisplayRectangle

        ' Seven equal columns share the width left after 18 pixels are set aside. Example: a 585
        ' pixel wide control gives (585 - 18) / 7 = 81 pixels per day.
        sngDaySize = CSng((recRect.Width - 18) / 7)

        ' --- The first line position the start of day2
        For iDay As Integer = 0 To 6
            'calculate the right boundary for the point of the day and store it
            mLinePositions(iDay) = CInt(sngDaySize * iDay + sngDaySize)
        Next iDay
    End Sub

    Private Sub pnlView_Paint(sender As Object, e As PaintEventArgs) Handles pnlView.Paint
        Dim iDay As Integer
        Dim iDayPos As Integer

        ' Line positions are only recalculated here, so every other user of mLinePositions sees
        ' the values from the last paint, and all zeros before the first one.
        CalculateLinePositions()

        With e.Graphics
            For iDay = 0 To 5
                iDayPos = mLinePositions(iDay)

                .DrawLine(Pens.Black, iDayPos, 0, iDayPos, e.ClipRectangle.Height)
            Next iDay
        End With


        ' Left and Width set when the controls were created are overwritten here on each paint,
        ' which is why so many handlers end with a Refresh. Example with 81 pixel days: a day 2
        ' item gets Left 162 + 3 = 165 and Width 243 - 162 - 5 = 76.
        For Each ctl As Control In pnlView.Controls
            Dim ctlUItem As UItem = TryCast(ctl, UItem)
            If ctlUItem IsNot Nothing Then
                If ctlUItem.Item.StartTime.DayOfWeek = 0 Then
                    ctl.Left = 2
                    ctl.Width = mLinePositions(0) - 4
                Else
                    ctl.Left = mLinePositions(ctlUItem.Item.StartTime.DayOfWeek - 1) + 3
                    ctl.Width = mLinePositions(ctlUItem.Item.StartTime.DayOfWeek) - mLinePositions(ctlUItem.Item.StartTime.DayOfWeek - 1) - 5
                End If
            End If
        Next
        PositionDayPanels()
    End Sub

    Private Sub UListView_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        ' Does nothing while mbLoaded is False, which it stays until the end of Load.
        If mbLoaded Then
            With pnlView
                .Location = New Point(3, mDayPanels(0).Height)
                .Size = New Size(ClientRectangle.Width - 6, (ClientRectangle.Height - pnlView.Top) - 3)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Repaint on scroll so column lines and item placement are redone.
    ''' </summary>
    Private Sub pnlView_Scroll(sender As Object, e As ScrollEventArgs) Handles pnlView.Scroll
        pnlView.Refresh()
    End Sub

    Private Sub pnlView_MouseWheel(sender As Object, e As MouseEventArgs) Handles pnlView.MouseWheel

        pnlView.Refresh()

    End Sub

    Private Sub pnlView_MouseDown(sender As Object, e As MouseEventArgs) Handles pnlView.MouseDown
        ' A left click on empty panel space clears every selection.
        If e.Button = MouseButtons.Left Then
            For Each itemCtl As UItem In pnlView.Controls.OfType(Of UItem)()
                itemCtl.Item.IsSelected = False
            Next
        End If

        pnlView.Refresh()
    End Sub

    Private Function GetNextStartTimeForDay(ByRef iDay As Integer) As AutoPlayerItemTime
        EnterMethod()

        ' --- Work out the end time for the item
        Dim lItems As List(Of AutoPlayerItem)
        Dim itemHighest As AutoPlayerItem
        Dim dTotalSeconds As Double
        lItems = mItems(iDay)
        ' Order By is a stable sort, so among items with the same HourInWeek the last in list
        ' order counts as latest. The query is deferred and re-run by each Count and index below.
        Dim lSorted = From it In lItems
                      Order By it.StartTime.HourInWeek


        ' An empty day starts at its first hour, counted in seconds from the start of the week, at
        ' index 1. Example: day 2 gives 2 * 24 * 3600 = 172800.
        If lSorted.Count = 0 Then

            dTotalSeconds = TimeSpan.FromHours(iDay * 24).TotalSeconds
            GetNextStartTimeForDay = New AutoPlayerItemTime(dTotalSeconds, 1)

        Else

            ' --- Now find the highest entry in the list - this will be the LAST item as the list is sorted by the HourInWeek in Linq
            itemHighest = lSorted(lSorted.Count - 1)
            ' The next item starts where the latest one ends within the same hour. Example: a
            ' preceding item at second 600 lasting 240 seconds gives 840.
            Dim iSecondInHourOfPrecedingItem As Integer = CInt(lSorted(lSorted.Count - 1).StartTime.SecondInHour + lSorted(lSorted.Count - 1).Duration.TotalSeconds)

            ' --- Calculate the new start time
            ' The new time needs to be created in seconds in the week
            ' Add the start time of the highest
            ' Add the duration
            ' Get the hour in week
            dTotalSeconds = TimeSpan.FromHours(itemHighest.StartTime.HourInWeek).TotalSeconds

            ' Keeps the latest item's hour and takes the next index within it.
            GetNextStartTimeForDay = New AutoPlayerItemTime(dTotalSeconds, CInt(itemHighest.StartTime.IndexInHour + 1))

            ' --- Set the second in hour to correctly offset the next item
            GetNextStartTimeForDay.SecondInHour = iSecondInHourOfPrecedingItem

        End If
        ExitMethod()

        Return GetNextStartTimeForDay

    End Function

    ''' <summary>
    ''' Reassigning the WithEvents field moves mTheme_ThemeChanged to the new theme before
    ''' OnThemeChanged is called.
    ''' </summary>
    Public Sub SetTheme(ByRef th As ITheme)
        mTheme = th

        For Each con As UItem In pnlView.Controls.OfType(Of UItem)()
            con.SetTheme(mTheme)
        Next
        mTheme.OnThemeChanged()
    End Sub

    Public ReadOnly Property Theme() As ITheme
        Get
            Return mTheme
        End Get
    End Property

    Private Sub mTheme_ThemeChanged() Handles mTheme.ThemeChanged
        Me.BackColor = mTheme.ListViewHeaderBackColour

        ' --- Header
        For i As Integer = 0 To 6
            ' Find returns an empty array if no control has this name, and indexing it throws.
            Dim con As Control = Me.Controls.Find("lbl" & DayOfWeekName(i), True)(0)

            ' --- Set the back and fore colours
            con.BackColor = mTheme.ListViewHeaderBackColour
            con.ForeColor = mTheme.ListViewHeaderTextColour

            ' --- Find the panel related to the label
            Me.Controls.Find("pnl" & DayOfWeekName(i), True)(0).BackColor = mTheme.ListViewHeaderBackColour
        Next

        pnlView.BackColor = mTheme.ListViewBackColour
    End Sub

    Private Sub pnlView_Resize(sender As Object, e As EventArgs) Handles pnlView.Resize
        pnlView.Refresh()
    End Sub

    Public Async Function InsertOrMoveItemAsync(dragItem As UIDrag) As Task
        Try
            Select Case dragItem.Action
                Case UIDrag.DragAction.Insert
                    ' Any failure is shown in a message box and nothing is saved.
                    Await mItems.InsertItemAsync(dragItem)
                Case UIDrag.DragAction.Move
                    Await mItems.MoveItemAsync(dragItem)
            End Select

            dragItem = Nothing

            mItems.CheckForCollisions()
            Me.Refresh()
            SaveToFile()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, My.Application.Info.Title)
        End Try
    End Function

End Class
