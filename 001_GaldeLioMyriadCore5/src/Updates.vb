''' <summary>
''' Exposes an update feed location built at compile time from a base address and an application id.
''' </summary>
Public Class Updates
    Const MYRIAD_SUPPORT_APPLICATIONS_APPCENTER_APPID As String = "YOUR_APPCENTER_APP_ID"
    Public Const SUPPORT_APPLICATIONS_UPDATE_FEED_LOCATION As String = "https://api.appcenter.ms/v0.1/public/sparkle/apps/" & MYRIAD_SUPPORT_APPLICATIONS_APPCENTER_APPID
End Class
