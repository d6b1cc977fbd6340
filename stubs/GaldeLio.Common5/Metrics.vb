' Stand-in for the maker's telemetry (GaldeLio.Common5.Metrics): no service is reached; what would
' be reported goes to the debug log.
Public Class Metrics

    Private Shared mUserId As String = ""

    Public Sub InitializeApplication(appCenterId As String, appInsightsId As String)
        BRDebug.Append("Metrics: application " & appCenterId & " / " & appInsightsId)
    End Sub

    Public Shared Sub SetUserId(userId As String)
        mUserId = userId
    End Sub

    Public Sub ApplicationStartupFinished()
        BRDebug.Append("Metrics: startup finished for " & mUserId)
    End Sub

    ''' <summary>Reports what the user did in one window.</summary>
    Public Class WindowWatcher

        Private ReadOnly mWindowName As String

        Public Sub New(window As Object)
            mWindowName = window.GetType().Name
        End Sub

        Public Sub UserClickedOk()
            TrackEvent("Ok")
        End Sub

        Public Sub UserClickedCancel()
            TrackEvent("Cancel")
        End Sub

        Public Sub TrackEvent(eventName As String)
            BRDebug.Append("Metrics: " & mWindowName & " " & eventName)
        End Sub

    End Class

End Class
