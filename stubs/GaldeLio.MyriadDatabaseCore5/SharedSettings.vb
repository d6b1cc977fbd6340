' Stand-in for the maker's shared settings: a profile's file locations and SQL server, kept in the
' profile's folder as a plain file (ProfileStore); a profile that does not exist yet is created with
' default locations. The SQL server of the stand-in database is a folder.
Imports System.IO
Imports GaldeLio.Common5
Imports GaldeLio.MyriadMediaEngineCore5

Public Class SqlConnectionSettings

    Public Enum SettingsModeEnum
        Simple
        Advanced
    End Enum

    Public Property ServerNameInstance As String = ""
    Public Property SettingsMode As SettingsModeEnum
    Public Property ConnectionString As String = ""

    Public ReadOnly Property Description As String
        Get
            Return ServerNameInstance
        End Get
    End Property

    Public Sub UpdateConnectionString()
        ConnectionString = "Data Source=" & ServerNameInstance & ";Integrated Security=True"
    End Sub

    Public Function TestServerConnection(Optional timeoutSeconds As Integer = 10, Optional silent As Boolean = False) As Boolean
        Return Directory.Exists(ServerNameInstance)
    End Function

End Class

Public Class SharedSettings

    <Flags>
    Public Enum LoadProfileReportingLevelFlags
        None = 0
        CriticalErrors = 1
        ShowLoadProfileErrors = 2
        ShowLoadProfileWarnings = 4
        ShowChangesMadeByLoadProfile = 8
        AllErrors = CriticalErrors Or ShowLoadProfileErrors Or ShowLoadProfileWarnings
    End Enum

    Public Enum LoadSettingsResultEnum
        Success
        SuccessAfterLoadProfileImportedSuccessfully
        SuccessAfterLoadProfileCreatedNewDefaultProfile
        Failed
        Cancelled
    End Enum

    Public Class MediaLocation
        Public Property Path As String
    End Class

    Public Class FileLocationsClass
        Public Property Data As String = ""
        Public Property Media As String = ""
        Public ReadOnly Property AdditionalMediaLocations As New List(Of MediaLocation)
        Public ReadOnly Property SqlConnectionSettings As New SqlConnectionSettings

        ''' <summary>The AutoPlayer's folder, under the profile's data folder.</summary>
        Public ReadOnly Property AutoPlayer As String
            Get
                Return Path.Combine(Data, "AutoPlayer")
            End Get
        End Property
    End Class

    Public ReadOnly Property FileLocations As New FileLocationsClass
    Public Property ProfileName As String = ""
    Public Property LocationId As Integer

    Private ReadOnly Property SettingsFile As String
        Get
            Return Path.Combine(ProfileStore.ProfileFolder(ProfileName), "SharedSettings.txt")
        End Get
    End Property

    Public Function LoadProfile(profileName As String, createIfMissing As Boolean, reporting As LoadProfileReportingLevelFlags) As LoadSettingsResultEnum
        Me.ProfileName = profileName
        If Not File.Exists(SettingsFile) Then
            If Not createIfMissing Then Return LoadSettingsResultEnum.Failed
            FileLocations.Data = MediaEngCoreShared.FindDataLocation(True)
            FileLocations.Media = Path.Combine(FileLocations.Data, "Media")
            FileLocations.SqlConnectionSettings.ServerNameInstance = Path.Combine(FileLocations.Data, "Databases")
            FileLocations.SqlConnectionSettings.UpdateConnectionString()
            Return If(SaveProfile(), LoadSettingsResultEnum.SuccessAfterLoadProfileCreatedNewDefaultProfile, LoadSettingsResultEnum.Failed)
        End If
        Dim values = ProfileStore.ReadSettings(SettingsFile)
        With FileLocations
            .Data = If(values.ContainsKey("Data"), values("Data"), "")
            .Media = If(values.ContainsKey("Media"), values("Media"), "")
            .SqlConnectionSettings.ServerNameInstance = If(values.ContainsKey("SqlServer"), values("SqlServer"), "")
            .SqlConnectionSettings.UpdateConnectionString()
        End With
        Return ValidateSettings(reporting)
    End Function

    ''' <summary>Failed while the data folder is missing.</summary>
    Public Function ValidateSettings(reporting As LoadProfileReportingLevelFlags) As LoadSettingsResultEnum
        Return If(Directory.Exists(FileLocations.Data), LoadSettingsResultEnum.Success, LoadSettingsResultEnum.Failed)
    End Function

    Public Function SaveProfile() As Boolean
        ProfileStore.WriteSettings(SettingsFile, New Dictionary(Of String, String) From {
            {"Data", FileLocations.Data}, {"Media", FileLocations.Media}, {"SqlServer", FileLocations.SqlConnectionSettings.ServerNameInstance}})
        Return True
    End Function

    ''' <summary>Where an older version kept this profile's data and media; Nothing, as no older version is installed here.</summary>
    Public Function GetLegacyMyriadDataLocation(profileName As String) As Tuple(Of String, String)
        Return Nothing
    End Function

End Class
