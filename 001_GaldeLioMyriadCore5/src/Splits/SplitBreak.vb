' Describes one split break by its UTC time and its shortest, longest and priority lengths, where
' a negative length means the length is unset.
Namespace Splits

    Public Class SplitBreak

        Property BreakDateTimeUtc As DateTime

        Property ShortestLength As TimeSpan = TimeSpan.FromSeconds(-1)
        Property LongestLength As TimeSpan = TimeSpan.FromSeconds(-1)
        Property PriorityLength As TimeSpan = TimeSpan.FromSeconds(-1)

        ''' <summary>
        ''' Uses the priority length when it is set and otherwise the longest. For example, a
        ''' priority of -1 s with a longest of 30 s gives 30 s.
        ''' </summary>
        Public ReadOnly Property EffectiveLength As TimeSpan
            Get
                Return If(PriorityLength < TimeSpan.Zero, LongestLength, PriorityLength)
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(d As DateTime)
            Me.BreakDateTimeUtc = d
        End Sub

        ''' <summary>
        ''' Sets all three lengths to the single duration, so EffectiveLength equals it.
        ''' </summary>
        Public Sub New(d As DateTime, breakDuration As TimeSpan)
            Me.BreakDateTimeUtc = d

            Me.ShortestLength = breakDuration
            Me.LongestLength = breakDuration
            Me.PriorityLength = breakDuration
        End Sub

    End Class

End Namespace
