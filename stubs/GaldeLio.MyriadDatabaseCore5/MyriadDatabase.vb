' Stand-in for the maker's database: no SQL Server is here, so the server is a folder named by the
' connection string's Data Source, and each database is a sub-folder of it holding plain files:
'   Media.txt       one media item a line: id, title, artists, length in seconds, picture (tab-separated;
'                   a relative picture path is taken from the database folder)
'   PlayLog.txt     one line appended for each play log
'   Locations.txt   the location id given to each machine and profile
'   Station.txt     station settings ("PlayerFadeDuration=<seconds>", default 3)
Imports System.Data.SqlClient
Imports System.IO
Imports GaldeLio.Common5
Imports GaldeLio.MyriadMediaEngineCore5
Imports GaldeLio.MyriadMediaEngineCore5.PlayHistory

Public Class LocationInfo
    Public Enum SoftwareTypeEnum
        Playout = 1
        AutoPlayer = 2
    End Enum
End Class

Public Class MyriadDatabase

    Private mFolder As String

    Public ReadOnly Property FileLocations As SharedSettings.FileLocationsClass
    Public Property LocationId As Integer
    Public ReadOnly Property Media As MediaTable
    Public ReadOnly Property PlayLog As PlayLogTable

    Public Sub New(owner As Object, fileLocations As SharedSettings.FileLocationsClass)
        Me.FileLocations = fileLocations
        Media = New MediaTable(Me)
        PlayLog = New PlayLogTable(Me)
    End Sub

    ''' <summary>False when the server folder holds no such database.</summary>
    Public Function OpenDatabaseAsync(databaseName As String, connectionString As String, showErrors As Boolean, readOnlyMode As Boolean) As Task(Of Boolean)
        Dim folder As String = Path.Combine(New SqlConnectionStringBuilder(connectionString).DataSource, databaseName)
        If Not Directory.Exists(folder) Then Return Task.FromResult(False)
        mFolder = folder
        Return Task.FromResult(True)
    End Function

    Public Sub CloseDatabase()
        mFolder = Nothing
    End Sub

    Friend Function DatabaseFile(fileName As String) As String
        If mFolder Is Nothing Then Throw New InvalidOperationException("No database is open.")
        Return Path.Combine(mFolder, fileName)
    End Function

    ''' <summary>The id kept for this machine and profile; a new machine or profile gets the next free id.</summary>
    Public Function GetLocationId(machineName As String, softwareType As LocationInfo.SoftwareTypeEnum, version As String, profileName As String, silent As Boolean) As Integer
        Dim fileName As String = DatabaseFile("Locations.txt")
        Dim rows = If(File.Exists(fileName), File.ReadAllLines(fileName), {}).Select(Function(l) l.Split(ControlChars.Tab)).ToList()
        Dim known = rows.FirstOrDefault(Function(r) String.Equals(r(1), machineName, StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(r(2), profileName, StringComparison.OrdinalIgnoreCase))
        If known IsNot Nothing Then Return CInt(known(0))
        Dim id As Integer = If(rows.Count = 0, 1, rows.Max(Function(r) CInt(r(0))) + 1)
        File.AppendAllLines(fileName, {String.Join(ControlChars.Tab, id, machineName, profileName, softwareType, version)})
        Return id
    End Function

    Public Function GetSharedPlayoutLog(stationId As Integer, silent As Boolean) As SharedPlayoutLog
        Dim seconds As String = Nothing
        Dim log As New SharedPlayoutLog
        If ProfileStore.ReadSettings(DatabaseFile("Station.txt")).TryGetValue("PlayerFadeDuration", seconds) Then
            log.StationSettings.Qae.PlayerFadeDuration = TimeSpan.FromSeconds(Val(seconds))
        End If
        Return log
    End Function

End Class

Public Class SharedPlayoutLog
    Public ReadOnly Property StationSettings As New StationSettings
End Class

Public Class StationSettings
    Public ReadOnly Property Qae As New QaeSettings
End Class

Public Class QaeSettings
    Public Property PlayerFadeDuration As TimeSpan = TimeSpan.FromSeconds(3)
End Class

Public Class MediaTable

    Private ReadOnly mDatabase As MyriadDatabase

    Friend Sub New(database As MyriadDatabase)
        mDatabase = database
    End Sub

    Private Function ReadRow(mediaId As Integer) As String()
        Dim fileName As String = mDatabase.DatabaseFile("Media.txt")
        If Not File.Exists(fileName) Then Return Nothing
        Return File.ReadLines(fileName).Select(Function(l) l.Split(ControlChars.Tab)).FirstOrDefault(Function(r) r.Length >= 4 AndAlso Val(r(0)) = mediaId)
    End Function

    ''' <summary>Nothing for an id the media list does not hold.</summary>
    Public Function ReadItem(mediaId As Integer, silent As Boolean) As MediaItem
        Dim row As String() = ReadRow(mediaId)
        If row Is Nothing Then Return Nothing
        Dim item As New MediaItem With {.MediaId = mediaId, .ItemTitle = row(1), .ArtistNames = row(2)}
        item.MediaLength.Length = TimeSpan.FromSeconds(Val(row(3)))
        item.SetImageLocations(Images(row))
        Return item
    End Function

    Public Function ReadItem(mediaId As Integer, stationId As Integer, additionalInfo As MediaItem.AdditionalInfoEnum, readImages As Boolean, silent As Boolean) As MediaItem
        Return ReadItem(mediaId, silent)
    End Function

    Public Function ReadItemImages(mediaId As Integer, silent As Boolean) As List(Of ImageLocation)
        Dim row As String() = ReadRow(mediaId)
        Return If(row Is Nothing, New List(Of ImageLocation), Images(row))
    End Function

    Private Function Images(row As String()) As List(Of ImageLocation)
        If row.Length < 5 OrElse String.IsNullOrWhiteSpace(row(4)) Then Return New List(Of ImageLocation)
        Dim picture As String = Path.Combine(Path.GetDirectoryName(mDatabase.DatabaseFile("Media.txt")), row(4))
        Return New List(Of ImageLocation) From {New ImageLocation With {.Location = picture, .MediumThumbnailLocation = picture}}
    End Function

End Class

Public Class PlayLogTable

    Private ReadOnly mDatabase As MyriadDatabase

    Friend Sub New(database As MyriadDatabase)
        mDatabase = database
    End Sub

    ''' <summary>Appends the play: UTC start, location id, on-air mode, media id, title, artists, seconds played.</summary>
    Public Function AddPlayLogAsync(item As PlayLogItem, silent As Boolean) As Task(Of Boolean)
        SyncLock Me
            File.AppendAllLines(mDatabase.DatabaseFile("PlayLog.txt"), {String.Join(ControlChars.Tab, item.PlayedDateTimeUtc.ToString("o"), item.PlayedLocationId, item.OnAirMode, item.MediaId, item.ItemTitle, item.ArtistNames, CInt(item.PlayedLength.TotalSeconds))})
        End SyncLock
        Return Task.FromResult(True)
    End Function

End Class
