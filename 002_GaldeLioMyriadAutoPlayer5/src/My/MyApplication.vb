Imports GaldeLio.Common5
Imports GaldeLio.Common5.modDebug.BRDebug
Imports GaldeLio.MyriadDatabaseCore5
Imports GaldeLio.MyriadMediaEngineCore5
Imports GaldeLio.MyriadPlayoutCore5
Imports GaldeLio.MyriadPlayoutCore5.Common
Imports GaldeLio.Licensing5
Imports GaldeLio.Licensing5.WPF
Imports GaldeLio.SharedCoreCommon
Imports System.Text
Imports System.Threading
Imports System.Windows.Threading
Imports GaldeLio.MyriadAutoPlayer5.Themes
Imports System.Windows

Namespace My

Partial Friend Class MyApplication

    Private mTheme As ITheme
    Private mSettings As AutoPlayerSettings

    ''' <summary>
    ''' Metrics are initialised during startup only after the licence check has passed.
    ''' </summary>
    Public AppMetrics As Metrics = New Metrics

    Public MainSplash As GaldeLio.Common5.SplashScreen
    Private mWindowsApplication As Object

    Dim mVolume As Integer = 100

    Const MYRIADAUTOPLAYER_APPCENTER_APPID As String = "APPCENTER_APP_ID_PLACEHOLDER"
    Const MYRIADAUTOPLAYER_APPINSIGHTS_APPID As String = "APPINSIGHTS_APP_ID_PLACEHOLDER"

    Private _SyncContext As SynchronizationContext

    '=========================================================

    Friend ReadOnly LICENSE_PRODUCTID As Integer = 10155
    Public LicensedAppDetails As LicensedAppDetails
    Const LICENSE_PARAMETERS As String = "<AuthenticatedLicenseParameters>  <EncryptedLicenseParameters>    <ProductName>Myriad AutoPlayer v5</ProductName>    <RSAKeyValue>      <Modulus>RSA_MODULUS_PLACEHOLDER</Modulus>      <Exponent>AQAB</Exponent>    </RSAKeyValue>    <DesignSignature>DESIGN_SIGNATURE_PLACEHOLDER</DesignSignature>    <RuntimeSignature>RUNTIME_SIGNATURE_PLACEHOLDER</RuntimeSignature>    <KeyStrength>7</KeyStrength>    <TextEncoding>Base32</TextEncoding>  </EncryptedLicenseParameters>  <BlockTerminalServices>False</BlockTerminalServices>  <DisableExpiredLicenses>True</DisableExpiredLicenses>  <AuthenticationServerURL>https://portal.licensing.example/Licensingv5/AuthenticationService.asmx</AuthenticationServerURL>  <ServerRSAKeyValue>    <Modulus>SERVER_RSA_MODULUS_PLACEHOLDER</Modulus>    <Exponent>AQAB</Exponent>  </ServerRSAKeyValue></AuthenticatedLicenseParameters>"
    Const LIDETAILS As String = "LICENSE_DETAILS_PLACEHOLDER"

    Private WithEvents _LicenseManager As LicenseManager
    Public Sub LicenseReleased()
    End Sub

    Public Sub LicenseExpired()
    End Sub

    Private Sub _LicenseManager_BackgroundReauthenticationFailed(licenseProvider As AuthenticatedLicenseProvider, e As BackgroundReauthenticationFailedEventArgs) _
        Handles _LicenseManager.BackgroundReauthenticationFailed

        ' We've just had a background 're-authentication' that has failed!
        ' This could be due to the License Expiring, but in this case with the Fixed Licenses we're using - that is less likely
        ' Most likely reason would be that someone has reset the 'SystemHash' and the Licensing System does not trust this
        ' SystemHash value. In these circumstances the User has to contact Licensing to get the SystemHash 'Trusted' again

        ' Note: A .Net Exceptions has already been logged at this point

        If _SyncContext IsNot Nothing Then

            ' Send blocks the licensing thread until the user has answered. The dialog therefore
            ' runs on the UI thread captured at startup, and nothing is shown if that context was
            ' never captured.
            _SyncContext.Send(
                Sub()
                    Dim MsgBoxMsg As New StringBuilder("Your license is no longer valid, please contact your System Administrator or the GaldeLio Licensing team with this information")
                    MsgBoxMsg.AppendLine()
                    MsgBoxMsg.AppendLine()
                    MsgBoxMsg.AppendLine("'" & e.Exception.Message & "'")
                    MsgBoxMsg.AppendLine()
                    MsgBoxMsg.AppendLine()
                    MsgBoxMsg.AppendLine("Would you like to update your License details?")

                    Dim msgBoxResult = MessageBox.Show(MsgBoxMsg.ToString(), My.Application.Info.Title, MessageBoxButton.YesNo, MessageBoxImage.Question)

                    If msgBoxResult = MessageBoxResult.No Then
                        ' Closing the WinForms message loop ends the application, because
                        ' ShutDownStyle is AfterMainFormCloses.
                        System.Windows.Forms.Application.Exit()
                    Else
                        ' Exits when the licensing window returns no result, unless an evaluation
                        ' licence is in place. In that case the application keeps running.
                        If Me._LicenseManager.ShowLicensingWindow().HasValue = False AndAlso My.Application._LicenseManager.IsEvaluationLicense = False Then
                            System.Windows.Forms.Application.Exit()
                            Exit Sub
                        End If
                    End If
                End Sub, Nothing)
        End If

    End Sub

    Private Sub _LicenseManager_EvaluationLicenseRunExpired(sender As LicenseManager, e As LicenseManager.EvaluationLicenseRunExpiredParams) _
        Handles _LicenseManager.EvaluationLicenseRunExpired

        If (_SyncContext IsNot Nothing) Then
            ' Blocks until the user clicks OK, so the exit below only happens after the message
            ' has been read.
            _SyncContext.Send(
                Sub()
                    Const Msg As String = "Your Evaluation time has expired and {0} will now close."
                    Dim Sb As StringBuilder = New StringBuilder(String.Format(Msg, My.Application.Info.ProductName))
                    MessageBox.Show(Sb.ToString, My.Application.Info.Title, MessageBoxButton.OK, MessageBoxImage.Information)

                    System.Windows.Forms.Application.Exit()
                End Sub,
                Nothing)
        End If

    End Sub


    Private Sub _LicenseManager_LicenseExpiryPeriodicUpdate(sender As Object, e As LicenseManager.LicenseExpiryPeriodicUpdateEventArgs) _
        Handles _LicenseManager.LicenseExpiryPeriodicUpdate

        If (e Is Nothing) Then Exit Sub

        Const FirstPartMsg As String = "Warning! Your current License will expire"
        Const FinalPartMsg As String = "Myriad has not been able to automatically renew it!"
        Dim MsgBoxMsg As String = Nothing
        Dim MsgBoxImageType As MessageBoxImage = MessageBoxImage.Exclamation

        ' Rounds down to whole days. For example, a TimeLeft of 7.9 days gives 7, which shows the
        ' "within the next 7 days" warning, and 1.99 days gives 1, which shows the imminent
        ' warning.
        Dim daysLeft As Integer = CInt(Math.Floor(e.TimeLeft.TotalDays))
        Select Case daysLeft
            ' Cases are tested top-down and the first match wins, so "Case < 8" only sees 2 to 7
            ' days and "Case < 15" only 8 to 14. A negative TimeLeft also lands in the first case.
            ' At 15 days or more no case matches and MsgBoxMsg stays Nothing.
            Case < 2
                MsgBoxMsg = FirstPartMsg & " imminently and " & FinalPartMsg & vbLf & vbLf &
                            "You should contact your System Administrator or GaldeLio as soon as possible"
            Case < 8
                MsgBoxMsg = String.Format(FirstPartMsg & " within the next {0} days and Myriad has not been able to automatically renew it", daysLeft) & vbLf & vbLf &
                            "You should contact your System Administrator or GaldeLio as soon as possible"
            Case < 15
                MsgBoxMsg = String.Format("Your current License will expire within the next {0} days. Myriad will continue to try and automatically renew it in the background.", daysLeft) & vbLf & vbLf &
                            "Please contact your System Administrator or GaldeLio for more information"
                MsgBoxImageType = MessageBoxImage.Information
        End Select

        ' In VB, Nothing compares as an empty string, so this is False when no case matched. Post
        ' queues the box on the UI thread without blocking the licensing thread. The message is
        ' lost if no context was captured.
        If MsgBoxMsg > "" AndAlso _SyncContext IsNot Nothing Then
            _SyncContext.Post(
            Sub()
                MessageBox.Show(MsgBoxMsg, My.Application.Info.Title, MessageBoxButton.OK, MsgBoxImageType)
            End Sub, Nothing)
        End If

    End Sub

    Private Sub _LicenseManager_LicenseInstalled(sender As Object, e As AuthenticatedLicenseProvider.LicenseInstalledEventArgs) Handles _LicenseManager.LicenseInstalled
    End Sub

    Public ReadOnly Property LicenseManager As LicenseManager
        Get
            Return _LicenseManager
        End Get
    End Property

    ''' <summary>
    ''' Only logged. Network changes do not alter playback or licensing here.
    ''' </summary>
    Private Sub MyApplication_NetworkAvailabilityChanged(sender As Object, e As Devices.NetworkAvailableEventArgs) Handles Me.NetworkAvailabilityChanged

        BRDebug.Append("**** Network Availability changed to --" & e.IsNetworkAvailable.ToString().ToUpper() & "--", DebugMode.Normal, DebugIndent.None)

    End Sub

    Private Sub MyApplication_UnhandledException(sender As Object, e As ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
        Try
            BRDebug.AppendException(DebugMode.Force, e.Exception)
            MsgBox("A fatal error occurred that was reported as:" & vbLf &
                   vbLf &
                   e.Exception.Message, MsgBoxStyle.Exclamation, My.Application.Info.Title)
        Catch ex As Exception
            ' Caught so that a failure while reporting the fatal error does not raise another
            ' unhandled exception.
            BRDebug.Append("EXCEPTION in unhandled exception handler! : " & ex.Message, DebugMode.Normal, DebugIndent.None)
        End Try
        ' Always ends the application after an unhandled exception, even if logging or the message
        ' box failed.
        e.ExitApplication = True
    End Sub

    Public Property AutoPlayerSettings() As AutoPlayerSettings
        Get
            Return mSettings
        End Get
        Set(value As AutoPlayerSettings)
            mSettings = value
        End Set
    End Property

    Public Property Volume As Integer
        Get
            Return mVolume
        End Get
        Set(value As Integer)
            mVolume = value
        End Set
    End Property

    Public Property Theme() As ITheme
        Get
            Return mTheme
        End Get
        Set
            mTheme = Value
        End Set
    End Property

    Public ReadOnly Property SyncContext As SynchronizationContext
        Get
            Return _SyncContext
        End Get
    End Property


    Private Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup

        ' Set before any Xceed control is created.
        Xceed.Wpf.Toolkit.Licenser.LicenseKey = "XCEED_LICENSE_KEY_PLACEHOLDER"

        ' Check we have at least 1/2 Gig available!

        If Not CheckAvailableSystemDiskSpace(512 * 1024 * 1024, False) Then
            e.Cancel = True
            Exit Sub
        End If


        ' Upgrade copies user settings from the previous version. UpgradeRequired is then saved as
        ' False so the copy runs only once per new version. With no prior settings, Upgrade
        ' throws, and that case is ignored.
        If My.Settings.UpgradeRequired Then
            Try
                My.Settings.Upgrade()
                My.Settings.UpgradeRequired = False
                My.Settings.Save()
            Catch Ex As Exception
                ' When there is no Prior settings, this raises an error, so we should just ignore it
            End Try
        End If

        Const ShowDebug = "/DEBUG"
        Const ProfileSwitch = "/Profile"
        Const DebugLevelSwitch = "/DebugLevel="

        Dim profileName As String = My.Settings.LastProfile

        Dim ShowDebugValue As Boolean = False

        For Each s As String In e.CommandLine
            If s.ToUpper = ShowDebug Then
                ShowDebugValue = True
            ElseIf s.ToUpper.StartsWith(DebugLevelSwitch) Then
            End If
        Next
        ' Debug output is initialised before the first Append below.
        BRDebug.InitDebug("", e.CommandLine.ToList(), ShowDebugValue)

        BRDebug.Append("---------------- Application Started ----------------", DebugMode.Normal, DebugIndent.None)

        GetDayOfWeekNames()

        AutoPlayerGlobal.ScheduleItems = New AutoPlayerItemCollection()

        '--------------------------------------------------------------------------
        ' Theme Manager
        '--------------------------------------------------------------------------
        ' A Theme Manager is created to get the Installed Themes
        ' As we do not have multiple Themes (yet), is not possible to use the Theme Manager set up
        ' Therefore the Theme is chosen from the Settings File
        '--------------------------------------------------------------------------

        For Each Theme As ITheme In ThemeManager.GetThemes
            ' Case-insensitive name match. The first theme that matches is used.
            If String.Compare(Theme.Name, My.Settings.ThemeName, True) = 0 Then
                Me.mTheme = Theme
                Exit For
            End If
        Next

        ' If the Theme found is 'Nothing', create a Default One

        If Me.mTheme Is Nothing Then
            Me.mTheme = New Blue()
        End If

        ' The setting is written back so that it always names a theme that exists, including when
        ' the Blue fallback was chosen.
        My.Settings.ThemeName = Me.mTheme.Name
        My.Application.Theme = Me.mTheme

        '--------------------------------------------------------------------------
        ' Licensing
        '--------------------------------------------------------------------------

        _SyncContext = SynchronizationContext.Current

        Me.LicensedAppDetails = New LicensedAppDetails() With {
        .AppProductId = LICENSE_PRODUCTID,
        .ApplicationTitle = My.Application.Info.Title,
        .AppAssemblyName = My.Application.Info.AssemblyName}

        Dim newLicenseManager As LicenseManager = New LicenseManager(LIDETAILS, "MyriadAutoPlayer5", False, True)

        ' Startup blocks here until the licence check completes. An invalid licence cancels
        ' startup before the theme is used, the splash is shown or any settings are loaded.
        Dim licenseValid As Boolean = newLicenseManager.GetValidLicenseAsync(Me.LICENSE_PRODUCTID, My.Application.Info.AssemblyName, False, False).GetAwaiter().GetResult()
        If (Not licenseValid) Then
            e.Cancel = True
            Exit Sub
        End If

        If newLicenseManager.FeaturesCode > "" Then
        End If

        ' Assigning the WithEvents field attaches the Handles methods above. This is done only
        ' after validation has passed, so none of those handlers can fire for a manager that
        ' failed validation.
        Me._LicenseManager = newLicenseManager

        '--------------------------------------------------------------------------
        ' Metrics Initialisation
        '--------------------------------------------------------------------------

        Me.AppMetrics.InitializeApplication(MYRIADAUTOPLAYER_APPCENTER_APPID, MYRIADAUTOPLAYER_APPINSIGHTS_APPID)
        Metrics.SetUserId(My.Computer.Name)

        '--------------------------------------------------------------------------
        ' SetUp Splash screen
        '--------------------------------------------------------------------------
        ' Create with 'Default' Application Info
        '--------------------------------------------------------------------------
        Dim splashInfo As GaldeLio.Common5.SplashScreen.SplashInfoClass = GaldeLio.Common5.SplashScreen.SplashInfoClass.GetFromVbAssembly(My.Application.Info)

        '--------------------------------------------------------------------------
        ' Change it to be the AutoPlayer Green
        '--------------------------------------------------------------------------
        splashInfo.ProductColorHigh = Media.Colors.LightGreen
        splashInfo.ProductColorLow = Media.Colors.ForestGreen

        splashInfo.ProductName = "AutoPlayer"

        Me.MainSplash = New GaldeLio.Common5.SplashScreen(splashInfo)

        ' The splash is set topmost and then cleared, so it ends up not topmost. This lets the
        ' profile and database dialogs parented to it appear above it.
        Me.MainSplash.TopMost = True
        Me.MainSplash.TopMost = False
        Me.MainSplash.ShowMyriadSplash()

        ' Waits for the fade-in so that the WPF Application and the dialogs below are created
        ' after the splash is fully visible.
        Me.MainSplash.Dialog.WaitForFadeInToComplete()

        '--------------------------------------------------------------------------
        ' Create WPF Application object AFTER Splash screen is displayed
        '--------------------------------------------------------------------------

        If System.Windows.Application.Current Is Nothing Then
            Me.mWindowsApplication = New System.Windows.Application()
        End If

        ' Without this, WPF would shut itself down when its last window closed, such as the splash
        ' or a selection dialog. The WinForms main form is what governs the application's
        ' lifetime.
        System.Windows.Application.Current.ShutdownMode = ShutdownMode.OnExplicitShutdown

        ' For keys defined more than once, dictionaries added later take precedence over earlier
        ' ones, so reordering these Adds can change which style is used.
        With System.Windows.Application.Current.Resources.MergedDictionaries

            .Add(DirectCast(System.Windows.Application.LoadComponent(New Uri("/GaldeLio.Common5;component/Metrics/MetricsResources.xaml", UriKind.Relative)), ResourceDictionary))
            .Add(DirectCast(System.Windows.Application.LoadComponent(New Uri("/GaldeLio.Common5;component/Resources/Images/ImageResources.xaml", UriKind.Relative)), ResourceDictionary))
            .Add(DirectCast(System.Windows.Application.LoadComponent(New Uri("/GaldeLio.MyriadMediaEngineCore5;component/Resources/Images/ImageResources.xaml", UriKind.Relative)), ResourceDictionary))
            .Add(DirectCast(System.Windows.Application.LoadComponent(New Uri("/GaldeLio.MyriadMediaEngineCore5;component/Resources/PaneResources.xaml", UriKind.Relative)), ResourceDictionary))

            '--------------------------------------------------------------------------
            ' Common Styles
            '--------------------------------------------------------------------------

            .Add(DirectCast(System.Windows.Application.LoadComponent(New Uri("/GaldeLio.MyriadMediaEngineCore5;component/Resources/CommonStyles5.xaml", UriKind.Relative)), ResourceDictionary))
            .Add(DirectCast(System.Windows.Application.LoadComponent(New Uri("/GaldeLio.MyriadMediaEngineCore5;component/Resources/SettingsStyles5.xaml", UriKind.Relative)), ResourceDictionary))

            ' Additional Styles needed by AutoPlayer
            .Add(DirectCast(System.Windows.Application.LoadComponent(New Uri("/GaldeLio.MyriadMediaEngineCore5;component/Resources/MyriadEngineStyles5.xaml", UriKind.Relative)), ResourceDictionary))

            '--------------------------------------------------------------------------
            ' Logos
            '--------------------------------------------------------------------------

            .Add(DirectCast(System.Windows.Application.LoadComponent(New Uri("/GaldeLio.MyriadMediaEngineCore5;component/Resources/Images/Logos/LogoResources.xaml", UriKind.Relative)), ResourceDictionary))

            '--------------------------------------------------------------------------
            ' Playout Styles - actually needed by AutoPlayer, because of 'OpenDatabase' Window
            '--------------------------------------------------------------------------

            .Add(DirectCast(System.Windows.Application.LoadComponent(New Uri("/GaldeLio.MyriadDatabaseCore5;component/Resources/MyriadStyles5.xaml", UriKind.Relative)), ResourceDictionary))
            .Add(DirectCast(System.Windows.Application.LoadComponent(New Uri("/GaldeLio.MyriadPlayoutCore5;component/Resources/DevCompRibbonResources.xaml", UriKind.Relative)), ResourceDictionary))
        End With

        '--------------------------------------------------------------------------
        ' SelectProfile
        '--------------------------------------------------------------------------


        Dim selectedProfileName As String = GetStringSection2(Environment.CommandLine, ProfileSwitch, "=", False, " ", True)

        If String.IsNullOrWhiteSpace(selectedProfileName) Then
            If Not Profiles.IsMultiProfilesEnabled Then

                ' Single-profile installations always use "Profile1", whatever LastProfile holds.
                selectedProfileName = "Profile1"

            Else

                ' The last-used profile is preselected.
                Dim SelectProfileParams As New SelectProfileParams() With {.SelectedProfileName = profileName}

                Me.MainSplash.TopMost = False
                selectedProfileName = SelectProfileWindow.Show(DirectCast(Me.MainSplash.Dialog, FrameworkElement),
                                        ProfileDescription.LocationTypeFlags.SoftwareAppName,
                                        "Select profile", SelectProfileParams)

                ' Cancelling the profile choice closes the splash and cancels startup.
                If String.IsNullOrWhiteSpace(selectedProfileName) Then
                    BRDebug.ExitMethod("No profile selected")
                    Me.MainSplash.Dialog.Close()
                    e.Cancel = True
                    Exit Sub
                Else
                    ' The name is taken from the params object. The returned value is only used to
                    ' decide whether a profile was chosen at all.
                    selectedProfileName = SelectProfileParams.SelectedProfileName
                End If

            End If
        End If
        profileName = selectedProfileName

        '--------------------------------------------------------------------------
        ' Load the MediaEngineSettings
        '--------------------------------------------------------------------------

        AutoPlayerGlobal.MediaEngineSettings = New MediaEngineSettings()

        ' Media engine settings are loaded first. Both LoadMediaEngineAsync and the player set-up
        ' below read from them.
        AutoPlayerGlobal.MediaEngineSettings.LoadProfile(MediaEngineSettings.LoadProfileAppTypeEnum.AutoPlayer, profileName, "", False)

        Me.MainSplash.SetCurrentAction("Loading shared settings...")
        '--------------------------------------------------------------------------
        ' Load the MyriadSharedSettings
        '--------------------------------------------------------------------------

        AutoPlayerGlobal.MyriadSharedSettings = New SharedSettings()

        ' Changes, errors and warnings from LoadProfile are all reported.
        Dim reportingLevel = (SharedSettings.LoadProfileReportingLevelFlags.ShowChangesMadeByLoadProfile Or
                              SharedSettings.LoadProfileReportingLevelFlags.ShowLoadProfileErrors Or
                              SharedSettings.LoadProfileReportingLevelFlags.ShowLoadProfileWarnings)

        Dim loadResult As SharedSettings.LoadSettingsResultEnum =
            AutoPlayerGlobal.MyriadSharedSettings.LoadProfile(profileName, True, reportingLevel)

        If loadResult <> SharedSettings.LoadSettingsResultEnum.Success Then

            ' The settings window runs on the WPF dispatcher so that the user can repair a profile
            ' that failed to load. The load is then tried once more.
            Dim editProfileResult = Me.mWindowsApplication.Dispatcher.Invoke(DirectCast(Function() (New AutoPlayerSettingsWindow(profileName, AutoPlayerSettingsWindow.DisplaySettingsFlags.Normal).ShowDialog), Func(Of Boolean?)))

            If editProfileResult <> True Then
                BRDebug.ExitMethod("failed to SharedSettings.LoadProfile")
                Me.MainSplash.Dialog.Close()
                e.Cancel = True
                Exit Sub
            Else

                loadResult = AutoPlayerGlobal.MyriadSharedSettings.LoadProfile(profileName, True, reportingLevel)

                ' After the user has edited the profile, only these three results count as success.
                ' Any other result cancels startup.
                If loadResult <> SharedSettings.LoadSettingsResultEnum.Success AndAlso
                   loadResult <> SharedSettings.LoadSettingsResultEnum.SuccessAfterLoadProfileImportedSuccessfully AndAlso
                   loadResult <> SharedSettings.LoadSettingsResultEnum.SuccessAfterLoadProfileCreatedNewDefaultProfile Then

                    BRDebug.ExitMethod("failed to SharedSettings.LoadProfile after user edit")
                    Me.MainSplash.Dialog.Close()
                    e.Cancel = True
                    Exit Sub
                End If
            End If
        End If

        Me.MainSplash.SetCurrentAction("Loading playout settings...")
        AutoPlayerGlobal.MyriadPlayoutSettings = New PlayoutSettingsCore(LocationInfo.SoftwareTypeEnum.Playout)

        AutoPlayerGlobal.MyriadPlayoutSettings.LoadProfile(profileName, True)

        '--------------------------------------------------------------------------
        ' Load the Media Engine
        '--------------------------------------------------------------------------

        Me.MainSplash.SetCurrentAction("Loading Media Engine...")
        Dim MediaEngineCreatePlayer As MediaEngine.PlayerTypeEnum = MediaEngine.PlayerTypeEnum.MultiChannel_ActiveX
        ' Startup waits here, as for the licence check: returning at an Await would let the main form
        ' start and ignore e.Cancel. The load runs on a pool thread, so that its own awaits do not
        ' wait for this blocked thread.
        Dim mediaEngineStartResult As Boolean = Task.Run(Function() LoadMediaEngineAsync(profileName, MediaEngineCreatePlayer)).GetAwaiter().GetResult()
        If mediaEngineStartResult = False Then
            BRDebug.ExitMethod("failed to load media engine")
            Me.MainSplash.Dialog.Close()
            e.Cancel = True
            Exit Sub
        End If


        '--------------------------------------------------------------------------
        ' Open database
        '--------------------------------------------------------------------------

        Me.MainSplash.SetCurrentAction("Checking for database...")
        Dim FileLocations As SharedSettings.FileLocationsClass = AutoPlayerGlobal.MyriadSharedSettings.FileLocations
        Dim databaseName As String = ""

        If String.IsNullOrWhiteSpace(databaseName) Then

            ' Priority 1 - did the user specify a database name on the command line?

            Dim commandLineDatabase As String = GetStringSection2(Environment.CommandLine, "/Database", "=", False, " ", True)
            ' False for both an empty and a missing switch value.
            If commandLineDatabase > "" Then
                Me.MainSplash.SetCurrentAction($"Checking command line database '{commandLineDatabase}' exists...")
                ' A command-line database that doesn't exist is skipped without a message, and
                ' selection falls through to the next priority.
                If DatabaseFn.CheckDatabaseExists(FileLocations.SqlConnectionSettings.ConnectionString, commandLineDatabase, False) Then
                    databaseName = commandLineDatabase
                End If
            End If
        End If

        ' priority 2 - use InitialDatabase from PlayoutSettings if so configured

        If String.IsNullOrWhiteSpace(databaseName) Then

            ' InitialDatabase is not checked for existence here. If it cannot be opened, startup
            ' is cancelled when the database is opened below.
            If AutoPlayerGlobal.MyriadPlayoutSettings.Startup.AutoOpenDatabase Then
                databaseName = AutoPlayerGlobal.MyriadPlayoutSettings.Startup.InitialDatabase
            End If

        End If

        If String.IsNullOrWhiteSpace(databaseName) Then

            Dim databaseList = Databases.ReadAllDatabaseDescriptions(FileLocations.SqlConnectionSettings.ConnectionString, DatabaseDescription.DatabaseTypeEnum.Myriad, 2, True)

            ' With no databases at all, startup stops rather than offering a selection dialog.
            If databaseList Is Nothing OrElse databaseList.Count = 0 Then

                ' If there are no Myriad Databases, the we really cannot run AutoPlayer.
                ' At one point AutoPlayer would automatically create the first Database
                ' However, now you need to use Myriad Playout to create the first Database
                ' This is because AutoPlayer can also be run on an Offline Computer

                TopMostMessageBox.Show(
                    $"No Myriad Databases could be found, you will need to create one using Myriad Playout and add some Media Items before you can use {My.Application.Info.Title}.",
                    "Open Database",
                    MessageBoxButton.OK,
                    MessageBoxImage.Exclamation)

                BRDebug.ExitMethod("No databases found")
                Me.MainSplash.Dialog.Close()
                e.Cancel = True
                Exit Sub

            ElseIf databaseList IsNot Nothing AndAlso databaseList.Count = 1 Then
                ' With exactly one database, it is used without asking. With two or more and no
                ' earlier choice, the user is asked.
                databaseName = databaseList(0).DBName

            End If

        End If

        If databaseName = "" Then

            Me.MainSplash.TopMost = False
            Me.MainSplash.SetCurrentAction("Asking user to select database...")
            ' Editing is disabled in the selection dialog, and the last database opened is
            ' preselected.
            Dim selectDatabaseParams As New SelectDatabaseParams() With {.SelectedDatabase = My.Settings.LastDatabase, .AllowEditing = False}

            databaseName = SelectDatabaseWindow.Show(DirectCast(Me.MainSplash.Dialog, FrameworkElement),
                                                FileLocations.SqlConnectionSettings.ConnectionString,
                                                DatabaseDescription.DatabaseTypeEnum.Myriad,
                                                "Select database", selectDatabaseParams)

            ' Cancelling the database dialog cancels startup.
            If databaseName = "" Then
                BRDebug.ExitMethod("User didn't select a database")
                Me.MainSplash.Dialog.Close()
                e.Cancel = True
                Exit Sub
            End If

        End If

        Me.MainSplash.SetCurrentAction($"Connecting to database '{databaseName}'...")
        AutoPlayerGlobal.MyriadDatabase = New MyriadDatabase(Nothing, AutoPlayerGlobal.MyriadSharedSettings.FileLocations)

        With AutoPlayerGlobal.MyriadDatabase

            Me.MainSplash.SetCurrentAction($"Opening database '{databaseName}'...")

            ' Waited for as the media engine above.
            Dim result As Boolean = Task.Run(Function() .OpenDatabaseAsync(databaseName, AutoPlayerGlobal.MyriadSharedSettings.FileLocations.SqlConnectionSettings.ConnectionString, True, False)).GetAwaiter().GetResult()

            If result = False Then
                BRDebug.ExitMethod("Failed to Open the Myriad Database")
                Me.MainSplash.Dialog.Close()
                e.Cancel = True
                Exit Sub
            End If

            ' LastDatabase is recorded only after the database has opened successfully.
            My.Settings.LastDatabase = databaseName
            FileLocations = Nothing

            '--------------------------------------------------------------------------

            Dispatcher.CurrentDispatcher.Invoke(
                New Action(
                    Sub()
                        Me.MainSplash.SetCurrentAction("Initialising Playlists...")
                        AutoPlayerGlobal.MediaPlayer = New MediaPlayerLocal()
                        ' Only player 1 is created, using the engine settings for player 1 and the
                        ' stored volume, which defaults to 100.
                        AutoPlayerGlobal.MediaPlayer.InitialisePlayer(1, AutoPlayerGlobal.MediaEngineSettings.Players(1), MediaItem.ContentTypesEnum.Audio, mVolume, AutoPlayerGlobal.MediaEngineSettings.SmoothStream)
                    End Sub))


            '--------------------------------------------------------------------------


            Me.MainSplash.SetCurrentAction("Getting/registering Location ID...")

            Dim locationId As Integer = AutoPlayerGlobal.MyriadDatabase.GetLocationId(Environment.MachineName, LocationInfo.SoftwareTypeEnum.Playout, GetApplicationInformationalVersion(False), profileName, False)

            ' A Location ID of 0 is treated as a failure to open the database.
            If locationId = 0 Then
                BRDebug.ExitMethod("Failed to Open the Myriad Database")
                Me.MainSplash.Dialog.Close()
                e.Cancel = True
                Exit Sub

            Else
                ' The settings and the database must carry the same Location ID.
                AutoPlayerGlobal.MyriadSharedSettings.LocationId = locationId
                AutoPlayerGlobal.MyriadDatabase.LocationId = locationId

                ' LastProfile is updated only after a complete, successful start.
                My.Settings.LastProfile = profileName


                '--------------------------------------------------------------------------
                ' Saving settings as AutoPlayer can be closed using the 'X' and these settings
                ' are not saved.
                '--------------------------------------------------------------------------

                Try
                    ' The settings are saved now because closing with the 'X' does not save them.
                    ' Any save error is ignored so that startup can still finish.
                    My.Settings.Save()
                Catch ex As Exception

                End Try

                ' Log Application Startup
                Me.AppMetrics.ApplicationStartupFinished()

                ' Background re-authentication starts only after startup has fully succeeded. Any
                ' later failure arrives through BackgroundReauthenticationFailed.
                Me._LicenseManager.StartBackgroundAuthentication()

            End If
        End With

    End Sub


    ''' <summary>Load a Profile</summary>
    ''' <remarks>Applications and tests should call this method ONCE to load a MediaEngine instance from a Profile.
    ''' If the application requires additional instances, these should be created as each Profile can load exactly ONE MediaEngine.
    ''' NOTE: When the application modifies properties of MediaEngineSettings, SaveProfile() should be called to save changes, otherwise they will be lost when the MediaEngine terminates and/or the Application closes.
    ''' </remarks>
    Public Async Function LoadMediaEngineAsync(profileName As String, createPlayerType As MediaEngine.PlayerTypeEnum) As Task(Of Boolean)

        BRDebug.EnterMethod()

        ' If an engine is already loaded, this returns True without creating a second one. Calling
        ' TerminateMediaEngineAsync clears it and allows a reload.
        If AutoPlayerGlobal.MyriadMediaEngine IsNot Nothing Then
            '====================================================================================================
            ' NOTE: To run MULTIPLE Autoplayers from the SAME Computer at the SAME TIME, you need to pass TRUE to
            '       IsSingleInstance in Sub Main()
            '====================================================================================================

            ' This should never happen, but we should still check!!
            BRDebug.ExitMethod("Already loaded profile")
            Return True
        End If

        '--------------------------------------------------------------------------
        ' Otherwise create the object
        '--------------------------------------------------------------------------

        AutoPlayerGlobal.MyriadMediaEngine = New MediaEngine(mWindowsApplication.Dispatcher, AutoPlayerGlobal.MediaEngineSettings, True)

        With AutoPlayerGlobal.MyriadMediaEngine

            ' Initialisation failure returns False, and the caller then cancels startup.
            Dim initResult As Boolean = Await .InitialiseEngineAsync(profileName, LICENSE_PRODUCTID)
            If initResult = False Then
                BRDebug.ExitMethod("failed to initialise engine")
                Return False
            End If

            '--------------------------------------------------------------------------
            '2) OPTIMISED WAY TO LOAD MediaEngine into PLAYERS
            '   YOU SHOULD ALWAYS TRY AND LOAD MEDIA ENGINE ITEMs into PLAYERS
            '   BEFORE THE PREVIOUS ITEM IN THAT PLAYER ENDS / STOPS
            '
            '   IF YOU DON'T YOU MIGHT NOT PLAY THE NEW ITEM IF IT IS STILL
            '   BEING LOADED.
            '
            '   THIS IS BECAUSE THE TOTAL TIME TO RETRIEVE THE CONTENT,
            '   LOAD IT INTO A PLAYER WINDOW AND BE READY TO PLAY CAN BE
            '   SOME SECONDS....
            '--------------------------------------------------------------------------

            '--------------------------------------------------------------------------
            ' Setup Time Display for AutoPlayer
            '--------------------------------------------------------------------------

            Dim timerUpdateInterval As Microsoft.VisualBasic.MsTimerNative = New Microsoft.VisualBasic.MsTimerNative
            ' The time display timer is started here and is not stopped anywhere in this class.
            timerUpdateInterval.Interval = cMediaPlayerTimerUpdateInterval
            AddHandler timerUpdateInterval.Elapsed, AddressOf Timer_Timer
            timerUpdateInterval.Enabled = True

            '-------------------------------------

            BRDebug.ExitMethod()
            Return True
        End With

    End Function

    ''' <summary>Terminate ALL Players</summary>
    ''' <remarks>Applications should call this ONCE to terminate all MediaEngine Players and the MediaEngine prior to closing.
    ''' This will reset all prcivate members variables back to their defaults, allowing the MediaEngine to be re-initialised,
    ''' possibly using a different Profile - if the Application / Test requires that.
    ''' </remarks>
    Public Async Function TerminateMediaEngineAsync() As Task

        BRDebug.EnterMethod()

        ' With no engine loaded this returns at once, so calling it repeatedly does nothing.
        If AutoPlayerGlobal.MyriadMediaEngine Is Nothing Then
            BRDebug.ExitMethod("No MediaEngine to unload")
            Exit Function
        End If

        '--------------------------------------------------------------------------
        ' For AutoPlayer, this should destroy everything
        '--------------------------------------------------------------------------

        Await AutoPlayerGlobal.MyriadMediaEngine.TerminatePlayersAsync()
        ' Cleared so that LoadMediaEngineAsync can create a new engine, possibly from a different
        ' profile.
        AutoPlayerGlobal.MyriadMediaEngine = Nothing

        BRDebug.ExitMethod()
    End Function

    ''' <summary>
    ''' Waits for the sequence, as the program ends when this returns. The message loop has ended, so
    ''' it runs on a pool thread, where its awaits need no loop to go on.
    ''' </summary>
    Private Sub MyApplication_Shutdown(sender As Object, e As EventArgs) Handles Me.Shutdown
        Task.Run(Function() ShutdownAsync()).GetAwaiter().GetResult()
    End Sub

    ''' <summary>
    ''' The main window runs this when it closes, as the Shutdown event comes too late to wait for it.
    ''' </summary>
    Friend Async Function ShutdownAsync() As Task

        If Me._LicenseManager IsNot Nothing Then
            ' Licensing is shut down first so that background authentication stops before anything
            ' else is released.
            Await Me._LicenseManager.ShutdownLicensingAsync()

            ' We need to wait a bit to allow the Background Authentication to close!
            ' No idea why!

            Await Task.Delay(100)

        End If

        ' Need to save Settings to get last Database - not sure if best way
        ' In theory we are already doing this somewhere else

        Try
            My.Settings.Save()
        Catch Ex As Exception

        End Try

        If AutoPlayerGlobal.MediaPlayer IsNot Nothing Then
            Dim mediaPlayer = AutoPlayerGlobal.MediaPlayer
            ' CloseAsync is only called on a player that is not already closed.
            ' TerminatePlayerAsync is called either way.
            If mediaPlayer.State.Status <> MediaPlayerState.StatusEnum.Closed Then
                Await mediaPlayer.CloseAsync(MediaPlayerState.PlayerEventArgs.ActionSourceEnum.Unknown)
            End If

            Await mediaPlayer.TerminatePlayerAsync()

            mediaPlayer = Nothing
            AutoPlayerGlobal.MediaPlayer = Nothing
        End If

        ' The player is released before the engine, and the database is closed last.
        Await Me.TerminateMediaEngineAsync()

        If AutoPlayerGlobal.MyriadDatabase IsNot Nothing Then
            AutoPlayerGlobal.MyriadDatabase.CloseDatabase()
            AutoPlayerGlobal.MyriadDatabase = Nothing
        End If

        BRDebug.Append("---------------- Application Closing ----------------", DebugMode.Normal, DebugIndent.None)

    End Function


End Class

End Namespace
