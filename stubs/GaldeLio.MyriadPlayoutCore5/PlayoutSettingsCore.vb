' Stand-in for the maker's playout settings: the profile's start-up settings, kept in the profile's
' folder as a plain file (ProfileStore) and created with defaults where there are none yet.
Imports System.IO
Imports GaldeLio.Common5
Imports GaldeLio.MyriadDatabaseCore5
Imports GaldeLio.MyriadMediaEngineCore5

Public Class PlayoutSettingsCore

    Public Class StartupSettings
        Public Property AutoOpenDatabase As Boolean
        Public Property InitialDatabase As String = ""
        Public Property VideoRendererMode As CommonEnums.VideoRendererModeEnum
    End Class

    Private mSettingsFile As String

    Public ReadOnly Property Startup As New StartupSettings

    ''' <summary>Playout and AutoPlayer keep the same start-up settings for a profile.</summary>
    Public Sub New(softwareType As LocationInfo.SoftwareTypeEnum)
    End Sub

    Public Function LoadProfile(profileName As String, createIfMissing As Boolean) As Boolean
        mSettingsFile = Path.Combine(ProfileStore.ProfileFolder(profileName), "PlayoutSettings.txt")
        If Not File.Exists(mSettingsFile) Then Return createIfMissing AndAlso SaveProfile()
        Dim values = ProfileStore.ReadSettings(mSettingsFile)
        Dim value As String = Nothing
        If values.TryGetValue("AutoOpenDatabase", value) Then Startup.AutoOpenDatabase = CBool(value)
        If values.TryGetValue("InitialDatabase", value) Then Startup.InitialDatabase = value
        If values.TryGetValue("VideoRendererMode", value) Then Startup.VideoRendererMode = CType([Enum].Parse(GetType(CommonEnums.VideoRendererModeEnum), value), CommonEnums.VideoRendererModeEnum)
        Return True
    End Function

    Public Function SaveProfile() As Boolean
        ProfileStore.WriteSettings(mSettingsFile, New Dictionary(Of String, String) From {
            {"AutoOpenDatabase", Startup.AutoOpenDatabase.ToString()}, {"InitialDatabase", Startup.InitialDatabase},
            {"VideoRendererMode", Startup.VideoRendererMode.ToString()}})
        Return True
    End Function

End Class
