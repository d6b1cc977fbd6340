' Shared helpers for the auto-player: registry and licence constants, tooltip and title text for
' schedule items, integer clamping and inclusive range tests, and an extractor that digs a media
' item out of a drag-drop data object by reflection. Two of the helpers work in weeks that begin
' on the current culture's first day. SecondInWeek measures seconds from the start of such a week,
' and GetDayOfWeekNames fills a name table in that same order. Because the order matches,
' DayOfWeekName(0) names the day on which SecondInWeek restarts from zero. GetDayOfWeekNames must
' be called before DayOfWeekName, or lookups return Nothing.
Imports System.Text
Imports System.Globalization
Imports System.Reflection
Imports GaldeLio.MyriadMediaEngineCore5
Imports GaldeLio.MyriadDatabaseCore5

Module modAutoPlayer5

    Public Const Mv3regKey As String = "Software\PrinoVik\Myriad v3"
    Public Const AutoPlayerLicenseID As Integer = 159
    Public Const AppRegPrinoVikKey As String = "SOFTWARE\PrinoVik"
    Public Const AppRegLicenseBaseKey As String = "SOFTWARE\PrinoVik\Licenses"

    Public Const HOUR_IN_SEC As Integer = 3600
    ''' <summary>
    ''' 7 × 24 × 3600 = 604800, one more than the largest value SecondInWeek normally returns.
    ''' </summary>
    Public Const SecondsInWeek As Integer = 7 * 24 * HOUR_IN_SEC

    ''' <summary>
    ''' Indexed 0 to 6 in culture order and filled only by GetDayOfWeekNames.
    ''' </summary>
    Private mDayOfWeekNames(6) As String

    ''' <summary>
    ''' Only single media items and playlists get text; any other item type returns without touching
    ''' the tooltip.
    ''' </summary>
    Public Sub SetAutoPlayerItemToolTip(ByRef toolTip As System.Windows.Forms.ToolTip, ByRef target As System.Windows.Forms.Control, ByRef item As AutoPlayerItem)
        Dim sb As StringBuilder
        Dim length As TimeSpan

        Select Case item.Type
            Case AutoPlayerItem.ItemTypeEnum.MediaItem
                sb = New StringBuilder("""" & item.Title & """")
                With sb
                    .AppendLine(" by " & item.Artist)
                    ' A single media item shows only its first id.
                    .AppendLine("Media Item " & item.MediaItemIds(0))
                    .AppendLine("Start time: " & item.StartTime.ToString(""))
                    ' The duration is rounded to whole seconds with CInt, which rounds halves to
                    ' even. For example, 185.5 s gives 186 and 184.5 s gives 184.
                    .AppendLine("End time: " & item.StartTime.AddSeconds(CInt(item.Duration.TotalSeconds)).ToString(""))
                    ' For example, 185 seconds gives a Length of 00:03:05.
                    length = New TimeSpan(0, 0, CInt(item.Duration.TotalSeconds))
                    .AppendLine("Length: " & length.ToString())
                    toolTip.SetToolTip(target, .ToString())
                End With
                Exit Sub

            Case AutoPlayerItem.ItemTypeEnum.MediaItemPlaylist
                sb = New StringBuilder(item.Title & Environment.NewLine)
                With sb
                    ' The listing is capped at six items, indices 0 to 5. Ten ids give lastIndex
                    ' 9, which is cut to 5; an empty list gives -1, so the loop body never runs.
                    Dim lastIndex As Integer = item.MediaItemIds.Count - 1
                    If lastIndex > 5 Then
                        lastIndex = 5
                    End If
                    Dim title As String
                    Dim artist As String
                    Dim dbItem As MediaItem
                    For i As Integer = 0 To lastIndex
                        ' Each id costs one database read. Ids whose item cannot be read are left
                        ' out without any notice.
                        dbItem = AutoPlayerGlobal.MyriadDatabase.Media.ReadItem(item.MediaItemIds(i), False)
                        If dbItem IsNot Nothing Then
                            ' Null title and artist are turned into "" before Trim, so Trim cannot
                            ' throw on them.
                            title = If(dbItem.ItemTitle, "")
                            If title.Trim().Length = 0 Then
                                title = "(Untitled Item)"
                            End If
                            artist = If(dbItem.ArtistNames, "")
                            sb.Append(String.Format("Media Item {0}: ""{1}""", item.MediaItemIds(i), title))
                            If artist.Trim().Length <> 0 Then
                                .Append(" by " & artist)
                            End If
                            .AppendLine()
                        End If
                    Next
                    .AppendLine("Start time: " & item.StartTime.ToString(""))
                    .AppendLine("End time: " & item.StartTime.AddSeconds(CInt(item.Duration.TotalSeconds)).ToString(""))
                    length = New TimeSpan(0, 0, CInt(item.Duration.TotalSeconds))
                    .AppendLine("Length: " & length.ToString())
                    toolTip.SetToolTip(target, .ToString())
                End With
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' Nothing yields a placeholder. A media item yields its trimmed title, with " by " and the
    ''' artist added when the artist is not blank. Any other type returns its title unchanged.
    ''' </summary>
    Public Function GetTitle(ByRef item As AutoPlayerItem) As String
        Dim title As String = String.Empty
        If item Is Nothing Then
            title = "(Untitled item)"
        ElseIf item.Type = AutoPlayerItem.ItemTypeEnum.MediaItem Then
            title = item.Title.Trim()
            If String.IsNullOrWhiteSpace(title) Then
                title = "(Untitled Item)"
            End If
            If item.Type = AutoPlayerItem.ItemTypeEnum.MediaItem AndAlso Not String.IsNullOrWhiteSpace(item.Artist.Trim()) Then
                title = title & " by " & item.Artist
            End If
        Else
            title = item.Title
        End If
        Return title
    End Function

    ''' <summary>
    ''' Clamps the value to the range [min, max]; for example, Range(15, 0, 10) returns 10 and
    ''' Range(-3, 0, 10) returns 0. If min is greater than max, any value below min returns min.
    ''' </summary>
    Public Function Range(ByRef value As Integer, ByRef min As Integer, ByRef max As Integer) As Integer
        Dim result As Integer
        If value < min Then
            result = min
        ElseIf value > max Then
            result = max
        Else
            result = value
        End If
        Return result
    End Function

    ''' <summary>
    ''' Both bounds are inclusive; for example, Between(5, 5, 10) is True.
    ''' </summary>
    Public Function Between(ByRef val As Integer, ByRef j As Integer, ByRef k As Integer) As Boolean
        Return val >= j AndAlso val <= k
    End Function

    Public Function Between(ByRef val As Double, ByRef j As Double, ByRef k As Double) As Boolean
        Return val >= j AndAlso val <= k
    End Function

    Public Function SecondInWeek(ByRef dtDate As Date) As Integer
        ' The offset is taken from the culture's first day. With a Monday start, Sunday gives (0 -
        ' 1 + 7) Mod 7 = 6, and noon on that Sunday returns 6 × 86400 + 43200 = 561600.
        Dim dayIndex As Integer = (CInt(dtDate.DayOfWeek) - CInt(CultureInfo.CurrentCulture.DateTimeFormat.FirstDayOfWeek) + 7) Mod 7
        Return CInt(dayIndex * 86400 + dtDate.TimeOfDay.TotalSeconds)
    End Function

    ''' <summary>
    ''' Walks private fields by name through three nested data objects down to their Hashtable, then
    ''' takes the first entry stored under the drag-drop key. Any missing field, null value or wrong
    ''' type throws; the exception is logged, and Nothing is returned.
    ''' </summary>
    Public Function GetMediaItemFromGongDragDrop(ByRef data As System.Windows.Forms.IDataObject) As MediaItem
        ___BRDebug.EnterMethod()
        Dim result As MediaItem = Nothing
        Try
            Dim outerData As Object = GetType(System.Windows.Forms.DataObject).GetField("innerData", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(data)
            Dim wpfData As Object = outerData.GetType().GetField("innerData", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(outerData)
            Dim innerData As Object = wpfData.GetType().GetField("_innerData", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(wpfData)
            Dim dataTable As Hashtable = CType(innerData.GetType().GetField("_data", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(innerData), Hashtable)
            ' ElementAtOrDefault gives Nothing for an empty collection, and the data member of the
            ' first element is read late-bound and cast to MediaItemViewModel.
            Dim viewModel As MediaItemViewModel = CType(CType(dataTable("GongSolutions.Wpf.DragDrop"), ICollection).Cast(Of Object)().ElementAtOrDefault(0).data, MediaItemViewModel)
            ' A Nothing view model yields a Nothing result instead of an exception.
            result = viewModel?.MediaItem
        Catch ex As Exception
            ___BRDebug.AppendException(___BRDebug.DebugMode, ex)
        End Try
        ___BRDebug.ExitMethod()
        Return result
    End Function

    ''' <summary>
    ''' Builds the name table starting from the culture's first day; with a Monday start, index 0 is
    ''' Monday and index 6 is Sunday.
    ''' </summary>
    Public Sub GetDayOfWeekNames()
        Dim culture As CultureInfo = CultureInfo.CurrentCulture
        Dim dayNames() As String = culture.DateTimeFormat.DayNames
        Dim days(6) As DayOfWeek

        ' All seven DayOfWeek values have a case, so every slot of days is set before the loop
        ' reads it.
        Select Case culture.DateTimeFormat.FirstDayOfWeek
            Case DayOfWeek.Sunday
                days(0) = DayOfWeek.Sunday
                days(1) = DayOfWeek.Monday
                days(2) = DayOfWeek.Tuesday
                days(3) = DayOfWeek.Wednesday
                days(4) = DayOfWeek.Thursday
                days(5) = DayOfWeek.Friday
                days(6) = DayOfWeek.Saturday
            Case DayOfWeek.Monday
                days(0) = DayOfWeek.Monday
                days(1) = DayOfWeek.Tuesday
                days(2) = DayOfWeek.Wednesday
                days(3) = DayOfWeek.Thursday
                days(4) = DayOfWeek.Friday
                days(5) = DayOfWeek.Saturday
                days(6) = DayOfWeek.Sunday
            Case DayOfWeek.Tuesday
                days(0) = DayOfWeek.Tuesday
                days(1) = DayOfWeek.Wednesday
                days(2) = DayOfWeek.Thursday
                days(3) = DayOfWeek.Friday
                days(4) = DayOfWeek.Saturday
                days(5) = DayOfWeek.Sunday
                days(6) = DayOfWeek.Monday
            Case DayOfWeek.Wednesday
                days(0) = DayOfWeek.Wednesday
                days(1) = DayOfWeek.Thursday
                days(2) = DayOfWeek.Friday
                days(3) = DayOfWeek.Saturday
                days(4) = DayOfWeek.Sunday
                days(5) = DayOfWeek.Monday
                days(6) = DayOfWeek.Tuesday
            Case DayOfWeek.Thursday
                days(0) = DayOfWeek.Thursday
                days(1) = DayOfWeek.Friday
                days(2) = DayOfWeek.Saturday
                days(3) = DayOfWeek.Sunday
                days(4) = DayOfWeek.Monday
                days(5) = DayOfWeek.Tuesday
                days(6) = DayOfWeek.Wednesday
            Case DayOfWeek.Friday
                days(0) = DayOfWeek.Friday
                days(1) = DayOfWeek.Saturday
                days(2) = DayOfWeek.Sunday
                days(3) = DayOfWeek.Monday
                days(4) = DayOfWeek.Tuesday
                days(5) = DayOfWeek.Wednesday
                days(6) = DayOfWeek.Thursday
            Case DayOfWeek.Saturday
                days(0) = DayOfWeek.Saturday
                days(1) = DayOfWeek.Sunday
                days(2) = DayOfWeek.Monday
                days(3) = DayOfWeek.Tuesday
                days(4) = DayOfWeek.Wednesday
                days(5) = DayOfWeek.Thursday
                days(6) = DayOfWeek.Friday
        End Select

        For i As Integer = 0 To 6
            dayNames(i) = culture.DateTimeFormat.GetDayName(days(i))
            mDayOfWeekNames(i) = dayNames(i)
        Next
    End Sub

    Public Function DayOfWeekName(index As Integer) As String
        Dim name As String
        ' An index outside 0 to 6 returns an empty string; an index in range before
        ' GetDayOfWeekNames has run returns Nothing.
        If index >= 0 AndAlso index <= 6 Then
            name = mDayOfWeekNames(index)
        Else
            name = String.Empty
        End If
        Return name
    End Function

End Module
