' Describes one split group by its id, title, sweeper flag, media id and three lengths, with -1
' seconds marking an unset length.
Namespace Splits

    Public Class SplitGroup
        Public Property GroupId As Integer

        Public Property GroupTitle As String = ""
        Public Property IsSweeper As Boolean = False
        Public Property MediaId As Integer = 0

        Public Property PriorityLength As TimeSpan = TimeSpan.FromSeconds(-1)
        Public Property ShortestLength As TimeSpan = TimeSpan.FromSeconds(-1)
        Public Property LongestLength As TimeSpan = TimeSpan.FromSeconds(-1)

        ''' <summary>
        ''' Prefers a set priority length and falls back to the longest. With priority -1 s and
        ''' longest 45 s, the result is 45 s.
        ''' </summary>
        Public ReadOnly Property EffectiveLength As TimeSpan
            Get
                Return If(PriorityLength < TimeSpan.Zero, LongestLength, PriorityLength)
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(id As Integer)
            Me.GroupId = id
        End Sub

        ''' <summary>
        ''' Reports whether anything besides the id has been set: a non-empty title, the sweeper
        ''' flag, a non-zero media id, or any length of zero or more. A zero length counts as set.
        ''' VB string comparison treats Nothing as empty, so a null title counts as unset.
        ''' </summary>
        Public Function HasValues() As Boolean
            Return GroupTitle > "" _
                OrElse IsSweeper _
                OrElse MediaId <> 0 _
                OrElse PriorityLength >= TimeSpan.Zero _
                OrElse ShortestLength >= TimeSpan.Zero _
                OrElse LongestLength >= TimeSpan.Zero
        End Function

    End Class

End Namespace
