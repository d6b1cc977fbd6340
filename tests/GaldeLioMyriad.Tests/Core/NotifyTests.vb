Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports GaldeLio.MyriadCore5.Connections
Imports GaldeLio.MyriadCore5.Media.Jump
Imports GaldeLio.MyriadCore5.NowPlaying
Imports GaldeLio.MyriadCore5.PlayHistory
Imports GaldeLio.MyriadCore5.Splits
Imports Xunit

Namespace Core

    Public Class NotifyTests

        <Fact>
        Public Sub PropertyChangedRaisedOnRealChangeOnly()
            ' Each case names a settable property and a value the test expects to differ from the
            ' new object's own, so the first set is a real change.
            Dim cases As (Target As INotifyPropertyChanged, Name As String, Value As Object)() = {
                (New ShowInformation(), "Reference", "R1"),
                (New ShowInformation(), "Title", "Breakfast"),
                (New ShowInformation(), "PresenterLoginName", "jdoe"),
                (New ShowInformation(), "PresenterName", "Jane Doe"),
                (New CopyrightReportFormat(), "Filename", "report.csv"),
                (New CopyrightReportFormat(), "VersionString", "1.0"),
                (New CopyrightReportFormat(), "Name", "PRS"),
                (New CopyrightReportFormat(), "CsvExportSeparator", ";"),
                (New CopyrightReportFormat(), "CollateResults", True),
                (New CopyrightReportFormat(), "IncludePreview", True),
                (New CopyrightReportFormat(), "Columns", New List(Of CopyrightReportColumn)),
                (New MediaJumpItem(), "MediaId", 5),
                (New MediaJumpItem(), "Caption", "Jingle"),
                (New MediaJumpItem(), "ImageKey", "img"),
                (New SplitStatus(), "NumberSplits", 3),
                (New SplitGroupRange(), "RangeNumber", 2),
                (New SplitGroupRange(), "RangeTitle", "North")
            }

            For Each c In cases
                Dim raised As New List(Of String)
                ' A fresh list per case collects the names of every event raised for that case
                ' only.
                AddHandler c.Target.PropertyChanged, Sub(sender, e) raised.Add(e.PropertyName)
                Dim prop = c.Target.GetType().GetProperty(c.Name)

                ' The first set changes the value and must raise exactly one event, carrying the
                ' property's name.
                prop.SetValue(c.Target, c.Value)
                Assert.Equal(New String() {c.Name}, raised)

                ' Setting the same value again must raise nothing, so the count stays at one. For
                ' Columns, the same list instance is set both times.
                prop.SetValue(c.Target, c.Value)
                Assert.Equal(1, raised.Count)
            Next
        End Sub

    End Class

End Namespace
