' Builds service base addresses and notification group names from a host, a port and an SSL flag.
' Most address functions return Nothing for a blank host, append the given port only when the host
' has no colon, and then join scheme, host and a fixed versioned base path. The endpoint functions
' add an API suffix to those addresses. The group-name functions turn a station id into a short
' prefixed key.
Option Explicit On

Imports System.Globalization

Namespace Connections
    Public Module SharedFn

        Public Const DEFAULT_HTTP_PORT As Integer = 9180

        ''' <summary>
        ''' Fixed base paths for the services whose addresses take no extra segment; read-only
        ''' properties below expose them.
        ''' </summary>
        Private _PlayoutLocalSyncServiceBasePath As String = "BrMyriadPlayoutLocalSync/v5"
        Private _OcpServiceBasePath As String = "BrMyriadOcp/v5"

        Private _MediaEngineHostServiceBasePath As String = "BrMyriadMediaEngineHost/v5"

        Private _RemoteEditServerBasePath As String = "/MyriadRES5"


        ''' <summary>
        ''' Adds "/suffix" only for non-blank input, so "alt" gives "BrMyriadPlayout/v5/alt", while
        ''' Nothing or spaces give "BrMyriadPlayout/v5".
        ''' </summary>
        Public Function GetPlayoutServiceBasePath(optionalSuffix As String) As String

            Dim basePath As String = "BrMyriadPlayout/v5"

            If Not String.IsNullOrWhiteSpace(optionalSuffix) Then basePath &= String.Format("/{0}", optionalSuffix)
            Return basePath

        End Function

        Public Function GetPlayoutEngineServiceBasePath(engineReference As String) As String

            Dim basePath As String = "BrMyriadPlayoutEngine/v5"

            If Not String.IsNullOrWhiteSpace(engineReference) Then basePath &= String.Format("/{0}", engineReference)
            Return basePath

        End Function

        ''' <summary>
        ''' A host written as "srv/alt" is split at the slash: the first segment becomes the host
        ''' and the second becomes the base-path suffix, and any further segments are dropped. With
        ''' port 5000 this yields host "srv:5000" and path "BrMyriadPlayout/v5/alt".
        ''' </summary>
        Public Function GetPlayoutServiceAddress(serverAddress As String, serverTcpPort As Integer, useSsl As Boolean) As String

            If String.IsNullOrWhiteSpace(serverAddress) Then Return Nothing

            Dim basePathOverride As String = Nothing

            ' The split runs before the port check, so in "srv:81/alt" the port 81 is kept and
            ' serverTcpPort is ignored.
            If serverAddress.Contains("/") Then
                Dim parts As String() = serverAddress.Split(New Char() {"/"c})
                serverAddress = parts(0)
                basePathOverride = parts(1)
            End If


            'Add port if required

            If Not serverAddress.Contains(":") Then
                ' Any colon counts as a port already present, so an IPv6 literal also skips this
                ' step.
                serverAddress &= String.Format(":{0}", serverTcpPort.ToString(CultureInfo.InvariantCulture))
            End If

            Return String.Format("http{0}://{1}/{2}", If(useSsl, "s", ""), serverAddress, GetPlayoutServiceBasePath(basePathOverride))

        End Function

        ''' <summary>
        ''' No slash splitting here; a non-blank engineReference becomes the final path segment.
        ''' </summary>
        Public Function GetPlayoutEngineServiceAddress(engineReference As String, serverAddress As String, serverTcpPort As Integer, useSsl As Boolean) As String

            If String.IsNullOrWhiteSpace(serverAddress) Then Return Nothing

            'Add port if required

            If Not serverAddress.Contains(":") Then
                serverAddress &= String.Format(":{0}", serverTcpPort.ToString(CultureInfo.InvariantCulture))
            End If

            Return String.Format("http{0}://{1}/{2}", If(useSsl, "s", ""), serverAddress, GetPlayoutEngineServiceBasePath(engineReference))

        End Function

        ''' <summary>
        ''' For a blank serverAddress the inner call returns Nothing, which &amp; treats as empty,
        ''' so the result is "/api/" rather than Nothing.
        ''' </summary>
        Public Function GetPlayoutOpenApiEndpoint(serverAddress As String, serverTcpPort As Integer, useSsl As Boolean) As String
            Return GetPlayoutServiceAddress(serverAddress, serverTcpPort, useSsl) & "/api/"
        End Function

        Public Function GetPlayoutEngineOpenApiEndpoint(engineReference As String, serverAddress As String, serverTcpPort As Integer, useSsl As Boolean) As String
            Return GetPlayoutEngineServiceAddress(engineReference, serverAddress, serverTcpPort, useSsl) & "/api/"
        End Function

        Public ReadOnly Property PlayoutLocalSyncServiceBasePath As String
            Get
                Return _PlayoutLocalSyncServiceBasePath
            End Get
        End Property

        Public Function GetPlayoutLocalSyncServiceAddress(serverAddress As String, serverTcpPort As Integer, useSsl As Boolean) As String

            If String.IsNullOrWhiteSpace(serverAddress) Then Return Nothing

            'Add port if required

            If Not serverAddress.Contains(":") Then
                serverAddress &= String.Format(":{0}", serverTcpPort.ToString(CultureInfo.InvariantCulture))
            End If

            Return String.Format("http{0}://{1}/{2}", If(useSsl, "s", ""), serverAddress, PlayoutLocalSyncServiceBasePath)

        End Function

        Public ReadOnly Property OcpServiceBasePath As String
            Get
                Return _OcpServiceBasePath
            End Get
        End Property

        Public Function GetOcpServiceAddress(serverAddress As String, serverTcpPort As Integer, useSsl As Boolean) As String

            If String.IsNullOrWhiteSpace(serverAddress) Then Return Nothing

            'Add port if required

            If Not serverAddress.Contains(":") Then
                serverAddress &= String.Format(":{0}", serverTcpPort.ToString(CultureInfo.InvariantCulture))
            End If

            Return String.Format("http{0}://{1}/{2}", If(useSsl, "s", ""), serverAddress, OcpServiceBasePath)

        End Function

        Public Function GetOcpServiceApiEndpoint(serverAddress As String, serverTcpPort As Integer, useSsl As Boolean) As String
            ' The OcpManager path is appended the same way, so a blank address gives
            ' "/api/OcpManager/".
            Return GetOcpServiceAddress(serverAddress, serverTcpPort, useSsl) & "/api/OcpManager/"
        End Function

        Public ReadOnly Property MediaEngineHostServiceBasePath As String
            Get
                Return _MediaEngineHostServiceBasePath
            End Get
        End Property

        Public Function GetMediaEngineServiceAddress(serverAddress As String, serverTcpPort As Integer, useSsl As Boolean) As String

            If String.IsNullOrWhiteSpace(serverAddress) Then Return Nothing

            'Add port if required

            If Not serverAddress.Contains(":") Then
                serverAddress &= String.Format(":{0}", serverTcpPort.ToString(CultureInfo.InvariantCulture))
            End If

            Return String.Format("http{0}://{1}/{2}", If(useSsl, "s", ""), serverAddress, MediaEngineHostServiceBasePath)

        End Function

        ''' <summary>
        ''' Always uses https and never returns Nothing. serverAddress must not be Nothing, because
        ''' Contains is called on it without a blank check. The base path starts with a slash, so
        ''' "srv" with port 443 gives host "srv:443" followed directly by "/MyriadRES5".
        ''' </summary>
        Public Function GetRemoteEditServerServiceAddress(serverAddress As String, serverTcpPort As Integer) As String

            'Add port if required
            If Not serverAddress.Contains(":") Then
                serverAddress &= String.Format(":{0}", serverTcpPort.ToString())
            End If

            Return String.Format("https://{0}{1}", serverAddress, RemoteEditServerBasePath)
        End Function

        Public ReadOnly Property RemoteEditServerBasePath As String
            Get
                Return _RemoteEditServerBasePath
            End Get
        End Property

        ''' <summary>
        ''' Rapid updates select "MEC:", otherwise "ME:", and a negative id is written as "S". Id 4
        ''' with rapid updates gives "MEC:4"; -1 without them gives "ME:S".
        ''' </summary>
        Public Function GetMediaEngineGroupName(stationId As Integer, rapidPositionUpdates As Boolean) As String
            If rapidPositionUpdates Then
                Return "MEC:" & If(stationId >= 0, stationId.ToString(CultureInfo.InvariantCulture), "S")
            Else
                Return "ME:" & If(stationId >= 0, stationId.ToString(CultureInfo.InvariantCulture), "S")
            End If
        End Function

        Public Function GetStationGroupName(stationId As Integer) As String
            Return "ST:" & If(stationId >= 0, stationId.ToString(CultureInfo.InvariantCulture), "S")
        End Function

        ''' <summary>
        ''' Unlike the station and media engine names, neither split name maps negative ids, so -1
        ''' gives "SM:-1".
        ''' </summary>
        Public Function GetSplitManagerGroupName(stationId As Integer) As String
            Return "SM:" & stationId.ToString(CultureInfo.InvariantCulture)
        End Function

        Public Function GetSplitPlayerGroupName(stationId As Integer) As String
            Return "SP:" & stationId.ToString(CultureInfo.InvariantCulture)
        End Function

    End Module
End Namespace
