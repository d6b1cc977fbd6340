' Stand-in for the maker's profile list: each profile is a folder of settings files (ProfileStore).
Imports System.IO
Imports System.Windows

Public Class ProfileDescription

    <Flags>
    Public Enum LocationTypeFlags
        SoftwareAppName = 1
        [Shared] = 2
        LocalComputer = 4
    End Enum

    Public Property ProfileName As String

End Class

Public Class Profiles

    Private Shared ReadOnly Property SettingsFile As String
        Get
            Return Path.Combine(ProfileStore.RootFolder, "Profiles.txt")
        End Get
    End Property

    Public Shared Property IsMultiProfilesEnabled As Boolean
        Get
            Dim value As String = Nothing
            Return ProfileStore.ReadSettings(SettingsFile).TryGetValue("MultiProfiles", value) AndAlso CBool(value)
        End Get
        Set(value As Boolean)
            Dim values = ProfileStore.ReadSettings(SettingsFile)
            values("MultiProfiles") = value.ToString()
            ProfileStore.WriteSettings(SettingsFile, values)
        End Set
    End Property

    Public Shared Function ReadAllProfiles(locations As ProfileDescription.LocationTypeFlags) As List(Of ProfileDescription)
        If Not Directory.Exists(ProfileStore.ProfilesFolder) Then Return New List(Of ProfileDescription)
        Return Directory.GetDirectories(ProfileStore.ProfilesFolder).OrderBy(Function(f) f).Select(Function(f) New ProfileDescription With {.ProfileName = Path.GetFileName(f)}).ToList()
    End Function

End Class

Public Class SelectProfileParams
    Public Property SelectedProfileName As String = ""
    Public Property AllowEditing As Boolean
    Public Property ShowOkCancelButtons As Boolean = True
End Class

''' <summary>Plain stand-in for the maker's profile chooser: a list of the profiles.</summary>
Public Class SelectProfileWindow
    Inherits Window

    Public Shared Shadows Function Show(owner As FrameworkElement, locations As ProfileDescription.LocationTypeFlags, title As String, params As SelectProfileParams) As String
        Dim names = Profiles.ReadAllProfiles(locations).Select(Function(p) p.ProfileName)
        params.SelectedProfileName = SelectDatabaseWindow.Choose(New SelectProfileWindow, owner, title, names, params.SelectedProfileName)
        Return params.SelectedProfileName
    End Function

End Class
