Imports System.Threading
Imports System.Windows.Forms
Imports GaldeLio.MyriadAutoPlayer5
Imports Xunit
Imports StartType = GaldeLio.MyriadAutoPlayer5.AutoPlayerItemTime.ItemStartType

''' <summary>The main window as start-up shows it, on the stand-ins, under Xvfb.</summary>
Public Class MainFormTests

    ''' <summary>
    ''' Shows a new main window on this thread, with the UI thread's context the engine uses, once it
    ''' has loaded: its engine runs and the dashboard's labels are bound to the engine's texts.
    ''' </summary>
    Friend Shared Function ShowMainForm() As frmMain
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim form As New frmMain
        form.Show()
        Station.WaitFor(Function() form.ctlDashboard.lblNowPlaying.DataBindings.Count = 1, what:="for the main window to load")
        Assert.Same(AutoPlayerGlobal.AutoPlayerEngine, form.ctlDashboard.lblNowPlaying.DataBindings(0).DataSource)
        Return form
    End Function

    Friend Shared Sub CloseMainForm(form As frmMain)
        form.Close()
        Station.WaitFor(Function() form.IsDisposed, what:="for the main window to close")
    End Sub

    ''' <summary>Runs body on a shown main window, then closes it, which shuts the program down.</summary>
    Friend Shared Sub WithMainForm(body As Action(Of frmMain))
        Dim form As frmMain = ShowMainForm()
        Try
            body(form)
        Finally
            CloseMainForm(form)
        End Try
    End Sub

    <Fact>
    Public Sub MainWindow_ReadsTheSchedule_FillsTodaysListAndTheWeekView_AndShowsTheClash()
        Using station As New Station
            Dim today As Integer = SecondInWeek(Date.Now) \ 86400
            Dim start As Integer = today * 86400 + ((Date.Now.Hour + 12) Mod 24) * 3600
            ' Pinned items with nothing played before them never start on their own.
            station.WriteSchedule(Station.NewItem(start, StartType.PinToPrevious, 1, 3, 101),
                                  Station.NewItem(start + 1, StartType.PinToPrevious, 2, 4, 102),
                                  Station.NewItem(((today + 1) Mod 7) * 86400, StartType.PinToPrevious, 1, 2, 103))

            WithMainForm(
                Sub(form)
                    Station.WaitFor(Function() form.ctlDashboard.lvwItems.Items.Count = 2, what:="for today's list")

                    Dim todaysTitles = form.ctlDashboard.lvwItems.Items.Cast(Of ListViewItem).Select(Function(row) row.SubItems(1).Text)
                    Assert.Equal({"First Song by First Artist", "Second Song by Second Artist"}, todaysTitles)
                    Assert.True(form.ctlDashboard.pnlClash.Visible)
                    Dim weekItems = form.ctlWeek.pnlView.Controls.OfType(Of UItem)().Select(Function(c) c.Item.StartTime.DayOfWeek)
                    Assert.Equal({today, today, (today + 1) Mod 7}, weekItems.OrderBy(Function(d) If(d = today, 0, 1)))

                    Assert.Equal(Station.App.Theme.DashboardBackColour, form.ctlDashboard.BackColor)
                    form.ctlDashboard.cmdEditSchedule.PerformClick()
                    Assert.True(form.pnlEditor.Visible)
                    form.pnlEditor.Refresh()
                    Assert.Equal(Station.App.Theme.ListViewBackColour, form.ctlWeek.pnlView.BackColor)
                End Sub)
        End Using
    End Sub

End Class
