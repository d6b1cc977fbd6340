''' <summary>
''' One schedule item in the week view: start time, title, artist and the clash mark, in the
''' theme's selected or unselected colours. A click selects it; its menu deletes it, edits a
''' playlist or selects the media item in the audio browser. Dragging one item onto another moves
''' it there; a media item or playlist dropped onto an item is inserted there.
''' </summary>
Public Class UItem
    Inherits UserControl

    ''' <summary>
    ''' Carries the media id that the audio browser should select; the menu raises it with the
    ''' item's first media id.
    ''' </summary>
    Public Class SelectCartEventArgs
        Inherits EventArgs

        Public ReadOnly Property MediaId As Integer

        Public Sub New(mediaId As Integer)
            Me.MediaId = mediaId
        End Sub
    End Class

    ''' <summary>
    ''' Carries the schedule item that the week view should go to.
    ''' </summary>
    Public Class GoToInWeekViewEventArgs
        Inherits EventArgs

        Public ReadOnly Property Item As AutoPlayerItem

        Public Sub New(item As AutoPlayerItem)
            Me.Item = item
        End Sub
    End Class

    Public Event SelectInAudioBrowser(sender As Object, e As SelectCartEventArgs)
    Public Event GoToInWeekView(sender As Object, e As GoToInWeekViewEventArgs)

    Private mItem As AutoPlayerItem
    Private mTheme As Themes.ITheme
    ''' <summary>
    ''' Where the last mouse press landed; OnMouseMove measures the drag distance from this point.
    ''' </summary>
    Private mDragStart As Point
    Private ReadOnly mMenu As New ContextMenuStrip
    Private ReadOnly mnuEditPlaylist As ToolStripItem
    Private ReadOnly mnuSelectInBrowser As ToolStripItem

    Public Property ViewContainer As UListView

    Public Sub New()
        DoubleBuffered = True
        AllowDrop = True
        ' The two type-specific menu entries are kept in fields so that the Item setter can show
        ' or hide them; Delete is always shown.
        mnuEditPlaylist = mMenu.Items.Add("Edit Playlist...", Nothing, AddressOf EditPlaylist)
        ' The lambda reads mItem when the entry is clicked, so it uses whatever item is current at
        ' that moment rather than at construction.
        mnuSelectInBrowser = mMenu.Items.Add("Select in Audio Browser", Nothing, Sub() RaiseEvent SelectInAudioBrowser(Me, New SelectCartEventArgs(mItem.MediaItemIds(0))))
        mMenu.Items.Add("Delete", Nothing, AddressOf DeleteMe)
        ContextMenuStrip = mMenu
    End Sub

    Public Property Item As AutoPlayerItem
        Get
            Return mItem
        End Get
        Set(value As AutoPlayerItem)
            mItem = value
            ' A playlist offers Edit Playlist, and a single media item offers Select in Audio
            ' Browser.
            mnuEditPlaylist.Visible = value.Type = AutoPlayerItem.ItemTypeEnum.MediaItemPlaylist
            mnuSelectInBrowser.Visible = value.Type = AutoPlayerItem.ItemTypeEnum.MediaItem
            Invalidate()
        End Set
    End Property

    Public Sub SetTheme(theme As Themes.ITheme)
        mTheme = theme
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        ' Until both an item and a theme are set, only the base background is painted.
        If mItem Is Nothing OrElse mTheme Is Nothing Then Return
        ' IsSelected chooses the back, border and text colours together, so they always come from
        ' the same set.
        Dim back As Color = If(mItem.IsSelected, mTheme.ListViewItemSelectedBackColour, mTheme.ListViewItemUnselectedBackColour)
        Dim border As Color = If(mItem.IsSelected, mTheme.ListViewItemSelectedBorderColour, mTheme.ListViewItemUnselectedBorderColour)
        Dim fore As Color = If(mItem.IsSelected, mTheme.ListViewItemSelectedForeColour, mTheme.ListViewItemUnselectedForeColour)
        With e.Graphics
            .Clear(back)
            Using pen As New Pen(border, 2)
                ' A 2-pixel pen drawn 1 pixel in from the edge keeps the whole border stroke
                ' inside the control.
                .DrawRectangle(pen, 1, 1, Width - 2, Height - 2)
            End Using
        End With
        ' Fixed items are marked in the time line, because only their start time is kept when
        ' items around them move.
        Dim startText As String = mItem.StartTime.ToString("HH:MM:SS") & If(mItem.StartTime.Type = AutoPlayerItemTime.ItemStartType.Fixed, " (Fixed)", "")
        TextRenderer.DrawText(e.Graphics, startText, ViewContainer.ItemTimeFont, New Point(6, 6), fore)
        Dim textFlags As TextFormatFlags = TextFormatFlags.WordBreak Or TextFormatFlags.EndEllipsis
        ' The title gets a 40-pixel band from y 24, and the artist fills from y 66 down to 2
        ' pixels above the bottom; long text wraps and ends in an ellipsis.
        TextRenderer.DrawText(e.Graphics, mItem.Title, ViewContainer.ItemTitleFont, New Rectangle(6, 24, Width - 12, 40), fore, textFlags)
        TextRenderer.DrawText(e.Graphics, mItem.Artist, ViewContainer.ItemTimeFont, New Rectangle(6, 66, Width - 12, Height - 68), fore, textFlags)
        ' HasTimeClash is set by the collection's CheckForCollisions; the mark is drawn 22 pixels
        ' in from the right edge.
        If mItem.HasTimeClash Then e.Graphics.DrawImage(ViewContainer.imgIcons.Images(0), Width - 22, 6)
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        mDragStart = e.Location
        ' Selection happens on the press itself; Refresh repaints at once instead of waiting for
        ' the next paint.
        mItem.IsSelected = True
        ViewContainer.ItemSelected(Me)
        Refresh()
    End Sub

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        ' A drag starts only after the left button moves further than the system drag size on
        ' either axis, so a plain click never begins a drag.
        If e.Button = MouseButtons.Left AndAlso (Math.Abs(e.X - mDragStart.X) > SystemInformation.DragSize.Width OrElse Math.Abs(e.Y - mDragStart.Y) > SystemInformation.DragSize.Height) Then
            ' The data is keyed by this type's full name, which is the key DraggedItem looks up.
            DoDragDrop(New DataObject(GetType(UItem).FullName, Me), DragDropEffects.Move)
        End If
    End Sub

    Private Function DraggedItem(data As IDataObject) As UItem
        ' Returns Nothing for data from any other drag source, such as the audio browser or text.
        Return TryCast(data.GetData(GetType(UItem).FullName), UItem)
    End Function

    Protected Overrides Sub OnDragOver(e As DragEventArgs)
        MyBase.OnDragOver(e)
        Dim source As UItem = DraggedItem(e.Data)
        If source IsNot Nothing Then
            ' Dropping an item onto itself is refused; any other item is accepted as a move.
            e.Effect = If(source Is Me, DragDropEffects.None, DragDropEffects.Move)
        ElseIf e.Data.GetDataPresent("GongSolutions.Wpf.DragDrop") OrElse (e.Data.GetDataPresent(DataFormats.Text) AndAlso CStr(e.Data.GetData(DataFormats.Text)).StartsWith("!PAD ", StringComparison.Ordinal)) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>The dropped item takes this item's start, start type and index.</summary>
    Protected Overrides Async Sub OnDragDrop(e As DragEventArgs)
        MyBase.OnDragDrop(e)
        ' The collection's Place then moves this item, and the items after it in the same hour,
        ' one index down.
        Dim drag As New UIDrag With {.DestinationTime = New AutoPlayerItemTime.ItemTimeDescriptor(TimeSpan.FromSeconds(mItem.StartTime.SecondInWeek), mItem.StartTime.Type, mItem.StartTime.IndexInHour)}
        Dim source As UItem = DraggedItem(e.Data)
        If source IsNot Nothing Then
            ' A drop of an item onto itself changes nothing.
            If source Is Me Then Return
            drag.SetScheduleItem(source.Item)
            drag.ItemType = source.Item.Type
            drag.Action = UIDrag.DragAction.Move
        ElseIf e.Data.GetDataPresent("GongSolutions.Wpf.DragDrop") Then
            Dim media = GetMediaItemFromGongDragDrop(e.Data)
            ' If no media item can be read from the browser's data, nothing is inserted.
            If media Is Nothing Then Return
            drag.MediaId = media.MediaId.ToString()
            drag.ItemType = AutoPlayerItem.ItemTypeEnum.MediaItem
            drag.Action = UIDrag.DragAction.Insert
        Else
            ' Only "!PAD " text gets past OnDragOver to this point; the playlist path is taken
            ' from its Path section.
            drag.PadFilename = GetStringSection2(CStr(e.Data.GetData(DataFormats.Text)), "Path", "=", False, " ", True)
            drag.ItemType = AutoPlayerItem.ItemTypeEnum.MediaItemPlaylist
            drag.Action = UIDrag.DragAction.Insert
        End If
        Await ViewContainer.InsertOrMoveItemAsync(drag)
    End Sub

    Private Sub DeleteMe(sender As Object, e As EventArgs)
        ' No is the default button, so pressing Enter does not delete the item.
        If MsgBox("Delete """ & mItem.Title & """?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
            ViewContainer.DeleteItem(Me)
        End If
    End Sub

    Private Sub EditPlaylist(sender As Object, e As EventArgs)
        Using pad As New frmPad
            ' Initialise runs before EditPad loads the playlist file; Using disposes the pad once
            ' the modal dialog closes.
            pad.Initialise()
            pad.EditPad(mItem.PadFilename)
            pad.ShowDialog(Me)
        End Using
    End Sub

End Class
