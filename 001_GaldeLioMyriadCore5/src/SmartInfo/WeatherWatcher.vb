' Produces the template text for exporting weather forecasts as XML.
Imports System.Text

Namespace SmartInfo

    Public Class WeatherWatcher

        ''' <summary>
        ''' Returns a fresh template on each call. A DAILY LOOP marker with a count of 5 surrounds a
        ''' TEMPLATE block holding one day element, whose name and CDATA content are bracketed
        ''' tokens as well.
        ''' </summary>
        Public Shared Function GetExportFormat() As String
            Dim builder As New StringBuilder("")

            builder.AppendLine("<weather lastUpdated=""[DOWNLOADED DATETIME]"">")
            builder.AppendLine("<days>")
            builder.AppendLine("[DAILY LOOP COUNT=5]")
            builder.AppendLine("[TEMPLATE]")
            builder.AppendLine("<day name=""[DAILY DAY]"">")
            ' The token's closing bracket is followed directly by the CDATA terminator, which puts
            ' three brackets in a row.
            builder.AppendLine("<![CDATA[[DAILY PREDICTION DAY]]]>")
            builder.AppendLine("</day>")
            builder.AppendLine("[/TEMPLATE]")
            builder.AppendLine("[/DAILY LOOP]")
            builder.AppendLine("</days>")
            builder.AppendLine("</weather>")

            Return builder.ToString()
        End Function

    End Class

End Namespace
