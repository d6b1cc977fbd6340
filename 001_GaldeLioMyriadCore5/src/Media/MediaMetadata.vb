' Declares the cue sheet format kinds, with Unknown as the zero default.
Namespace Media
    Public Class MediaMetadata

        Public Enum CueSheetTypeEnum

            Unknown = 0
            Myriad5 = 1
            DAO = 2
            PlayoutONE = 3

        End Enum
    End Class
End Namespace
