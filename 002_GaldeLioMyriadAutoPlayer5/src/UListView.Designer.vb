<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UListView
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            If disposing Then
                If mDayFont IsNot Nothing Then mDayFont.Dispose()
                If mTitleFont IsNot Nothing Then mTitleFont.Dispose()
                If mTimeFont IsNot Nothing Then mTimeFont.Dispose()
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UListView))
        Me.pnlView = New GaldeLio.MyriadAutoPlayer5.UPanel()
        Me.tipMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.imgIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'pnlView
        '
        Me.pnlView.AllowDrop = True
        Me.pnlView.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pnlView.AutoScroll = True
        Me.pnlView.AutoScrollMargin = New System.Drawing.Size(0, 10)
        Me.pnlView.BackColor = System.Drawing.Color.CornflowerBlue
        Me.pnlView.Location = New System.Drawing.Point(3, 20)
        Me.pnlView.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.pnlView.Name = "pnlView"
        Me.pnlView.Size = New System.Drawing.Size(579, 162)
        Me.pnlView.TabIndex = 0
        '
        'tipMain
        '
        Me.tipMain.AutoPopDelay = 60000
        Me.tipMain.InitialDelay = 500
        Me.tipMain.ReshowDelay = 100
        Me.tipMain.ShowAlways = True
        '
        'imgIcons
        '
        Me.imgIcons.ImageStream = CType(resources.GetObject("imgIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgIcons.TransparentColor = System.Drawing.Color.Magenta
        Me.imgIcons.Images.SetKeyName(0, "Exclamation16.bmp")
        '
        'UListView
        '
        Me.BackColor = System.Drawing.Color.DarkBlue
        Me.Controls.Add(Me.pnlView)
        Me.DoubleBuffered = True
        Me.Name = "UListView"
        Me.Size = New System.Drawing.Size(585, 185)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlView As UPanel
    Friend WithEvents tipMain As ToolTip
    Friend WithEvents imgIcons As ImageList
End Class
