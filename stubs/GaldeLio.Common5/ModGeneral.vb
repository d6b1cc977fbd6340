' Stand-in for the maker's general helpers (GaldeLio.Common5.ModGeneral).
Imports System.IO
Imports System.Reflection

Public Enum TrimTimeParts
    ''' <summary>Minutes and seconds, with hours in front only when there are any.</summary>
    LMinsSecs
End Enum

Public Enum CheckDirectoryResultsEnum
    Valid
    IsEmpty
    InvalidPath
    ValidButMissing
End Enum

Public Module ModGeneral

    Public Function CheckFileExists(fileName As String) As Boolean
        Return Not String.IsNullOrWhiteSpace(fileName) AndAlso File.Exists(fileName)
    End Function

    ''' <summary>
    ''' The value after key and separator, up to the terminator (or the end), in a command line or
    ''' drag text; "" when the key is absent. With allowQuotes a value in double quotes may hold the
    ''' terminator. Example: ("/x /Profile=Studio /y", "/Profile", "=", False, " ", True) gives "Studio".
    ''' </summary>
    Public Function GetStringSection2(source As String, key As String, separator As String, caseSensitive As Boolean, terminator As String, allowQuotes As Boolean) As String
        If String.IsNullOrEmpty(source) Then Return ""
        Dim start As Integer = source.IndexOf(key & separator, If(caseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase))
        If start < 0 Then Return ""
        start += key.Length + separator.Length
        If allowQuotes AndAlso start < source.Length AndAlso source(start) = """"c Then
            Dim closing As Integer = source.IndexOf(""""c, start + 1)
            Return If(closing < 0, source.Substring(start + 1), source.Substring(start + 1, closing - start - 1))
        End If
        Dim finish As Integer = source.IndexOf(terminator, start, StringComparison.Ordinal)
        Return If(finish < 0, source.Substring(start), source.Substring(start, finish - start))
    End Function

    Public Function RoundUpToSecond(time As TimeSpan) As TimeSpan
        Return TimeSpan.FromTicks(CLng(Math.Ceiling(time.Ticks / TimeSpan.TicksPerSecond)) * TimeSpan.TicksPerSecond)
    End Function

    Public Function TrimmedTime(time As TimeSpan, parts As TrimTimeParts) As String
        Dim sign As String = If(time < TimeSpan.Zero, "-", "")
        time = time.Duration()
        If time.TotalHours >= 1 Then Return sign & String.Format("{0}:{1:mm\:ss}", Math.Floor(time.TotalHours), time)
        Return sign & String.Format("{0}:{1:ss}", time.Minutes, time)
    End Function

    Public Function Max(first As TimeSpan, second As TimeSpan) As TimeSpan
        Return If(first > second, first, second)
    End Function

    Public Function CheckAvailableSystemDiskSpace(minimumBytes As Long, silent As Boolean) As Boolean
        Dim systemRoot As String = Path.GetPathRoot(Environment.GetFolderPath(Environment.SpecialFolder.System))
        If String.IsNullOrEmpty(systemRoot) Then systemRoot = Path.GetPathRoot(Path.GetTempPath())
        Dim free As Long = New DriveInfo(systemRoot).AvailableFreeSpace
        If free >= minimumBytes Then Return True
        If Not silent Then MsgBox(String.Format("There is not enough free space on the system disk ({0:N0} MB free, {1:N0} MB needed).", free \ 1048576, minimumBytes \ 1048576), MsgBoxStyle.Exclamation)
        Return False
    End Function

    Public Function GetApplicationInformationalVersion(includeRevision As Boolean) As String
        Dim entry As Assembly = If(Assembly.GetEntryAssembly(), Assembly.GetCallingAssembly())
        Dim info = entry.GetCustomAttribute(Of AssemblyInformationalVersionAttribute)()
        Dim version As String = If(info IsNot Nothing, info.InformationalVersion, entry.GetName().Version.ToString())
        Return If(includeRevision, version, version.Split("+"c)(0))
    End Function

    Public Function CheckDirectoryIsValid(directoryName As String, allowNetworkPaths As Boolean, allowMissing As Boolean) As CheckDirectoryResultsEnum
        If String.IsNullOrWhiteSpace(directoryName) Then Return CheckDirectoryResultsEnum.IsEmpty
        If Not Path.IsPathRooted(directoryName) OrElse (directoryName.StartsWith("\\") AndAlso Not allowNetworkPaths) Then Return CheckDirectoryResultsEnum.InvalidPath
        If Directory.Exists(directoryName) Then Return CheckDirectoryResultsEnum.Valid
        Return If(allowMissing, CheckDirectoryResultsEnum.ValidButMissing, CheckDirectoryResultsEnum.InvalidPath)
    End Function

End Module
