' Shared by the stand-ins (not called by the program): where profiles, their settings files and the
' default data location live, and how a settings file ("Name=Value" lines) is read and written.
Imports System.IO

Public Module ProfileStore

    Public ReadOnly Property RootFolder As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "GaldeLio", "Myriad5")
        End Get
    End Property

    Public ReadOnly Property ProfilesFolder As String
        Get
            Return Path.Combine(RootFolder, "Profiles")
        End Get
    End Property

    Public Function ProfileFolder(profileName As String) As String
        Return Path.Combine(ProfilesFolder, profileName)
    End Function

    Public Function ReadSettings(fileName As String) As Dictionary(Of String, String)
        Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        If File.Exists(fileName) Then
            For Each line As String In File.ReadAllLines(fileName)
                Dim separator As Integer = line.IndexOf("="c)
                If separator > 0 Then values(line.Substring(0, separator).Trim()) = line.Substring(separator + 1)
            Next
        End If
        Return values
    End Function

    Public Sub WriteSettings(fileName As String, values As Dictionary(Of String, String))
        Directory.CreateDirectory(Path.GetDirectoryName(fileName))
        File.WriteAllLines(fileName, values.Select(Function(kv) kv.Key & "=" & kv.Value))
    End Sub

End Module
