' Holds a schedule item's start as a TimeSpan offset from the start of the week, along with how
' the start is set (pinned to the previous item or fixed) and a fractional position among the
' items of the same hour. The week, day, hour and second properties are views of that one
' TimeSpan. Several setters rebuild the TimeSpan and drop its finer parts, so the order of calls
' matters: AutoPlayerSettings.ReadAsync sets HourInWeek before SecondInHour. ToString formats the
' time of day, optionally with a day name.
Imports System.ComponentModel

Public Class AutoPlayerItemTime

    ''' <summary>
    ''' Orders items within the same hour; ReadAsync accepts only values above zero when loading.
    ''' </summary>
    Protected mIndexInHour As Double


    Public Enum ItemStartType
        PinToPrevious = 1
        Fixed = 2
    End Enum

    Protected mStartType As ItemStartType
    ''' <summary>
    ''' Offset from the start of the week: Days is the day index, Hours the hour of that day, and
    ''' Minutes and Seconds the position within the hour.
    ''' </summary>
    Protected mStartTime As TimeSpan


    Public Sub New()
        mStartType = ItemStartType.PinToPrevious
    End Sub

    Public Function Clone() As AutoPlayerItemTime
        Dim c As New AutoPlayerItemTime
        c.mIndexInHour = mIndexInHour
        c.mStartType = mStartType
        c.mStartTime = mStartTime
        Return c
    End Function

    ''' <summary>
    ''' The seconds are taken as an offset from the start of the week, not from the start of the
    ''' hour, and the start type stays PinToPrevious.
    ''' </summary>
    Public Sub New(ByRef seconds As Double, ByRef iIndexInHour As Integer)
        MyBase.New()
        mStartType = ItemStartType.PinToPrevious
        mIndexInHour = iIndexInHour
        mStartTime = TimeSpan.FromSeconds(seconds)
    End Sub

    Public Sub New(SecondInWeek As Integer)

        mStartType = ItemStartType.PinToPrevious

        ' Negative input becomes 0 and input above SecondsInWeek is pulled back to the last
        ' minute, so any value built here stays inside one week.
        If SecondInWeek < 0 Then
            SecondInWeek = 0
        ElseIf SecondInWeek > modAutoPlayer5.SecondsInWeek Then
            ' 604740 seconds, the start of the last minute of the week.
            SecondInWeek = modAutoPlayer5.SecondsInWeek - 60
        End If
        mStartTime = TimeSpan.FromSeconds(SecondInWeek)
    End Sub


    Public Property SecondInHour As Double
        Get
            ' Whole minutes and seconds only; any milliseconds are dropped.
            Return mStartTime.Minutes * 60 + mStartTime.Seconds
        End Get
        Set(value As Double)
            ' Keeps the day and hour and lets TimeSpan carry surplus seconds into minutes, so day
            ' 2 hour 5 set to 754 becomes 2.05:12:34; CInt rounds fractional input.
            mStartTime = New TimeSpan(mStartTime.Days, mStartTime.Hours, 0, CInt(value))
        End Set
    End Property

    ''' <summary>
    ''' Carries a target start, start type and index as one value, which UIDrag holds as its
    ''' destination.
    ''' </summary>
    Public Class ItemTimeDescriptor
        Protected Friend StartTime As TimeSpan
        Protected Friend StartType As ItemStartType
        Protected Friend NewIndex As Double

        Public Sub New(start As TimeSpan, enStartType As ItemStartType, newIndex As Double)
            MyBase.New()
            Me.StartTime = start
            Me.StartType = enStartType
            Me.NewIndex = newIndex
        End Sub
    End Class


    Public ReadOnly Property SecondsFromMidnight As Integer
        Get
            ' Removes the whole days and truncates, so 1.02:00:30 gives 7230.
            Return Int(mStartTime.Subtract(TimeSpan.FromDays(mStartTime.Days)).TotalSeconds)
        End Get
    End Property

    Public Property Type As ItemStartType
        Get
            Return mStartType
        End Get
        Set(ByVal value As ItemStartType)
            If value <> mStartType Then mStartType = value
        End Set
    End Property

    Public Function AddSeconds(ByRef seconds As Integer) As AutoPlayerItemTime
        ' Builds the result through the clamping constructor, so it stays inside the week, but it
        ' resets to PinToPrevious and does not copy IndexInHour.
        Return New AutoPlayerItemTime(CInt(mStartTime.TotalSeconds + seconds))
    End Function


    Public ReadOnly Property DayOfWeek As Integer
        Get
            Return mStartTime.Days
        End Get
    End Property

    Public ReadOnly Property DayOfWeekString As String
        Get
            Return DayOfWeekName(mStartTime.Days)
        End Get
    End Property

    Public Property HourInWeek As Integer
        Get
            Return mStartTime.Days * 24 + mStartTime.Hours
        End Get
        Set(value As Integer)
            ' Replaces the whole start with the top of that hour, so the minutes and seconds are
            ' lost; hour 50 gives 2.02:00:00.
            mStartTime = TimeSpan.FromHours(value)
        End Set
    End Property

    Public Property IndexInHour As Double
        Get
            Return mIndexInHour
        End Get
        Set(value As Double)
            mIndexInHour = value
        End Set
    End Property

    Public Property SecondInWeek As Integer
        Get
            ' TotalSeconds is a Double, and assigning it to this Integer result rounds it.
            SecondInWeek = mStartTime.TotalSeconds
        End Get
        Set(value As Integer)
            mStartTime = TimeSpan.FromSeconds(value)
        End Set
    End Property

    Public ReadOnly Property HourInDay As Integer
        Get
            Return mStartTime.Hours
        End Get
    End Property

    Public Overloads Function ToString(Optional ByRef Format As String = "") As String
        ' Each part is derived from SecondInWeek, and the hour is taken Mod 24, so the day shows
        ' only in the DDD formats, where DayOfWeekString supplies it.
        Dim hours As String = CInt(Int(SecondInWeek / HOUR_IN_SEC) Mod 24).ToString("D2")
        Dim minutes As String = CInt(Int((SecondInWeek Mod HOUR_IN_SEC) / 60)).ToString("D2")
        Dim seconds As String = (SecondInWeek Mod HOUR_IN_SEC Mod 60).ToString("D2")

        If StrComp(Format, "HH:MM:SS") = 0 Then
            Return String.Format("{0}:{1}:{2}", hours, minutes, seconds)
        ElseIf StrComp(Format, "HH:MM") = 0 Then
            Return String.Format("{0}:{1}", hours, minutes)
        ElseIf StrComp(Format, "MM:SS") = 0 Then
            Return String.Format("{0}:{1}", minutes, seconds)
        ElseIf StrComp(Format, "DDD HH:MM") = 0 Then
            Return DayOfWeekString & " " & String.Format("{0}:{1}", hours, minutes)
        ElseIf StrComp(Format, "DDD HH:MM:SS") = 0 Then
            Return DayOfWeekString & " " & String.Format("{0}:{1}:{2}", hours, minutes, seconds)
        Else
            ' An empty or unrecognised format falls back to HH:MM:SS.
            Return String.Format("{0}:{1}:{2}", hours, minutes, seconds)
        End If
    End Function


End Class
