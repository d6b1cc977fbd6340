' Declares how to open and close a database and a station, and how to connect to or disconnect
' from playout. Most of these operations are asynchronous and return wrapped results.
Namespace Connections.Responses.RES

    Public Interface IConnectionBase

#Region "Service Connection Management"

        Function OpenDatabase(dbName As String) As Task(Of BooleanResult)

        Function OpenStation(stationId As Integer) As BooleanResult

        Sub CloseStation()

        Sub CloseDatabase()

#End Region

#Region "Playout Connection Management"

        ''' <summary>
        ''' The result carries a ConnectResultEnum, so a caller learns the specific reason a
        ''' connection failed or was retried rather than just a yes or no.
        ''' </summary>
        Function ConnectToPlayout(locationId As Integer) As Task(Of ObjectResult(Of ConnectResultEnum))

        Function ConnectToOnAirPlayout() As Task(Of ObjectResult(Of ConnectResultEnum))

        Function DisconnectFromPlayout() As Task(Of BooleanResult)

#End Region

    End Interface

End Namespace
