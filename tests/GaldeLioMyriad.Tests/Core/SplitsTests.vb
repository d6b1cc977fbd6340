Option Strict On
Option Explicit On

Imports GaldeLio.MyriadCore5.Splits
Imports Xunit

Namespace Core

    Public Class SplitsTests

        <Theory>
        <InlineData(-1, 30, 30)>
        <InlineData(0, 30, 0)>
        <InlineData(20, 30, 20)>
        Public Sub EffectiveLengthFallsBackToLongestOnlyForNegativePriority(priority As Integer, longest As Integer, expected As Integer)
            ' The group and the break get the same lengths and must agree. A priority of -1 s
            ' falls back to the longest length of 30 s, while 0 s and 20 s are kept as they are.
            Dim group As New SplitGroup With {.PriorityLength = TimeSpan.FromSeconds(priority), .LongestLength = TimeSpan.FromSeconds(longest)}
            Dim break As New SplitBreak With {.PriorityLength = TimeSpan.FromSeconds(priority), .LongestLength = TimeSpan.FromSeconds(longest)}

            Assert.Equal(TimeSpan.FromSeconds(expected), group.EffectiveLength)
            Assert.Equal(TimeSpan.FromSeconds(expected), break.EffectiveLength)
        End Sub

        <Fact>
        Public Sub BreakDurationSetsAllThreeLengths()
            Dim at As New DateTime(2024, 5, 1, 12, 0, 0, DateTimeKind.Utc)
            ' The one-duration constructor sets the break time and copies 90 s into the shortest,
            ' longest and priority lengths.
            Dim break As New SplitBreak(at, TimeSpan.FromSeconds(90))

            Assert.Equal(at, break.BreakDateTimeUtc)
            Assert.Equal(TimeSpan.FromSeconds(90), break.ShortestLength)
            Assert.Equal(TimeSpan.FromSeconds(90), break.LongestLength)
            Assert.Equal(TimeSpan.FromSeconds(90), break.PriorityLength)
        End Sub

        <Fact>
        Public Sub HasValuesIsTrueOnlyWhenAFieldLeavesItsDefault()
            ' Neither a group made with a number nor one with a Nothing title counts as having
            ' values.
            Assert.False(New SplitGroup(7).HasValues())
            Assert.False(New SplitGroup With {.GroupTitle = Nothing}.HasValues())

            ' Each change sets one field. Setting any of the three lengths to TimeSpan.Zero still
            ' counts as a value.
            Dim changes As New List(Of Action(Of SplitGroup)) From {
                Sub(g) g.GroupTitle = "News",
                Sub(g) g.IsSweeper = True,
                Sub(g) g.MediaId = 12,
                Sub(g) g.PriorityLength = TimeSpan.Zero,
                Sub(g) g.ShortestLength = TimeSpan.Zero,
                Sub(g) g.LongestLength = TimeSpan.Zero
            }
            For Each change In changes
                ' A new group for each change keeps an earlier change from making a later check
                ' pass.
                Dim group As New SplitGroup()
                change(group)
                Assert.True(group.HasValues())
            Next
        End Sub

    End Class

End Namespace
