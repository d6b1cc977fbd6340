' A playlist editing window that hosts a media browser beside a pad view, loads a playlist file
' into the pad, and shows unsaved edits in the window title. Initialise must run before EditPad or
' any key or close handling, because it creates the pad and wires up its player's change event.
' Load, save, clear and change events from the pad and its player set or reset a shared edited
' flag, while mbLoading suppresses that flag during EditPad's load. On closing, an edited playlist
' prompts to save, and the close is cancelled if the user cancels, picks no file or the save
' fails.
Imports GaldeLio.MyriadDatabaseCore5
Imports GaldeLio.MyriadMediaEngineCore5
Imports GaldeLio.MyriadPlayoutCore5
Imports GaldeLio.Directory5
Imports System.IO

Public Class frmPad
    ''' <summary>
    ''' Set true by list changes and clears, reset by saves and loads; it drives both the title
    ''' asterisk and the save prompt on closing.
    ''' </summary>
    Private mbEdited As Boolean
    ''' <summary>
    ''' True only while EditPad loads a file, so change events raised by the load itself do not mark
    ''' the playlist edited.
    ''' </summary>
    Private mbLoading As Boolean
    ''' <summary>
    ''' Shown in the title; it stays "Untitled" until a file is loaded and becomes empty after a
    ''' clear, giving "Playlist - []".
    ''' </summary>
    Private mFilename As String = "Untitled"
    Private WithEvents mPad As PadView
    ''' <summary>
    ''' Holds the pad's own MediaListPlayer so its MediaListChangedEvent can be handled through
    ''' WithEvents.
    ''' </summary>
    Private WithEvents mPadPlayer As MediaListPlayer

    Public Sub New()
        InitializeComponent()

    End Sub

    Public Sub Initialise()
        ___BRDebug.EnterMethod()

        ' Set up the media browser
        Dim mediaBrowser As New MediaBrowserView
        mediaBrowser.MyriadDatabaseBasic = MyriadDatabase
        mediaBrowser.SharedSettings = MyriadSharedSettings
        With mediaBrowser
            .ViewModel.NumberRows = 12
            .ViewModel.BrowseToId(1)
        End With
        ctlMediaBrowserHost.Child = mediaBrowser

        ' Set up the Pad
        mPad = New PadView(New MediaListPlayer)
        With mPad
            .MyriadDatabase = MyriadDatabase
            .SharedSettings = MyriadSharedSettings
            .ShowPlayControls = False
            .ShowSendToLog = False

            ' stops 'record/silent' setting for each item
            Dim NewUser As New MyriadUser
            NewUser.Preferences = New Preferences
            NewUser.PermissionsCollection = New PermissionsList
            NewUser.MyriadPermissions.SyncMyriadPermissionsFromPermissions(NewUser.PermissionsCollection)
            .CurrentUser = NewUser
            ' End of can't record/silent block

            ' Editing signifiers
            mPadPlayer = .MediaListPlayer

        End With

        ' Add the pad to the window
        ctlPadHost.Child = mPad

        SetFormText()

        ___BRDebug.ExitMethod()

    End Sub

    ''' <summary>
    ''' Blocks the calling thread with Task.WaitAll until the asynchronous load finishes, so the
    ''' title is only updated afterwards. For a missing file the pad keeps its current contents, and
    ''' the OK/Cancel answer is ignored.
    ''' </summary>
    Public Sub EditPad(ByRef sPadFile As String)

        'Ensure pad file exists
        If CheckFileExists(sPadFile) Then
            'Set to loading
            mbLoading = True
            'Load pad file
            Task.WaitAll(mPad.LoadListFileAsync(sPadFile))
            'Set file name
            mFilename = Path.GetFileNameWithoutExtension(sPadFile)
            'Set title
            SetFormText()
            'Set loading complete
            mbLoading = False
        Else
            MsgBox($"The Playlist file '{sPadFile}' could not be found.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkCancel, My.Application.Info.Title)
        End If

    End Sub

    Private Sub SetFormText()
        ' For example, with mFilename "Morning" and unsaved edits, the title reads "Playlist -
        ' [Morning] *".
        Me.Text = $"Playlist - [{mFilename}]{If(mbEdited, " *", "")}"
    End Sub

    Private Sub frmPad_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' is the pad modified, are we closing quietly?
        If mbEdited Then
            Select Case MsgBox("This playlist has been edited, do you want to save the changes?", MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel, My.Application.Info.Title)
                Case MsgBoxResult.Yes
                    ' get list name
                    Using sf As New SaveFileDialog
                        sf.InitialDirectory = MyriadDatabase.FileLocations.AutoPlayer
                        sf.Filter = "Playlist Files (*.cls)|*.cls|All Files (*.*)|*.*"
                        If sf.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                            ' save to file
                            If mPad.SaveListToFile(sf.FileName, False) = False Then
                                ' cancel closing if the save failed
                                e.Cancel = True
                            End If
                        Else
                            ' cancel closing if no file was chosen, so the edits are kept
                            e.Cancel = True
                        End If
                    End Using
                Case MsgBoxResult.No
                    ' quietly close
                Case MsgBoxResult.Cancel
                    ' cancel closing
                    e.Cancel = True
            End Select
        End If

    End Sub

    Private Sub frmPad_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        Select Case e.KeyCode
            Case Keys.Escape
                ' Close raises FormClosing, so Escape goes through the same save prompt as any
                ' other close.
                Close()
        End Select

    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        ' When the form is shown modally, setting DialogResult closes it, which also runs the
        ' FormClosing save prompt.
        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Sub mPadPlayer_MediaListChangedEvent(mediaListPlayer As MediaListPlayer, e As Specialized.NotifyCollectionChangedEventArgs) Handles mPadPlayer.MediaListChangedEvent
        If mbLoading = False Then
            mbEdited = True
            SetFormText()
        End If

    End Sub

    Private Sub frmPad_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.N
                ' New is only offered when the list has items, so an empty list is not reset
                ' again.
                If mPad.NewListCommand.CanExecute AndAlso mPad.MediaListViewModel.Items.Count <> 0 Then
                    mPad.NewListCommand.Execute()
                End If
            Case Keys.O
                If mPad.OpenListCommand.CanExecute Then
                    mPad.OpenListCommand.Execute()
                End If
            Case Keys.S
                If mPad.SaveListCommand.CanExecute Then
                    mPad.SaveListCommand.Execute()
                End If
        End Select

    End Sub

    Private Sub mPad_ListSaved(sender As PadView, e As PadView.ListFileEventArgs) Handles mPad.ListSaved
        ' A save makes the file and the pad match, so the asterisk is removed.
        mbEdited = False
        SetFormText()

    End Sub

    Private Sub mPad_ListLoaded(sender As PadView, e As PadView.ListFileEventArgs) Handles mPad.ListLoaded
        mbEdited = False
        SetFormText()

    End Sub

    Private Sub mPad_ListCleared(sender As PadView, e As EventArgs) Handles mPad.ListCleared
        ' Clearing counts as an edit and drops the file name, so closing afterwards will still
        ' prompt to save the emptied list.
        mbEdited = True
        mFilename = ""
        SetFormText()
    End Sub

    Private Sub mPad_ListChanged(sender As PadView, e As PadView.PadListChangedEventArgs) Handles mPad.ListChanged
        mbEdited = True
        SetFormText()
    End Sub

End Class
