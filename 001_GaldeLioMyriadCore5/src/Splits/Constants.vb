' Fixes the player numbers used for split groups, 1 to 4, and for split adverts, 5 to 6.
Namespace Splits

    Public Class Constants
        Public Const SPLITGROUP_FIRSTPLAYER As Integer = 1
        Public Const SPLITGROUP_LASTPLAYER As Integer = 4

        Public Const SPLITADVERT_FIRSTPLAYER As Integer = 5
        Public Const SPLITADVERT_LASTPLAYER As Integer = 6

    End Class

End Namespace
