' Code-behind for a WPF window that shows the state of a licence held by a LicenseManager and lets
' the user install a new key or renew. The window is its own binding source: the string properties
' are worked out from the manager each time a binding reads them, so most changes raise
' PropertyChanged with Nothing to make every binding read again. For an evaluation licence,
' CheckEvaluationExpiry copies the per-run expiry time and starts a one-second timer. Each tick
' re-announces EvaluationTimeRemaining, which is recomputed from the current UTC time. Installing
' a key or renewing re-runs that check and refreshes all bindings.
Imports System.ComponentModel
Imports System.Timers
Imports System.Windows
Imports System.Windows.Markup
Imports GaldeLio.Common5
Imports GaldeLio.Common5.BroadcastProcessing
Imports GaldeLio.Licensing5
Imports GaldeLio.Licensing5.WPF
Imports Prism.Commands

Friend Class LicenseDetailsWindow : Implements INotifyPropertyChanged
    Private ReadOnly _WindowWatcher As New Common5.Metrics.WindowWatcher(Me)

#Region " INotifyPropertyChanged "
    Public Event PropertyChanged As PropertyChangedEventHandler _
        Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Passing Nothing as the name follows the WPF rule that a null property name means every
    ''' property has changed.
    ''' </summary>
    Protected Friend Sub NotifyPropertyChanged(propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub
#End Region

    Private WithEvents _LicenseManager As LicenseManager

    Public Property LicenseManager As LicenseManager
        Get
            Return _LicenseManager
        End Get
        Private Set(value As LicenseManager)
            ' When the field is still Nothing, any value is stored, even Nothing. The full refresh
            ' makes AvailableFeatures, LicenseType and the other derived strings read the new
            ' manager.
            If _LicenseManager Is Nothing OrElse Not _LicenseManager.Equals(value) Then
                _LicenseManager = value
                NotifyPropertyChanged(Nothing)
                ' The command already exists here, because its property initializer runs before
                ' either constructor body sets this property.
                DispatchService.Invoke(Sub() _InstallLicenseKeyCommand.RaiseCanExecuteChanged())
            End If
        End Set
    End Property

    Private _AppDetails As LicensedAppDetails
    Public Property AppDetails As LicensedAppDetails
        Get
            Return _AppDetails
        End Get
        Set(value As LicensedAppDetails)
            ' Same rule as LicenseManager, but only the AppDetails binding is refreshed.
            If _AppDetails Is Nothing OrElse Not _AppDetails.Equals(value) Then
                _AppDetails = value
                NotifyPropertyChanged("AppDetails")
            End If
        End Set
    End Property

    Private _ShowLicenseKey As Boolean
    Public Property ShowLicenseKey As Boolean
        Get
            Return _ShowLicenseKey
        End Get
        Private Set(value As Boolean)
            If Not _ShowLicenseKey.Equals(value) Then
                _ShowLicenseKey = value
                NotifyPropertyChanged("ShowLicenseKey")
            End If
        End Set
    End Property

    ''' <summary>
    ''' There are three levels: no manager, a manager without a features callback, and a callback.
    ''' With a callback, each read builds new args from FeaturesCode and LicenseType and returns
    ''' whatever Features text the callback writes into them.
    ''' </summary>
    Public ReadOnly Property AvailableFeatures As String
        Get
            If _LicenseManager Is Nothing Then Return "No License installed, minimal feature set only"

            If _LicenseManager.RequestFeaturesDelegate Is Nothing Then
                ' Standard features
                Return "Standard features Available"
            End If

            With _LicenseManager
                Dim e As RequestFeaturesEventArgs = _
                    New RequestFeaturesEventArgs(.FeaturesCode, .LicenseType)
                _LicenseManager.RequestFeaturesDelegate.Invoke(Me, e)
                Return e.Features
            End With
        End Get
    End Property

    ''' <summary>
    ''' Works like AvailableFeatures but returns LicenseTypeInfo, so a full refresh calls the
    ''' features callback once for each of the two properties.
    ''' </summary>
    Public ReadOnly Property LicenseType As String
        Get
            If _LicenseManager Is Nothing Then Return "No license installed"

            If _LicenseManager.RequestFeaturesDelegate Is Nothing Then
                ' Standard features
                Return "Standard"
            End If

            With _LicenseManager
                Dim e As RequestFeaturesEventArgs = _
                    New RequestFeaturesEventArgs(.FeaturesCode, .LicenseType)
                _LicenseManager.RequestFeaturesDelegate.Invoke(Me, e)
                Return e.LicenseTypeInfo
            End With
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing unless the licence is an evaluation. An evaluation licence that also has an
    ''' ExpiryDateUtc is described as an expired licence that has fallen back to evaluation.
    ''' </summary>
    Public ReadOnly Property EvaluationLicenseType As String
        Get
            If _LicenseManager Is Nothing Then Return Nothing

            With _LicenseManager
                If Not .IsEvaluationLicense Then Return Nothing

                If .ExpiryDateUtc.HasValue Then
                    Return "License expired, using Evaluation period"
                Else
                    Return "Evaluation License"
                End If
            End With
        End Get
    End Property

    ''' <summary>
    ''' Copied from the manager by CheckEvaluationExpiry. Nothing means this run has no time limit,
    ''' so the free-days message is shown.
    ''' </summary>
    Private _EvaluationThisRunExpiryDateUtc As DateTime?
    Public ReadOnly Property EvaluationTimeRemaining As String
        Get
            If _LicenseManager Is Nothing Then
                Return "n/a"
            ElseIf _EvaluationThisRunExpiryDateUtc Is Nothing Then
                Return String.Format("No restrictions for the first {0} days.", _
                                    _LicenseManager.EvaluationFreeRunDays)
            Else
                ' For example, with the expiry 5 minutes 30 seconds away, that span is formatted
                ' by TrimmedTime with the LMinsSecs parts, and " until restart required" is
                ' appended.
                Return TrimmedTime(_EvaluationThisRunExpiryDateUtc.Value - Date.UtcNow, _
                                    TrimTimeParts.LMinsSecs) & " until restart required"
            End If
        End Get
    End Property

    ''' <summary>
    ''' A System.Timers.Timer raises Elapsed on a thread-pool thread, not on the window's dispatcher
    ''' thread.
    ''' </summary>
    Private WithEvents _EvaluationExpiryTimer As Timer
    Private Sub _EvaluationExpiryTimer_Elapsed(ByVal sender As System.Object, _
                                        ByVal e As System.Timers.ElapsedEventArgs _
                                            ) Handles _EvaluationExpiryTimer.Elapsed
        ' Carries no value. The binding reads the property again, and the remaining time is taken
        ' from Date.UtcNow at that moment.
        NotifyPropertyChanged("EvaluationTimeRemaining")
    End Sub

    Public Sub New(licenseManager As LicenseManager, _
                   appDetails As LicensedAppDetails)

        ' This call is required by the designer.
        InitializeComponent()

        Me.LicenseManager = licenseManager
        Me.AppDetails = appDetails

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(licenseManager As LicenseManager, _
                   appDetails As LicensedAppDetails, _
                   showLicenseKey As Boolean)

        ' This call is required by the designer.
        InitializeComponent()

        ' Set before LicenseManager, whose setter then refreshes every binding.
        Me.ShowLicenseKey = showLicenseKey
        Me.LicenseManager = licenseManager
        Me.AppDetails = appDetails

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub LicenseStatusWindow_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Makes bindings in this window format dates and numbers with the current thread's
        ' culture.
        Me.Language = XmlLanguage.GetLanguage(System.Threading.Thread.CurrentThread.CurrentCulture.Name)

        With _LicenseManager
        End With

        ' Starts the per-run countdown of an evaluation licence as the window opens.
        CheckEvaluationExpiry()
    End Sub

    ''' <summary>
    ''' Can run many times. It stops any running timer first, so calling it again after a licence
    ''' change does not leave an old countdown running. The timer is created once, reused, and
    ''' started only when the manager reports a per-run expiry.
    ''' </summary>
    Private Sub CheckEvaluationExpiry()
        If _LicenseManager Is Nothing Then Return
        If _EvaluationExpiryTimer IsNot Nothing Then _EvaluationExpiryTimer.Stop()

        With _LicenseManager
            If .IsEvaluationLicense Then
                _EvaluationThisRunExpiryDateUtc = .EvaluationThisRunExpiryDateUtc
                NotifyPropertyChanged("EvaluationTimeRemaining")

                If (_EvaluationThisRunExpiryDateUtc IsNot Nothing) Then
                    If _EvaluationExpiryTimer Is Nothing Then
                        ' With AutoReset set to True, the 1000 ms interval makes the timer fire
                        ' every second until it is stopped.
                        _EvaluationExpiryTimer = New Timer(1000) With {.AutoReset = True}
                    End If

                    _EvaluationExpiryTimer.Start()
                End If
            End If
        End With
    End Sub

    Public ReadOnly Property InstallLicenseKeyCommand As DelegateCommand = New DelegateCommand(AddressOf InstallLicenseKey)

    ''' <summary>
    ''' The features code is saved before the licensing window opens. After the window returns, the
    ''' evaluation timer is checked again and every binding is refreshed.
    ''' </summary>
    Private Sub InstallLicenseKey()
        With _LicenseManager
            Dim OriginalFeaturesCode As String = .FeaturesCode

            .ShowLicensingWindow()

            CheckEvaluationExpiry()
            NotifyPropertyChanged(Nothing)

            ' VB's string <> treats Nothing and an empty string as equal, so a change between
            ' those two values shows no restart message.
            If OriginalFeaturesCode <> .FeaturesCode Then
                ' The message box is shown through DispatchService.Invoke.
                DispatchService.Invoke(Sub() MessageBox.Show( _
                                            $"You may need to restart {AppDetails.ApplicationTitle} " & _
                                            "for the changes to your Licensed Features to take effect", _
                                            AppDetails.ApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Information))
            End If
        End With
    End Sub

    Private Sub _LicenseManager_LicenseInstalled(sender As Object, e As AuthenticatedLicenseProvider.LicenseInstalledEventArgs) Handles _LicenseManager.LicenseInstalled
        ' We don't have any references to User stuff here
    End Sub

    ''' <summary>
    ''' Only IsEvaluationLicense is passed on, mapped to EvaluationLicenseType. Other manager
    ''' property changes do not refresh this window.
    ''' </summary>
    Private Sub _LicenseManager_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _LicenseManager.PropertyChanged
        Dim propChanged As String = e.PropertyName
        Select Case propChanged
            Case "IsEvaluationLicense"
                NotifyPropertyChanged("EvaluationLicenseType")
        End Select
    End Sub

    Private Async Sub RenewButton_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RenewButton.Click
        ' The button stays disabled while the work runs, and the WaitCursor lasts until the Using
        ' block ends.
        Me.RenewButton.IsEnabled = False

        Using New WaitCursor
            Await Task.Run(Sub()
                               With _LicenseManager
                                   DispatchService.Invoke(Async Sub()
                                                              ' The lookup runs as an async lambda on the
                                                              ' dispatcher. Only a True result, meaning a new
                                                              ' licence, refreshes every binding.
                                                              If Await .GetValidLicenseAsync(AppDetails.AppProductId, AppDetails.AppAssemblyName, True, False) Then
                                                                  ' A new license was installed
                                                                  NotifyPropertyChanged(Nothing)
                                                              End If
                                                          End Sub)
                               End With
                           End Sub)
        End Using

        ' Turned back on here, after the Using block has ended.
        RenewButton.IsEnabled = True
    End Sub
End Class
