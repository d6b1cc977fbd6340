' Stand-in for the maker's licensing library. The licence server cannot be had here, so every
' check refuses: no key, setting, date or start makes GetValidLicenseAsync pass.
Imports System.ComponentModel
Imports GaldeLio.Licensing5

Namespace GaldeLio

    ''' <summary>
    ''' Declared in namespace GaldeLio, a namespace that contains the program's own, so that its name
    ''' wins over System.ComponentModel.LicenseManager in files that import both namespaces.
    ''' </summary>
    Public Class LicenseManager
        Inherits AuthenticatedLicenseProvider
        Implements INotifyPropertyChanged

        Public Class EvaluationLicenseRunExpiredParams
            Inherits EventArgs
        End Class

        Public Class LicenseExpiryPeriodicUpdateEventArgs
            Inherits EventArgs
            Public Property TimeLeft As TimeSpan
        End Class

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Public Event BackgroundReauthenticationFailed(licenseProvider As AuthenticatedLicenseProvider, e As BackgroundReauthenticationFailedEventArgs)
        Public Event EvaluationLicenseRunExpired(sender As LicenseManager, e As EvaluationLicenseRunExpiredParams)
        Public Event LicenseExpiryPeriodicUpdate(sender As Object, e As LicenseExpiryPeriodicUpdateEventArgs)
        Public Event LicenseInstalled(sender As Object, e As LicenseInstalledEventArgs)

        Private ReadOnly mApplicationName As String

        Public Sub New(licenseDetails As String, applicationName As String, blockTerminalServices As Boolean, disableExpiredLicenses As Boolean)
            mApplicationName = applicationName
        End Sub

        Public ReadOnly Property FeaturesCode As String = ""
        Public ReadOnly Property LicenseType As LicenseTypeEnum = LicenseTypeEnum.None
        Public ReadOnly Property IsEvaluationLicense As Boolean
        Public ReadOnly Property ExpiryDateUtc As Date?
        Public ReadOnly Property EvaluationFreeRunDays As Integer
        Public ReadOnly Property EvaluationThisRunExpiryDateUtc As Date?
        Public Property RequestFeaturesDelegate As Action(Of Object, WPF.RequestFeaturesEventArgs)

        ''' <summary>The licence server refuses every product: always False.</summary>
        Public Function GetValidLicenseAsync(productId As Integer, assemblyName As String, showWindow As Boolean, silent As Boolean) As Task(Of Boolean)
            Return Task.FromResult(False)
        End Function

        ''' <summary>No licence can be installed without the server: the window gives no result.</summary>
        Public Function ShowLicensingWindow() As Boolean?
            Return Nothing
        End Function

        ''' <summary>The background re-authentication is refused by the (absent) server.</summary>
        Public Sub StartBackgroundAuthentication()
            Task.Run(Sub() RaiseEvent BackgroundReauthenticationFailed(Me, New BackgroundReauthenticationFailedEventArgs(New InvalidOperationException("The licence server refused the authentication of " & mApplicationName & "."))))
        End Sub

        Public Function ShutdownLicensingAsync() As Task
            Return Task.CompletedTask
        End Function

    End Class

End Namespace

Namespace GaldeLio.Licensing5

    Public Enum LicenseTypeEnum
        None
    End Enum

    Public Class AuthenticatedLicenseProvider
        Public Class LicenseInstalledEventArgs
            Inherits EventArgs
        End Class
    End Class

    Public Class BackgroundReauthenticationFailedEventArgs
        Inherits EventArgs
        Public ReadOnly Property Exception As Exception
        Public Sub New(ex As Exception)
            Exception = ex
        End Sub
    End Class

    Public Class LicensedAppDetails
        Public Property AppProductId As Integer
        Public Property ApplicationTitle As String
        Public Property AppAssemblyName As String
    End Class

End Namespace

Namespace GaldeLio.Licensing5.WPF

    Public Class RequestFeaturesEventArgs
        Inherits EventArgs
        Public ReadOnly Property FeaturesCode As String
        Public ReadOnly Property LicenseType As LicenseTypeEnum
        Public Property Features As String
        Public Property LicenseTypeInfo As String
        Public Sub New(featuresCode As String, licenseType As LicenseTypeEnum)
            Me.FeaturesCode = featuresCode
            Me.LicenseType = licenseType
        End Sub
    End Class

End Namespace
