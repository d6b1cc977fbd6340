' Lists the outcome codes returned inside ObjectResult by the playout connection calls. Ok is zero
' and Cancelled is the highest code, 65535.
Namespace Connections.Responses

    Public Enum ConnectResultEnum
        Ok = 0
        Retrying = 1

        CommunicationError = 108

        InvalidParameter = 111

        InternalError = 114

        NetworkAddressNotFound = 201

        ApplicationPermissionDenied = 501
        UserPermissionDenied = 502

        NoOpenDatabase = 1001
        NoOpenStation = 1101
        StationFeatureNotEnabled = 1105
        StationHasNoController = 1111

        Cancelled = 65535
    End Enum

End Namespace
