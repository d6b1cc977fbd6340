<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MenuStrip()
        Me.mnuNewPlaylist = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLicence = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctlDashboard = New GaldeLio.MyriadAutoPlayer5.UDashboard()
        Me.pnlEditor = New System.Windows.Forms.Panel()
        Me.ctlWeek = New GaldeLio.MyriadAutoPlayer5.UListView()
        Me.pnlBrowser = New System.Windows.Forms.Panel()
        Me.cmdDashboard = New System.Windows.Forms.Button()
        Me.mnuMain.SuspendLayout()
        Me.pnlEditor.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuNewPlaylist, Me.mnuSettings, Me.mnuLicence, Me.mnuAbout})
        Me.mnuMain.Location = New System.Drawing.Point(0, 0)
        Me.mnuMain.Name = "mnuMain"
        Me.mnuMain.Size = New System.Drawing.Size(1100, 24)
        Me.mnuMain.TabIndex = 0
        '
        'mnuNewPlaylist
        '
        Me.mnuNewPlaylist.Name = "mnuNewPlaylist"
        Me.mnuNewPlaylist.Text = "&New Playlist..."
        '
        'mnuSettings
        '
        Me.mnuSettings.Name = "mnuSettings"
        Me.mnuSettings.Text = "&Settings..."
        '
        'mnuLicence
        '
        Me.mnuLicence.Name = "mnuLicence"
        Me.mnuLicence.Text = "&Licence Details..."
        '
        'mnuAbout
        '
        Me.mnuAbout.Name = "mnuAbout"
        Me.mnuAbout.Text = "&About..."
        '
        'ctlDashboard
        '
        Me.ctlDashboard.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlDashboard.Location = New System.Drawing.Point(0, 24)
        Me.ctlDashboard.Name = "ctlDashboard"
        Me.ctlDashboard.Size = New System.Drawing.Size(1100, 676)
        Me.ctlDashboard.TabIndex = 1
        '
        'pnlEditor
        '
        Me.pnlEditor.Controls.Add(Me.ctlWeek)
        Me.pnlEditor.Controls.Add(Me.pnlBrowser)
        Me.pnlEditor.Controls.Add(Me.cmdDashboard)
        Me.pnlEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlEditor.Location = New System.Drawing.Point(0, 24)
        Me.pnlEditor.Name = "pnlEditor"
        Me.pnlEditor.Size = New System.Drawing.Size(1100, 676)
        Me.pnlEditor.TabIndex = 2
        Me.pnlEditor.Visible = False
        '
        'ctlWeek
        '
        Me.ctlWeek.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlWeek.Location = New System.Drawing.Point(0, 30)
        Me.ctlWeek.Name = "ctlWeek"
        Me.ctlWeek.Size = New System.Drawing.Size(780, 646)
        Me.ctlWeek.TabIndex = 0
        '
        'pnlBrowser
        '
        Me.pnlBrowser.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlBrowser.Location = New System.Drawing.Point(780, 30)
        Me.pnlBrowser.Name = "pnlBrowser"
        Me.pnlBrowser.Size = New System.Drawing.Size(320, 646)
        Me.pnlBrowser.TabIndex = 1
        '
        'cmdDashboard
        '
        Me.cmdDashboard.Dock = System.Windows.Forms.DockStyle.Top
        Me.cmdDashboard.Location = New System.Drawing.Point(0, 0)
        Me.cmdDashboard.Name = "cmdDashboard"
        Me.cmdDashboard.Size = New System.Drawing.Size(1100, 30)
        Me.cmdDashboard.TabIndex = 2
        Me.cmdDashboard.Text = "BACK TO DASHBOARD"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1100, 700)
        Me.Controls.Add(Me.pnlEditor)
        Me.Controls.Add(Me.ctlDashboard)
        Me.Controls.Add(Me.mnuMain)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.mnuMain
        Me.Name = "frmMain"
        Me.Text = "Myriad AutoPlayer"
        Me.mnuMain.ResumeLayout(False)
        Me.mnuMain.PerformLayout()
        Me.pnlEditor.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents mnuMain As MenuStrip
    Friend WithEvents mnuNewPlaylist As ToolStripMenuItem
    Friend WithEvents mnuSettings As ToolStripMenuItem
    Friend WithEvents mnuLicence As ToolStripMenuItem
    Friend WithEvents mnuAbout As ToolStripMenuItem
    Friend WithEvents ctlDashboard As UDashboard
    Friend WithEvents pnlEditor As Panel
    Friend WithEvents ctlWeek As UListView
    Friend WithEvents pnlBrowser As Panel
    Friend WithEvents cmdDashboard As Button
End Class
