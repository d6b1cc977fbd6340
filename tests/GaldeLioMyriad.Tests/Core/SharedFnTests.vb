Option Strict On
Option Explicit On

Imports GaldeLio.MyriadCore5.Connections
Imports Xunit

Namespace Core

    Public Class SharedFnTests

        <Theory>
        <InlineData("srv", 9180, False, "http://srv:9180/BrMyriadPlayout/v5")>
        <InlineData("srv:8080", 9180, False, "http://srv:8080/BrMyriadPlayout/v5")>
        <InlineData("srv/Studio1", 9180, False, "http://srv:9180/BrMyriadPlayout/v5/Studio1")>
        <InlineData("srv", 443, True, "https://srv:443/BrMyriadPlayout/v5")>
        <InlineData("  ", 9180, False, Nothing)>
        <InlineData(Nothing, 9180, False, Nothing)>
        Public Sub PlayoutServiceAddressAddsPortSuffixAndScheme(host As String, port As Integer, useSsl As Boolean, expected As String)
            ' A bare host gets the port, while a host with its own port keeps it. A path after the
            ' host moves behind /BrMyriadPlayout/v5, SSL switches the scheme to https, and a blank
            ' or Nothing host gives Nothing.
            Assert.Equal(expected, GetPlayoutServiceAddress(host, port, useSsl))
        End Sub

        <Fact>
        Public Sub EndpointAndRemoteEditAddressesUseTheirOwnForms()
            Assert.Equal("https://srv:9180/BrMyriadPlayout/v5/api/", GetPlayoutOpenApiEndpoint("srv", 9180, True))
            ' With Nothing as the host only "/api/" remains, whereas the service address above
            ' comes back as Nothing.
            Assert.Equal("/api/", GetPlayoutOpenApiEndpoint(Nothing, 9180, False))

            ' The remote edit address is always https, and a port written in the host wins over
            ' the default 8443.
            Assert.Equal("https://res:8443/MyriadRES5", GetRemoteEditServerServiceAddress("res", 8443))
            Assert.Equal("https://res:9000/MyriadRES5", GetRemoteEditServerServiceAddress("res:9000", 8443))
        End Sub

        <Theory>
        <InlineData(0, "0", "0")>
        <InlineData(-1, "S", "-1")>
        Public Sub NegativeStationIdMapsToSExceptForSplitManager(stationId As Integer, mapped As String, splitManager As String)
            ' -1 becomes "S" in media engine and station group names, with the flag choosing
            ' between MEC and ME. The split manager name keeps "-1".
            Assert.Equal("MEC:" & mapped, GetMediaEngineGroupName(stationId, True))
            Assert.Equal("ME:" & mapped, GetMediaEngineGroupName(stationId, False))
            Assert.Equal("ST:" & mapped, GetStationGroupName(stationId))
            Assert.Equal("SM:" & splitManager, GetSplitManagerGroupName(stationId))
        End Sub

    End Class

End Namespace
