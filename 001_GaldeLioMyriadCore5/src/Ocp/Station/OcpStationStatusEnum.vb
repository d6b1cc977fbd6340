' Summarises a station's output status, from OK through partial to total failure or no outputs.
' Description attributes supply display text for the non-OK values.
Imports System.ComponentModel

Namespace Ocp.Station

    Public Enum OcpStationStatusEnum
        OK = 0

        <Description("Some pending")>
        SomePending = 1

        <Description("Some failed")>
        SomeFailed = 2

        <Description("All failed")>
        AllFailed = 3

        <Description("No Outputs")>
        NoOutputs = 4
    End Enum

End Namespace
