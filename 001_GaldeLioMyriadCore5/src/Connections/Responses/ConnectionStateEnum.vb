' Lists connection lifecycle states, numbered implicitly from zero starting with Closed.
Namespace Connections.Responses

    Public Enum ConnectionStateEnum
        Closed
        Connecting
        Retrying
        Connected
        Faulted
    End Enum

End Namespace
