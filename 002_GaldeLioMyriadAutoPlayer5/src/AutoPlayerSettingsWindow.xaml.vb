' A settings dialog for one named profile: the constructor loads playout settings and shared
' settings for that profile, fills in defaults for a blank data location or SQL server, and then
' hands itself to the XAML's DataProvider so the tabs bind to what was loaded. Both settings
' objects are exposed as bindable properties, along with commands that open the profile editor and
' the startup-database picker. OK runs a chain of checks, and each failed or declined check exits
' with the dialog still open. Only when every check passes are the multi-profile flag, the playout
' settings, the shared settings and the provider's startup settings saved, in that order, before
' DialogResult closes the window.
Imports GaldeLio.Common5
Imports GaldeLio.MyriadMediaEngineCore5
Imports GaldeLio.MyriadDatabaseCore5
Imports GaldeLio.MyriadPlayoutCore5
Imports Prism.Commands
Imports System.ComponentModel
Imports System.IO
Imports System.Windows

Partial Class AutoPlayerSettingsWindow
    Implements INotifyPropertyChanged

    '=====================================================================-
    ' Methods and Properties to make data-binding work

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Property names are passed as literal strings, so renaming a property means updating its
    ''' string too, or bindings stop refreshing.
    ''' </summary>
    Protected Friend Sub NotifyPropertyChanged(propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub

    Public Property PlayoutSettings As PlayoutSettingsCore
        Get
            Return _PlayoutSettings
        End Get
        Set(value As PlayoutSettingsCore)
            ' A change is raised only when Equals reports a different object, or while the field
            ' is still Nothing, so the first assignment always notifies.
            If _PlayoutSettings Is Nothing OrElse Not _PlayoutSettings.Equals(value) Then
                _PlayoutSettings = value
                NotifyPropertyChanged("PlayoutSettings")
            End If
        End Set
    End Property
    Private _PlayoutSettings As PlayoutSettingsCore

    ''' <summary>
    ''' The setter is private, so only this class can replace the shared settings object; outside
    ''' code can only edit its members.
    ''' </summary>
    Public Property SharedSettings As SharedSettings
        Get
            Return _SharedSettings
        End Get
        Private Set(value As SharedSettings)
            If _SharedSettings Is Nothing OrElse Not _SharedSettings.Equals(value) Then
                _SharedSettings = value
                NotifyPropertyChanged("SharedSettings")
            End If
        End Set
    End Property
    Private _SharedSettings As SharedSettings

    Public ReadOnly Property ProfileList As List(Of ProfileDescription)
        Get
            If _ProfileList Is Nothing Then
                ' The profiles from both shared and local-computer locations are read on first
                ' access and then cached; nothing in this class clears the cache afterwards.
                _ProfileList = Profiles.ReadAllProfiles(ProfileDescription.LocationTypeFlags.Shared Or ProfileDescription.LocationTypeFlags.LocalComputer)
            End If
            Return _ProfileList
        End Get
    End Property
    Private _ProfileList As List(Of ProfileDescription)

    Public ReadOnly Property EditProfilesCommand As DelegateCommand
        Get
            Return _EditProfilesCommand
        End Get
    End Property
    Private _EditProfilesCommand As New DelegateCommand(AddressOf EditProfiles)
    Private Sub EditProfiles()
        Dim param As New SelectProfileParams With
            {
                .AllowEditing = True,
                .ShowOkCancelButtons = False,
                .SelectedProfileName = ""
            }
        ' Opens the profile editor over this window for both location types, with editing allowed,
        ' no OK/Cancel buttons and no profile preselected.
        SelectProfileWindow.Show(Me, ProfileDescription.LocationTypeFlags.Shared Or ProfileDescription.LocationTypeFlags.LocalComputer, "Edit Profiles", param)
    End Sub


    <Flags>
    Public Enum DisplaySettingsFlags

        Normal = 0

    End Enum

    ''' <summary>
    ''' The watcher is built around this window and is told below whether the user left with OK or
    ''' with Cancel.
    ''' </summary>
    Private ReadOnly _WindowWatcher As New GaldeLio.Common5.Metrics.WindowWatcher(Me)

    ' The tabs' DataContext (the XAML's DataProvider resource), joined to this window's settings.
    Private _DataProvider As AutoPlayerSettingsDataProvider

    '=====================================================================-
    ' Constructor
    Public Sub New(profileName As String, ByRef flags As DisplaySettingsFlags)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        'Autoplayer specific

        'Load the PlayoutSettings
        Dim loadedPlayoutSettings As New PlayoutSettingsCore(LocationInfo.SoftwareTypeEnum.AutoPlayer)
        loadedPlayoutSettings.LoadProfile(profileName, True)

        ' Assigning through the property rather than the field raises PropertyChanged, so bindings
        ' see the loaded object.
        Me.PlayoutSettings = loadedPlayoutSettings

        'Load shared settings
        Dim loadedSharedSettings As New SharedSettings
        ' Only critical errors are reported while loading; the full validation happens later in
        ' the OK handler with AllErrors.
        loadedSharedSettings.LoadProfile(profileName, True, SharedSettings.LoadProfileReportingLevelFlags.CriticalErrors)
        Me.SharedSettings = loadedSharedSettings
        With Me.SharedSettings
            With .FileLocations
                ' A blank or whitespace-only data location is replaced by the result of
                ' FindDataLocation(False), so the dialog never opens with an empty data path
                ' field.
                If String.IsNullOrWhiteSpace(.Data) Then
                    .Data = MediaEngCoreShared.FindDataLocation(False)
                End If
                With .SqlConnectionSettings
                    ' In VB, a Nothing string compares equal to "", so an unset server name also
                    ' takes this branch. The connection string is rebuilt after switching to
                    ' Simple mode with the local SQL Express instance so that it matches the new
                    ' server.
                    If .ServerNameInstance = "" Then
                        .SettingsMode = SqlConnectionSettings.SettingsModeEnum.Simple
                        .ServerNameInstance = "localhost\SQLExpress"
                        .UpdateConnectionString()
                    End If
                End With
            End With

        End With

        ' The checkbox only mirrors the global flag here; the flag is written back only when OK
        ' passes every check.
        MultiProfilesEnabledCheckbox.IsChecked = Profiles.IsMultiProfilesEnabled

        ' The tabs bind to the DataProvider, which now shows the settings loaded above.
        _DataProvider = DirectCast(DirectCast(Content, FrameworkElement).FindResource("DataProvider"), AutoPlayerSettingsDataProvider)
        ' DirectCast throws if the resource is missing or of another type, so the XAML resource
        ' key and type must stay in step with this line.
        _DataProvider.SettingsWindow = Me
    End Sub

    ''' <summary>
    ''' Validates in a fixed order: startup database, legacy data and media locations, SQL
    ''' connection, data folder, then full settings validation. Any Exit Sub leaves the dialog open
    ''' with nothing saved.
    ''' </summary>
    Private Sub OkButton_Click(sender As Object, e As RoutedEventArgs) Handles OkButton.Click

        'Autoplayer specific checks
        With Me._PlayoutSettings

            ' Example: auto-open switched on with InitialDatabase "" stops here. Because the
            ' operator is And rather than AndAlso, both sides are always evaluated.
            If .Startup.AutoOpenDatabase And .Startup.InitialDatabase = "" Then
                MessageBox.Show("You need to select which database to automatically open when Myriad starts",
                                My.Application.Info.Title, MessageBoxButton.OK, MessageBoxImage.Warning)
                Exit Sub
            End If
        End With

        'Generic checks
        With Me._SharedSettings
            ' A Nothing result skips all three legacy checks below. Item1 is compared against the
            ' data location and Item2 against the media locations, in both cases ignoring case.
            Dim oldValues As Tuple(Of String, String) = .GetLegacyMyriadDataLocation(.ProfileName)
            ' AndAlso ensures the warning is shown only on a match. The default button is No, and
            ' choosing No leaves the dialog open.
            If oldValues IsNot Nothing AndAlso _
                String.Equals(oldValues.Item1, .FileLocations.Data, StringComparison.InvariantCultureIgnoreCase) AndAlso _
                MessageBox.Show(
                "WARNING! This data location was used by an older version of Myriad Playout." & vbNewLine & vbNewLine &
                "GaldeLio STRONGLY recommend that you use a new location for Myriad v5 as many of the files and settings can cause conflicts with Myriad v4 data" & vbNewLine & vbNewLine &
                "Are you sure you want to continue?", My.Application.Info.Title, MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) = MessageBoxResult.No Then
                Exit Sub
            End If

            If oldValues IsNot Nothing AndAlso _
                String.Equals(oldValues.Item2, .FileLocations.Media, StringComparison.InvariantCultureIgnoreCase) AndAlso _
                MessageBox.Show(
                "WARNING! This media location was used by an older version of Myriad Playout for its AudioWall." & vbNewLine & vbNewLine &
                "GaldeLio STRONGLY recommend that you use a new location for Myriad v5 as many of the files and settings can cause conflicts with Myriad v4 data" & vbNewLine & vbNewLine &
                "Are you sure you want to continue?", My.Application.Info.Title, MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) = MessageBoxResult.No Then
                Exit Sub
            End If

            ' The Count check has to come first because First throws on an empty list; only the
            ' first additional location is compared.
            If .FileLocations.AdditionalMediaLocations.Count > 0 AndAlso oldValues IsNot Nothing AndAlso _
                String.Equals(oldValues.Item2, .FileLocations.AdditionalMediaLocations.First.Path, StringComparison.InvariantCultureIgnoreCase) AndAlso _
                MessageBox.Show(
                "WARNING! This media location was used by an older version of Myriad Playout for its AudioWall." & vbNewLine & vbNewLine &
                "GaldeLio STRONGLY recommend that you use a new location for Myriad v5 as many of the files and settings can cause conflicts with Myriad v4 data" & vbNewLine & vbNewLine &
                "Are you sure you want to continue?", My.Application.Info.Title, MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) = MessageBoxResult.No Then
                Exit Sub
            End If
            With .FileLocations
                ' The connection is tested before any directory work, so a data folder is never
                ' created while the server is unreachable.
                If Not .SqlConnectionSettings.TestServerConnection(10, False) Then
                    MessageBox.Show(String.Format("Myriad could not connect to your SQL Server ('{0}')", .SqlConnectionSettings.Description), My.Application.Info.Title, MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    Exit Sub
                End If
                Dim checkResult As CheckDirectoryResultsEnum
                ' Only the empty, invalid-path and missing results stop or prompt here; any other
                ' result falls through to validation.
                checkResult = CheckDirectoryIsValid(.Data, True, True)
                Select Case checkResult
                    Case CheckDirectoryResultsEnum.IsEmpty
                        MessageBox.Show("You must specify a location for your data files", My.Application.Info.Title, MessageBoxButton.OK, MessageBoxImage.Warning)
                        Exit Sub
                    Case CheckDirectoryResultsEnum.InvalidPath
                        MessageBox.Show("You must start your data location with either a network path (e.g. '\\MyServer\MyShare') or a drive letter (e.g. 'd:\Myriad')", My.Application.Info.Title, MessageBoxButton.OK, MessageBoxImage.Warning)
                        Exit Sub

                    Case CheckDirectoryResultsEnum.ValidButMissing
                        ' The folder is created only if the user answers Yes. A creation failure
                        ' is reported through ReportError and keeps the dialog open.
                        If MessageBox.Show(
                            String.Format("The data file location '{0}' does not exist, do you want it to be created for you?", .Data),
                            My.Application.Info.Title, MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) _
                            = MessageBoxResult.No Then Exit Sub
                        Try
                            Directory.CreateDirectory(.Data)
                        Catch ex As Exception
                            ReportError(String.Format("creating the data file location '{0}'", .Data), ex, False)
                            Exit Sub
                        End Try
                End Select
            End With

            ' Failed or Cancelled stops the save; every other result carries on to saving.
            Dim result As SharedSettings.LoadSettingsResultEnum = .ValidateSettings(SharedSettings.LoadProfileReportingLevelFlags.AllErrors)
            Select Case result
                Case SharedSettings.LoadSettingsResultEnum.Failed, SharedSettings.LoadSettingsResultEnum.Cancelled
                    Exit Sub
            End Select

            'User said they are ok with the settings, save them
            Profiles.IsMultiProfilesEnabled = MultiProfilesEnabledCheckbox.IsChecked
            ' By this point the multi-profile flag is already written. A failed playout save skips
            ' the shared-settings save and everything after it.
            If Not _PlayoutSettings.SaveProfile() Then Exit Sub
            If Not Me._SharedSettings.SaveProfile() Then Exit Sub
            ' Saves the startup settings held by the DataProvider, which is the object the tabs
            ' edit.
            _DataProvider.Startup.Save()

            ' The watcher is notified before DialogResult is set, because setting DialogResult
            ' closes the dialog.
            _WindowWatcher.UserClickedOk()

            'User clicked ok - save settings
            DialogResult = True

        End With
    End Sub

    ''' <summary>
    ''' Notifies the watcher and closes the window. Nothing loaded into this window is saved.
    ''' </summary>
    Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs) Handles CancelButton.Click
        _WindowWatcher.UserClickedCancel()
        ' Setting DialogResult to False closes the dialog and returns False to the caller.
        DialogResult = False
    End Sub

    Public ReadOnly Property SelectDatabaseCommand As DelegateCommand
        Get
            Return _SelectDatabaseCommand
        End Get
    End Property
    Private _SelectDatabaseCommand As New DelegateCommand(AddressOf SelectDatabase)

    ''' <summary>
    ''' The picker opens on the current initial database and uses the shared settings' current
    ''' connection string, so an unsaved server change in this dialog is already in effect.
    ''' </summary>
    Private Sub SelectDatabase()
        Dim param As New SelectDatabaseParams With
            {
                .SelectedDatabase = _PlayoutSettings.Startup.InitialDatabase,
                .AllowEditing = True
            }

        Dim selectedDB As String = SelectDatabaseWindow.Show(Me, _SharedSettings.FileLocations.SqlConnectionSettings.ConnectionString,
                                                             DatabaseDescription.DatabaseTypeEnum.LocalComputer Or DatabaseDescription.DatabaseTypeEnum.Shared,
                                                             "Select database", param)
        ' An empty result leaves the existing initial database unchanged.
        If selectedDB <> "" Then
            With Me._PlayoutSettings
                .Startup.InitialDatabase = selectedDB
            End With
        End If
    End Sub

End Class
