' Selects how media is transferred: either the original or one of two compressed forms.
Namespace Media

    Public Enum MediaTransferFormatEnum
        Original
        PreviewCompressedLow
        RemoteCompressedHigh

    End Enum

End Namespace
