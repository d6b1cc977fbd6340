' Stand-in for the maker's media engine: it collects a play log for each item its players played and
' hands each over once; its settings are kept per profile in a plain file.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Threading
Imports GaldeLio.Common5
Imports GaldeLio.MyriadMediaEngineCore5.PlayHistory

Public Class MediaEngine

    Public Enum PlayerTypeEnum
        MultiChannel_ActiveX
    End Enum

    Public Class NewPlayLogsAvailableEventArgs
        Inherits EventArgs
    End Class

    Public Event NewPlayLogsAvailableEvent(sender As MediaEngine, e As NewPlayLogsAvailableEventArgs)

    ''' <summary>The engine initialised last; its players report their plays to it.</summary>
    Friend Shared Current As MediaEngine

    Private ReadOnly mPlayLogs As New List(Of PlayLogItem)
    Private ReadOnly mSettings As MediaEngineSettings

    Public Sub New(dispatcher As Dispatcher, settings As MediaEngineSettings, createPlayers As Boolean)
        mSettings = settings
    End Sub

    Public Function InitialiseEngineAsync(profileName As String, productId As Integer) As Task(Of Boolean)
        Current = Me
        Return Task.FromResult(mSettings IsNot Nothing)
    End Function

    Public Async Function TerminatePlayersAsync() As Task
        Await MediaPlayerLocal.TerminateAllAsync()
        If Current Is Me Then Current = Nothing
    End Function

    ''' <summary>The logs not handed over yet; with clear they are not handed over again.</summary>
    Public Function GetPlayLogs(clear As Boolean) As List(Of PlayLogItem)
        SyncLock mPlayLogs
            Dim logs As List(Of PlayLogItem) = mPlayLogs.ToList()
            If clear Then mPlayLogs.Clear()
            Return logs
        End SyncLock
    End Function

    Friend Sub AddPlayLog(item As PlayLogItem)
        SyncLock mPlayLogs
            mPlayLogs.Add(item)
        End SyncLock
        RaiseEvent NewPlayLogsAvailableEvent(Me, New NewPlayLogsAvailableEventArgs)
    End Sub

End Class

Public Class MediaEngineSettings

    Public Enum LoadProfileAppTypeEnum
        AutoPlayer
    End Enum

    Public Class PlayerSettings
        Public Property OutputDevice As String = "Default"
    End Class

    Public ReadOnly Property Players As New Dictionary(Of Integer, PlayerSettings) From {{1, New PlayerSettings}}
    Public Property SmoothStream As New SmoothStream5.SmoothStreamSettings

    ''' <summary>Reads the profile's engine settings, writing the defaults where there are none yet.</summary>
    Public Function LoadProfile(appType As LoadProfileAppTypeEnum, profileName As String, settingsFolder As String, silent As Boolean) As Boolean
        Dim fileName As String = Path.Combine(ProfileStore.ProfileFolder(profileName), "MediaEngineSettings.txt")
        Dim values = ProfileStore.ReadSettings(fileName)
        Dim device As String = Nothing
        If values.TryGetValue("Player1.OutputDevice", device) Then
            Players(1).OutputDevice = device
        Else
            values("Player1.OutputDevice") = Players(1).OutputDevice
            ProfileStore.WriteSettings(fileName, values)
        End If
        Return True
    End Function

End Class

Public Class CommonEnums
    Public Enum VideoRendererModeEnum
        <Description("Automatic")> Automatic = 0
        <Description("Enhanced Video Renderer")> EnhancedVideoRenderer = 1
        <Description("Video Mixing Renderer 9")> VideoMixingRenderer9 = 2
    End Enum
End Class

Public Class MediaEngCoreShared
    ''' <summary>The default data folder of a new profile.</summary>
    Public Shared Function FindDataLocation(create As Boolean) As String
        Dim folder As String = Path.Combine(ProfileStore.RootFolder, "Data")
        If create Then Directory.CreateDirectory(folder)
        Return folder
    End Function
End Class

''' <summary>The media players' time display timer.</summary>
Public Module MediaEngineTimer

    Public Const cMediaPlayerTimerUpdateInterval As Integer = 100

    Public Sub Timer_Timer(sender As Object, e As EventArgs)
        MediaPlayerLocal.TickAll()
    End Sub

End Module

Namespace PlayHistory

    Public Class PlayLogItem

        <Flags>
        Public Enum OnAirModeFlags
            None = 0
            Automation = 1
        End Enum

        Public Property MediaId As Integer
        Public Property ItemTitle As String
        Public Property ArtistNames As String
        Public Property PlayedDateTimeUtc As Date
        Public Property PlayedLength As TimeSpan
        Public Property PlayedLocationId As Integer
        Public Property OnAirMode As OnAirModeFlags

    End Class

End Namespace

Namespace Global.GaldeLio.Multimedia5
    Public Class AudioPlayer
        Public Class PositionChangedEventArgs
            Inherits EventArgs
            Public Property Position As TimeSpan
        End Class
    End Class
End Namespace

Namespace Global.GaldeLio.SmoothStream5
    Public Class SmoothStreamSettings
    End Class
End Namespace

Namespace Global.Microsoft.VisualBasic
    ''' <summary>Raises Elapsed every Interval milliseconds while Enabled.</summary>
    Public Class MsTimerNative
        Public Event Elapsed(sender As Object, e As EventArgs)

        Private ReadOnly mTimer As Threading.Timer
        Private mEnabled As Boolean

        Public Sub New()
            mTimer = New Threading.Timer(Sub() RaiseEvent Elapsed(Me, EventArgs.Empty))
        End Sub

        Public Property Interval As Integer = 100

        Public Property Enabled As Boolean
            Get
                Return mEnabled
            End Get
            Set(value As Boolean)
                mEnabled = value
                mTimer.Change(If(value, Interval, Threading.Timeout.Infinite), If(value, Interval, Threading.Timeout.Infinite))
            End Set
        End Property
    End Class
End Namespace
