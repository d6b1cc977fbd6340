' Separates the primary data location from a local cache; Primary is zero.
Namespace DataLocations

    Public Enum LocationTypeEnum

        Primary = 0
        LocalCache

    End Enum

End Namespace
