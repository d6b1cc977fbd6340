Option Strict On
Option Explicit On

Imports GaldeLio.MyriadCore5.SmartInfo
Imports Xunit

Namespace Core

    Public Class WeatherWatcherTests

        <Fact>
        Public Sub ExportFormatHoldsDailyLoopTokensInOrder()
            Dim format As String = WeatherWatcher.GetExportFormat()
            Dim tokens As String() = {
                "<weather lastUpdated=""[DOWNLOADED DATETIME]"">", "[DAILY LOOP COUNT=5]", "[TEMPLATE]",
                "<day name=""[DAILY DAY]"">", "<![CDATA[[DAILY PREDICTION DAY]]]>", "[/TEMPLATE]", "[/DAILY LOOP]", "</weather>"
            }

            Dim position As Integer = -1
            For Each token In tokens
                ' Searching from position + 1 means a token counts only if it starts after the
                ' previous one. A missing token gives -1, which is never above position, so the
                ' assert fails; Ordinal matches the characters exactly.
                Dim found As Integer = format.IndexOf(token, position + 1, StringComparison.Ordinal)
                Assert.True(found > position, "Missing or out of order: " & token)
                position = found
            Next
        End Sub

    End Class

End Namespace
