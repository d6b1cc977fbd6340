Imports System.IO
Imports System.Threading
Imports System.Windows.Forms.Integration
Imports GaldeLio.MyriadPlayoutCore5

''' <summary>
''' The main window: the dashboard, and the week schedule editor beside the audio browser. It joins
''' the engine, the schedule file and the views, and shuts the program down when it closes. The WPF
''' views (audio browser, dialogs) are created only in methods of their own.
''' </summary>
Public Class frmMain

    Private mBrowserHost As Control
    Private mClosing As Boolean
    Private mShutDown As Boolean

    Private Async Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The engine raises its property changes on this (the UI) thread.
        Dim engine As New AutoPlayerEngine With {.Dispatcher = SynchronizationContext.Current}
        AutoPlayerGlobal.AutoPlayerEngine = engine
        engine.InitialiseAudioDirectories()

        My.Application.AutoPlayerSettings = New AutoPlayerSettings With {.Filename = Path.Combine(MyriadDatabase.FileLocations.AutoPlayer, "Schedule", "Schedule.xml")}
        If Await My.Application.AutoPlayerSettings.ReadAsync() <> 0 Then
            MsgBox("The schedule could not be read:" & StrDup(2, Environment.NewLine) & My.Application.AutoPlayerSettings.mstrLastError, MsgBoxStyle.Exclamation, My.Application.Info.Title)
        End If

        With ctlDashboard
            .SetEngine(engine)
            .SetTheme(My.Application.Theme)
            .SetVolume(My.Application.Volume)
        End With
        ctlWeek.SetItems(ScheduleItems)
        ctlWeek.SetTheme(My.Application.Theme)
        ShowScheduleOnDashboard()
        engine.Start()

        If My.Application.MainSplash IsNot Nothing Then CloseSplash()
        Try
            ShowMediaBrowser()
        Catch ex As Exception
            ' Without WPF (as under Mono) the week editor works on without the audio browser.
            AppendException(DebugMode.Normal, ex)
        End Try
    End Sub

    Private Sub ShowScheduleOnDashboard()
        ctlDashboard.ShowClashPanel(ScheduleItems.Any(Function(i) i.HasTimeClash))
        ctlDashboard.ShowScheduleList()
    End Sub

    Private Sub CloseSplash()
        My.Application.MainSplash.Dialog.Close()
    End Sub

    Private Sub ShowMediaBrowser()
        Dim browser As New MediaBrowserView With {.MyriadDatabaseBasic = MyriadDatabase, .SharedSettings = MyriadSharedSettings}
        browser.ViewModel.NumberRows = 20
        Dim host As New ElementHost With {.Dock = DockStyle.Fill, .Child = browser}
        pnlBrowser.Controls.Add(host)
        mBrowserHost = host
    End Sub

    Private Sub ctlWeek_SelectInAudioBrowser(sender As Object, e As UItem.SelectCartEventArgs) Handles ctlWeek.SelectInAudioBrowser
        If mBrowserHost IsNot Nothing Then BrowseToId(e.MediaId)
    End Sub

    Private Sub BrowseToId(mediaId As Integer)
        DirectCast(DirectCast(mBrowserHost, ElementHost).Child, MediaBrowserView).ViewModel.BrowseToId(mediaId)
    End Sub

    Private Sub ctlDashboard_EditScheduleClick(sender As Object, e As EventArgs) Handles ctlDashboard.EditScheduleClick
        ctlDashboard.Visible = False
        pnlEditor.Visible = True
    End Sub

    Private Sub cmdDashboard_Click(sender As Object, e As EventArgs) Handles cmdDashboard.Click
        pnlEditor.Visible = False
        ctlDashboard.Visible = True
        ShowScheduleOnDashboard()
    End Sub

    ''' <summary>The volume is kept in the schedule file.</summary>
    Private Sub ctlDashboard_VolumeChanged(sender As Object, e As UDashboard.VolumeChangedEventArgs) Handles ctlDashboard.VolumeChanged
        ctlDashboard.SaveSettings()
    End Sub

    Private Sub frmMain_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Delete AndAlso pnlEditor.Visible Then
            ctlWeek.DeleteSelectedItem()
            ctlDashboard.SaveSettings()
        End If
    End Sub

    Private Sub mnuNewPlaylist_Click(sender As Object, e As EventArgs) Handles mnuNewPlaylist.Click
        Using pad As New frmPad
            pad.Initialise()
            pad.ShowDialog(Me)
        End Using
    End Sub

    Private Sub mnuSettings_Click(sender As Object, e As EventArgs) Handles mnuSettings.Click
        Call New AutoPlayerSettingsWindow(My.Settings.LastProfile, AutoPlayerSettingsWindow.DisplaySettingsFlags.Normal).ShowDialog()
    End Sub

    Private Sub mnuLicence_Click(sender As Object, e As EventArgs) Handles mnuLicence.Click
        Call New LicenseDetailsWindow(My.Application.LicenseManager, My.Application.LicensedAppDetails).ShowDialog()
    End Sub

    Private Sub mnuAbout_Click(sender As Object, e As EventArgs) Handles mnuAbout.Click
        AboutWindow.DisplayCommand.Execute(Nothing)
    End Sub

    ''' <summary>
    ''' Runs the shutdown sequence (player, engine, database, settings) before the window closes,
    ''' while the window can still wait for it.
    ''' </summary>
    Private Async Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If mShutDown Then Return
        e.Cancel = True
        If mClosing Then Return
        mClosing = True
        AutoPlayerGlobal.AutoPlayerEngine?.Dispose()
        Await My.Application.ShutdownAsync()
        mShutDown = True
        Close()
    End Sub

End Class
