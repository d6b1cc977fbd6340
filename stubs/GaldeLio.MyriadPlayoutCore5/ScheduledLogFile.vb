' Stand-in for the maker's playlist (log) files: each non-blank line starts with a media id, before
' the first comma; the items are read through the database. PadView edits the same format.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.IO
Imports System.Windows.Controls
Imports GaldeLio.Directory5
Imports GaldeLio.MyriadDatabaseCore5
Imports GaldeLio.MyriadMediaEngineCore5
Imports Prism.Commands

Public Class ScheduledLogFile

    Public Enum LoadPeriodEnum
        Hour
    End Enum

    Private ReadOnly mDatabase As MyriadDatabase

    Public ReadOnly Property MediaItems As New List(Of MediaItem)

    Public Sub New(database As MyriadDatabase, stationId As Integer, readOnlyFile As Boolean)
        mDatabase = database
    End Sub

    ''' <summary>Ids the database does not hold are left out.</summary>
    Public Function LoadFileAsync(fileName As String, startTime As Date, wholeFile As Boolean, period As LoadPeriodEnum, gain As Single) As Task(Of Boolean)
        Return Task.Run(Function()
                            MediaItems.Clear()
                            For Each line As String In File.ReadAllLines(fileName).Where(Function(l) l.Trim().Length > 0)
                                Dim item As MediaItem = mDatabase.Media.ReadItem(CInt(Val(line.Split(","c)(0))), True)
                                If item IsNot Nothing Then MediaItems.Add(item)
                            Next
                            Return MediaItems.Count > 0
                        End Function)
    End Function

End Class

''' <summary>The items of one playlist, raising MediaListChangedEvent on each change.</summary>
Public Class MediaListPlayer

    Public Event MediaListChangedEvent(mediaListPlayer As MediaListPlayer, e As NotifyCollectionChangedEventArgs)

    Public ReadOnly Property Items As New ObservableCollection(Of MediaItem)

    Public Sub New()
        AddHandler Items.CollectionChanged, Sub(sender, e) RaiseEvent MediaListChangedEvent(Me, e)
    End Sub

End Class

Public Class MediaListViewModel
    Public ReadOnly Property Items As ObservableCollection(Of MediaItem)

    Friend Sub New(player As MediaListPlayer)
        Items = player.Items
    End Sub
End Class

''' <summary>Stand-in playlist editor view: lists the playlist's items, opens and saves its file.</summary>
Public Class PadView
    Inherits UserControl

    Public Class ListFileEventArgs
        Inherits EventArgs
        Public Property FileName As String
    End Class

    Public Class PadListChangedEventArgs
        Inherits EventArgs
    End Class

    Public Event ListSaved(sender As PadView, e As ListFileEventArgs)
    Public Event ListLoaded(sender As PadView, e As ListFileEventArgs)
    Public Event ListCleared(sender As PadView, e As EventArgs)
    Public Event ListChanged(sender As PadView, e As PadListChangedEventArgs)

    Public ReadOnly Property MediaListPlayer As MediaListPlayer
    Public ReadOnly Property MediaListViewModel As MediaListViewModel
    Public Property MyriadDatabase As MyriadDatabase
    Public Property SharedSettings As SharedSettings
    Public Property ShowPlayControls As Boolean
    Public Property ShowSendToLog As Boolean
    Public Property CurrentUser As MyriadUser
    Public ReadOnly Property NewListCommand As DelegateCommand
    Public ReadOnly Property OpenListCommand As DelegateCommand
    Public ReadOnly Property SaveListCommand As DelegateCommand

    Private mFileName As String = ""

    Public Sub New(player As MediaListPlayer)
        MediaListPlayer = player
        MediaListViewModel = New MediaListViewModel(player)
        NewListCommand = New DelegateCommand(AddressOf NewList)
        OpenListCommand = New DelegateCommand(AddressOf OpenList)
        SaveListCommand = New DelegateCommand(AddressOf SaveList)
        Content = New ListBox With {.ItemsSource = player.Items, .DisplayMemberPath = "ItemTitle"}
        AddHandler player.MediaListChangedEvent, Sub(sender, e) RaiseEvent ListChanged(Me, New PadListChangedEventArgs)
    End Sub

    ''' <summary>Done before it returns, as frmPad waits for it on the UI thread.</summary>
    Public Function LoadListFileAsync(fileName As String) As Task
        Dim listFile As New ScheduledLogFile(MyriadDatabase, 0, True)
        listFile.LoadFileAsync(fileName, Now, True, ScheduledLogFile.LoadPeriodEnum.Hour, -1.0F).Wait()
        MediaListPlayer.Items.Clear()
        listFile.MediaItems.ForEach(AddressOf MediaListPlayer.Items.Add)
        mFileName = fileName
        RaiseEvent ListLoaded(Me, New ListFileEventArgs With {.FileName = fileName})
        Return Task.CompletedTask
    End Function

    ''' <summary>Writes one "id,title" line an item; False when the file cannot be written.</summary>
    Public Function SaveListToFile(fileName As String, silent As Boolean) As Boolean
        Try
            File.WriteAllLines(fileName, MediaListPlayer.Items.Select(Function(m) m.MediaId & "," & m.ItemTitle))
        Catch ex As IOException
            Return False
        End Try
        mFileName = fileName
        RaiseEvent ListSaved(Me, New ListFileEventArgs With {.FileName = fileName})
        Return True
    End Function

    Private Sub NewList()
        MediaListPlayer.Items.Clear()
        mFileName = ""
        RaiseEvent ListCleared(Me, EventArgs.Empty)
    End Sub

    Private Sub OpenList()
        Dim dialog As New Microsoft.Win32.OpenFileDialog With {.Filter = "Playlist Files (*.cls)|*.cls|All Files (*.*)|*.*"}
        If dialog.ShowDialog() = True Then LoadListFileAsync(dialog.FileName)
    End Sub

    Private Sub SaveList()
        Dim dialog As New Microsoft.Win32.SaveFileDialog With {.Filter = "Playlist Files (*.cls)|*.cls|All Files (*.*)|*.*", .FileName = mFileName}
        If dialog.ShowDialog() = True Then SaveListToFile(dialog.FileName, False)
    End Sub

End Class

Public Class MediaBrowserViewModel
    Private mSelectedMediaId As Integer

    Public Property NumberRows As Integer

    Public Sub BrowseToId(mediaId As Integer)
        mSelectedMediaId = mediaId
    End Sub
End Class

''' <summary>Plain stand-in for the maker's media browser: it only keeps what it is given.</summary>
Public Class MediaBrowserView
    Inherits UserControl

    Public Property MyriadDatabaseBasic As MyriadDatabase
    Public Property SharedSettings As SharedSettings
    Public ReadOnly Property ViewModel As New MediaBrowserViewModel
End Class
