' Enumerates the kinds of connection that can be made, with Unknown as zero.
Imports System.ComponentModel

Namespace Connections

    Public Enum ConnectionTypeEnum
        Unknown = 0
        BREncoder1 = 1
        MyriadSplits = 2

        MyriadOCP4 = 3

        <Description("OCP")>
        MyriadOCP5 = 4
    End Enum

End Namespace
