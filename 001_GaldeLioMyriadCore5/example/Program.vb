Option Strict On
Option Explicit On

Imports GaldeLio.MyriadCore5.Connections
Imports GaldeLio.MyriadCore5.Connections.Responses
Imports GaldeLio.MyriadCore5.Splits

''' <summary>
''' Prints a few values computed by the GaldeLio.MyriadCore5 library.
''' </summary>
Module Program

    Sub Main()
        ' Service addresses: the default port is appended because the host carries none.
        Console.WriteLine("Playout address:  " & GetPlayoutServiceAddress("studio-pc", DEFAULT_HTTP_PORT, False))
        Console.WriteLine("OpenAPI endpoint: " & GetPlayoutOpenApiEndpoint("studio-pc", DEFAULT_HTTP_PORT, False))

        ' Group names: a negative station id maps to "S".
        Console.WriteLine("Media engine group (station 3, rapid): " & GetMediaEngineGroupName(3, True))
        Console.WriteLine("Media engine group (station -1):       " & GetMediaEngineGroupName(-1, False))

        ' Result wrappers print their value followed by any fail message.
        Dim connect As New ObjectResult(Of ConnectResultEnum)(ConnectResultEnum.NoOpenStation, "Open a station first")
        Console.WriteLine("Connect result:   " & connect.ToString())
        Console.WriteLine("Boolean result:   " & New BooleanResult(False, "No media").ToString())

        ' A split group with no priority length falls back to its longest length.
        Dim group As New SplitGroup(1) With {.GroupTitle = "News", .LongestLength = TimeSpan.FromSeconds(45)}
        Console.WriteLine("Split group effective length: " & group.EffectiveLength.ToString())
    End Sub

End Module
