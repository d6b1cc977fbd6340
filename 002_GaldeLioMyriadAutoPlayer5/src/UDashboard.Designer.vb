<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UDashboard
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UDashboard))
        Me.trackVolume = New System.Windows.Forms.TrackBar()
        Me.picMediaItemImage = New System.Windows.Forms.PictureBox()
        Me.lblNowPlaying = New System.Windows.Forms.Label()
        Me.lblRemaining = New System.Windows.Forms.Label()
        Me.lblPosition = New System.Windows.Forms.Label()
        Me.lblVolume = New System.Windows.Forms.Label()
        Me.ctlProgressNow = New GaldeLio.MyriadAutoPlayer5.UWaveformProgress()
        Me.btnPlayPause = New System.Windows.Forms.Button()
        Me.btnEject = New System.Windows.Forms.Button()
        Me.pnlPlayer = New System.Windows.Forms.Panel()
        Me.pnlPeakRight = New GaldeLio.MyriadAutoPlayer5.UPeakBar()
        Me.pnlPeakLeft = New GaldeLio.MyriadAutoPlayer5.UPeakBar()
        Me.imgButtons = New System.Windows.Forms.ImageList(Me.components)
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.tipMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.lblNextCaption = New System.Windows.Forms.Label()
        Me.lblNext = New System.Windows.Forms.Label()
        Me.tlpTop = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdEditSchedule = New System.Windows.Forms.Button()
        Me.lblWhat = New System.Windows.Forms.Label()
        Me.pnlClash = New System.Windows.Forms.Panel()
        Me.lblOverlap = New System.Windows.Forms.Label()
        Me.pnlClashExMark = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.pnlListContainer = New System.Windows.Forms.Panel()
        Me.lvwItems = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        CType(Me.trackVolume, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picMediaItemImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPlayer.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.tlpMain.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.tlpTop.SuspendLayout()
        Me.pnlClash.SuspendLayout()
        Me.pnlListContainer.SuspendLayout()
        Me.SuspendLayout()
        '
        'trackVolume
        '
        Me.trackVolume.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.trackVolume.AutoSize = false
        Me.trackVolume.BackColor = System.Drawing.Color.Gray
        Me.trackVolume.Location = New System.Drawing.Point(1049, 29)
        Me.trackVolume.Maximum = 100
        Me.trackVolume.Name = "trackVolume"
        Me.trackVolume.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.trackVolume.Size = New System.Drawing.Size(17, 101)
        Me.trackVolume.TabIndex = 7
        Me.trackVolume.TickFrequency = 25
        Me.trackVolume.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        Me.tipMain.SetToolTip(Me.trackVolume, "Volume")
        Me.trackVolume.Value = 100
        '
        'picMediaItemImage
        '
        Me.picMediaItemImage.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.picMediaItemImage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picMediaItemImage.Location = New System.Drawing.Point(6, 45)
        Me.picMediaItemImage.Name = "picMediaItemImage"
        Me.picMediaItemImage.Size = New System.Drawing.Size(85, 85)
        Me.picMediaItemImage.TabIndex = 31
        Me.picMediaItemImage.TabStop = false
        '
        'lblNowPlaying
        '
        Me.lblNowPlaying.AutoEllipsis = true
        Me.lblNowPlaying.AutoSize = true
        Me.lblNowPlaying.BackColor = System.Drawing.Color.Gainsboro
        Me.lblNowPlaying.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblNowPlaying.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(60,Byte),Integer), CType(CType(173,Byte),Integer))
        Me.lblNowPlaying.Location = New System.Drawing.Point(95, 6)
        Me.lblNowPlaying.Name = "lblNowPlaying"
        Me.lblNowPlaying.Size = New System.Drawing.Size(19, 18)
        Me.lblNowPlaying.TabIndex = 29
        Me.lblNowPlaying.Text = "#"
        Me.lblNowPlaying.UseMnemonic = false
        '
        'lblRemaining
        '
        Me.lblRemaining.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lblRemaining.AutoSize = true
        Me.lblRemaining.BackColor = System.Drawing.Color.Gainsboro
        Me.lblRemaining.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblRemaining.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(60,Byte),Integer), CType(CType(173,Byte),Integer))
        Me.lblRemaining.Location = New System.Drawing.Point(891, 133)
        Me.lblRemaining.Name = "lblRemaining"
        Me.lblRemaining.Size = New System.Drawing.Size(71, 18)
        Me.lblRemaining.TabIndex = 22
        Me.lblRemaining.Text = "-00:00:00"
        Me.lblRemaining.UseMnemonic = false
        '
        'lblPosition
        '
        Me.lblPosition.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.lblPosition.AutoSize = true
        Me.lblPosition.BackColor = System.Drawing.Color.Gainsboro
        Me.lblPosition.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblPosition.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(60,Byte),Integer), CType(CType(173,Byte),Integer))
        Me.lblPosition.Location = New System.Drawing.Point(95, 133)
        Me.lblPosition.Name = "lblPosition"
        Me.lblPosition.Size = New System.Drawing.Size(66, 18)
        Me.lblPosition.TabIndex = 19
        Me.lblPosition.Text = "00:00:00"
        Me.lblPosition.UseMnemonic = false
        '
        'lblVolume
        '
        Me.lblVolume.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lblVolume.AutoSize = true
        Me.lblVolume.BackColor = System.Drawing.Color.Gainsboro
        Me.lblVolume.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblVolume.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(60,Byte),Integer), CType(CType(173,Byte),Integer))
        Me.lblVolume.Location = New System.Drawing.Point(1025, 8)
        Me.lblVolume.Name = "lblVolume"
        Me.lblVolume.Size = New System.Drawing.Size(41, 16)
        Me.lblVolume.TabIndex = 35
        Me.lblVolume.Text = "100%"
        Me.lblVolume.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblVolume.Visible = false
        '
        'ctlProgressNow
        '
        Me.ctlProgressNow.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.ctlProgressNow.BackColor = System.Drawing.Color.White
        Me.ctlProgressNow.Location = New System.Drawing.Point(98, 45)
        Me.ctlProgressNow.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ctlProgressNow.Name = "ctlProgressNow"
        Me.ctlProgressNow.Size = New System.Drawing.Size(864, 85)
        Me.ctlProgressNow.TabIndex = 32
        '
        'btnPlayPause
        '
        Me.btnPlayPause.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnPlayPause.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnPlayPause.Enabled = false
        Me.btnPlayPause.Image = CType(resources.GetObject("btnPlayPause.Image"),System.Drawing.Image)
        Me.btnPlayPause.Location = New System.Drawing.Point(968, 45)
        Me.btnPlayPause.Name = "btnPlayPause"
        Me.btnPlayPause.Size = New System.Drawing.Size(42, 42)
        Me.btnPlayPause.TabIndex = 34
        Me.tipMain.SetToolTip(Me.btnPlayPause, "Play/Pause")
        Me.btnPlayPause.UseVisualStyleBackColor = true
        '
        'btnEject
        '
        Me.btnEject.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnEject.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnEject.Enabled = false
        Me.btnEject.Image = CType(resources.GetObject("btnEject.Image"),System.Drawing.Image)
        Me.btnEject.Location = New System.Drawing.Point(968, 88)
        Me.btnEject.Name = "btnEject"
        Me.btnEject.Size = New System.Drawing.Size(42, 42)
        Me.btnEject.TabIndex = 33
        Me.tipMain.SetToolTip(Me.btnEject, "Eject")
        Me.btnEject.UseVisualStyleBackColor = true
        '
        'pnlPlayer
        '
        Me.pnlPlayer.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom)  _
            Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.pnlPlayer.BackColor = System.Drawing.Color.Gainsboro
        Me.pnlPlayer.Controls.Add(Me.pnlPeakRight)
        Me.pnlPlayer.Controls.Add(Me.pnlPeakLeft)
        Me.pnlPlayer.Controls.Add(Me.btnEject)
        Me.pnlPlayer.Controls.Add(Me.btnPlayPause)
        Me.pnlPlayer.Controls.Add(Me.trackVolume)
        Me.pnlPlayer.Controls.Add(Me.picMediaItemImage)
        Me.pnlPlayer.Controls.Add(Me.ctlProgressNow)
        Me.pnlPlayer.Controls.Add(Me.lblVolume)
        Me.pnlPlayer.Controls.Add(Me.lblRemaining)
        Me.pnlPlayer.Controls.Add(Me.lblNowPlaying)
        Me.pnlPlayer.Controls.Add(Me.lblPosition)
        Me.pnlPlayer.Location = New System.Drawing.Point(3, 3)
        Me.pnlPlayer.Name = "pnlPlayer"
        Me.pnlPlayer.Size = New System.Drawing.Size(1073, 156)
        Me.pnlPlayer.TabIndex = 39
        '
        'pnlPeakRight
        '
        Me.pnlPeakRight.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.pnlPeakRight.BackColor = System.Drawing.Color.White
        Me.pnlPeakRight.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlPeakRight.Colour = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(192,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.pnlPeakRight.Location = New System.Drawing.Point(1033, 29)
        Me.pnlPeakRight.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.pnlPeakRight.Name = "pnlPeakRight"
        Me.pnlPeakRight.Size = New System.Drawing.Size(10, 101)
        Me.pnlPeakRight.TabIndex = 39
        Me.pnlPeakRight.Value = 0!
        '
        'pnlPeakLeft
        '
        Me.pnlPeakLeft.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.pnlPeakLeft.BackColor = System.Drawing.Color.White
        Me.pnlPeakLeft.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlPeakLeft.Colour = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(192,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.pnlPeakLeft.Location = New System.Drawing.Point(1017, 29)
        Me.pnlPeakLeft.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.pnlPeakLeft.Name = "pnlPeakLeft"
        Me.pnlPeakLeft.Size = New System.Drawing.Size(10, 101)
        Me.pnlPeakLeft.TabIndex = 38
        Me.pnlPeakLeft.Value = 0!
        '
        'imgButtons
        '
        Me.imgButtons.ImageStream = CType(resources.GetObject("imgButtons.ImageStream"),System.Windows.Forms.ImageListStreamer)
        Me.imgButtons.TransparentColor = System.Drawing.Color.Transparent
        Me.imgButtons.Images.SetKeyName(0, "pause.gif")
        Me.imgButtons.Images.SetKeyName(1, "play.gif")
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.Panel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(64,Byte),Integer), CType(CType(64,Byte),Integer), CType(CType(64,Byte),Integer))
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.pnlPlayer)
        Me.Panel2.Location = New System.Drawing.Point(0, 440)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(1081, 164)
        Me.Panel2.TabIndex = 41
        '
        'tlpMain
        '
        Me.tlpMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom)  _
            Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.tlpMain.ColumnCount = 1
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.tlpMain.Controls.Add(Me.Panel1, 0, 2)
        Me.tlpMain.Controls.Add(Me.Panel2, 0, 1)
        Me.tlpMain.Controls.Add(Me.tlpTop, 0, 0)
        Me.tlpMain.Location = New System.Drawing.Point(5, 5)
        Me.tlpMain.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 3
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 170!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 51!))
        Me.tlpMain.Size = New System.Drawing.Size(1081, 655)
        Me.tlpMain.TabIndex = 42
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(64,Byte),Integer), CType(CType(64,Byte),Integer), CType(CType(64,Byte),Integer))
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Panel4)
        Me.Panel1.Location = New System.Drawing.Point(0, 610)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1081, 45)
        Me.Panel1.TabIndex = 44
        '
        'Panel4
        '
        Me.Panel4.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom)  _
            Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.Panel4.BackColor = System.Drawing.Color.Gainsboro
        Me.Panel4.Controls.Add(Me.lblNextCaption)
        Me.Panel4.Controls.Add(Me.lblNext)
        Me.Panel4.Location = New System.Drawing.Point(3, 3)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(1073, 38)
        Me.Panel4.TabIndex = 0
        '
        'lblNextCaption
        '
        Me.lblNextCaption.AutoSize = true
        Me.lblNextCaption.BackColor = System.Drawing.Color.Transparent
        Me.lblNextCaption.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblNextCaption.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(60,Byte),Integer), CType(CType(173,Byte),Integer))
        Me.lblNextCaption.Location = New System.Drawing.Point(4, 10)
        Me.lblNextCaption.Name = "lblNextCaption"
        Me.lblNextCaption.Size = New System.Drawing.Size(44, 18)
        Me.lblNextCaption.TabIndex = 32
        Me.lblNextCaption.Text = "Next:"
        Me.lblNextCaption.UseMnemonic = false
        '
        'lblNext
        '
        Me.lblNext.AutoEllipsis = true
        Me.lblNext.AutoSize = true
        Me.lblNext.BackColor = System.Drawing.Color.Transparent
        Me.lblNext.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblNext.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(60,Byte),Integer), CType(CType(173,Byte),Integer))
        Me.lblNext.Location = New System.Drawing.Point(95, 10)
        Me.lblNext.Name = "lblNext"
        Me.lblNext.Size = New System.Drawing.Size(19, 18)
        Me.lblNext.TabIndex = 33
        Me.lblNext.Text = "#"
        Me.lblNext.UseMnemonic = false
        '
        'tlpTop
        '
        Me.tlpTop.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom)  _
            Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.tlpTop.BackColor = System.Drawing.Color.FromArgb(CType(CType(64,Byte),Integer), CType(CType(64,Byte),Integer), CType(CType(64,Byte),Integer))
        Me.tlpTop.ColumnCount = 1
        Me.tlpTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.tlpTop.Controls.Add(Me.cmdEditSchedule, 0, 4)
        Me.tlpTop.Controls.Add(Me.lblWhat, 0, 2)
        Me.tlpTop.Controls.Add(Me.pnlClash, 0, 1)
        Me.tlpTop.Controls.Add(Me.lblTitle, 0, 0)
        Me.tlpTop.Controls.Add(Me.pnlListContainer, 0, 3)
        Me.tlpTop.Location = New System.Drawing.Point(0, 0)
        Me.tlpTop.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpTop.Name = "tlpTop"
        Me.tlpTop.RowCount = 5
        Me.tlpTop.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpTop.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpTop.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpTop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.tlpTop.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpTop.Size = New System.Drawing.Size(1081, 434)
        Me.tlpTop.TabIndex = 43
        '
        'cmdEditSchedule
        '
        Me.cmdEditSchedule.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.cmdEditSchedule.AutoSize = true
        Me.cmdEditSchedule.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdEditSchedule.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdEditSchedule.Font = New System.Drawing.Font("Segoe UI", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.cmdEditSchedule.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(60,Byte),Integer), CType(CType(173,Byte),Integer))
        Me.cmdEditSchedule.Location = New System.Drawing.Point(914, 396)
        Me.cmdEditSchedule.Name = "cmdEditSchedule"
        Me.cmdEditSchedule.Size = New System.Drawing.Size(164, 35)
        Me.cmdEditSchedule.TabIndex = 38
        Me.cmdEditSchedule.Text = "EDIT SCHEDULE"
        Me.cmdEditSchedule.UseVisualStyleBackColor = true
        '
        'lblWhat
        '
        Me.lblWhat.AutoSize = true
        Me.lblWhat.Font = New System.Drawing.Font("Segoe UI", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblWhat.ForeColor = System.Drawing.Color.White
        Me.lblWhat.Location = New System.Drawing.Point(3, 97)
        Me.lblWhat.Name = "lblWhat"
        Me.lblWhat.Size = New System.Drawing.Size(237, 37)
        Me.lblWhat.TabIndex = 36
        Me.lblWhat.Text = "Today's Schedule"
        '
        'pnlClash
        '
        Me.pnlClash.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.pnlClash.AutoSize = true
        Me.pnlClash.BackColor = System.Drawing.Color.Yellow
        Me.pnlClash.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlClash.Controls.Add(Me.lblOverlap)
        Me.pnlClash.Controls.Add(Me.pnlClashExMark)
        Me.pnlClash.Location = New System.Drawing.Point(3, 68)
        Me.pnlClash.Name = "pnlClash"
        Me.pnlClash.Size = New System.Drawing.Size(1075, 26)
        Me.pnlClash.TabIndex = 35
        Me.pnlClash.Visible = false
        '
        'lblOverlap
        '
        Me.lblOverlap.AutoSize = true
        Me.lblOverlap.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblOverlap.Location = New System.Drawing.Point(27, 5)
        Me.lblOverlap.Name = "lblOverlap"
        Me.lblOverlap.Size = New System.Drawing.Size(557, 13)
        Me.lblOverlap.TabIndex = 1
        Me.lblOverlap.Text = "There are overlapping items.   Review the schedule if you don't want some of thes"& _ 
            "e items to be faded early."
        '
        'pnlClashExMark
        '
        Me.pnlClashExMark.BackgroundImage = CType(resources.GetObject("pnlClashExMark.BackgroundImage"),System.Drawing.Image)
        Me.pnlClashExMark.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pnlClashExMark.Location = New System.Drawing.Point(4, 4)
        Me.pnlClashExMark.Name = "pnlClashExMark"
        Me.pnlClashExMark.Size = New System.Drawing.Size(18, 17)
        Me.pnlClashExMark.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = true
        Me.lblTitle.Font = New System.Drawing.Font("Segoe UI", 36.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(3, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(453, 65)
        Me.lblTitle.TabIndex = 7
        Me.lblTitle.Text = "Myriad AutoPlayer"
        Me.lblTitle.Visible = false
        '
        'pnlListContainer
        '
        Me.pnlListContainer.BackColor = System.Drawing.Color.FromArgb(CType(CType(64,Byte),Integer), CType(CType(64,Byte),Integer), CType(CType(64,Byte),Integer))
        Me.pnlListContainer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlListContainer.Controls.Add(Me.lvwItems)
        Me.pnlListContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlListContainer.Location = New System.Drawing.Point(3, 137)
        Me.pnlListContainer.Name = "pnlListContainer"
        Me.pnlListContainer.Size = New System.Drawing.Size(1075, 253)
        Me.pnlListContainer.TabIndex = 39
        '
        'lvwItems
        '
        Me.lvwItems.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom)  _
            Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lvwItems.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.lvwItems.FullRowSelect = true
        Me.lvwItems.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvwItems.HideSelection = false
        Me.lvwItems.Location = New System.Drawing.Point(4, 4)
        Me.lvwItems.Margin = New System.Windows.Forms.Padding(4)
        Me.lvwItems.Name = "lvwItems"
        Me.lvwItems.Size = New System.Drawing.Size(1065, 243)
        Me.lvwItems.TabIndex = 39
        Me.lvwItems.UseCompatibleStateImageBehavior = false
        Me.lvwItems.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Time"
        Me.ColumnHeader1.Width = 88
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Title"
        Me.ColumnHeader2.Width = 85
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Status"
        Me.ColumnHeader3.Width = 73
        '
        'UDashboard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Controls.Add(Me.tlpMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(60,Byte),Integer), CType(CType(173,Byte),Integer))
        Me.Name = "UDashboard"
        Me.Padding = New System.Windows.Forms.Padding(2)
        Me.Size = New System.Drawing.Size(1091, 665)
        CType(Me.trackVolume, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picMediaItemImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPlayer.ResumeLayout(false)
        Me.pnlPlayer.PerformLayout
        Me.Panel2.ResumeLayout(false)
        Me.tlpMain.ResumeLayout(false)
        Me.Panel1.ResumeLayout(false)
        Me.Panel4.ResumeLayout(false)
        Me.Panel4.PerformLayout
        Me.tlpTop.ResumeLayout(false)
        Me.tlpTop.PerformLayout
        Me.pnlClash.ResumeLayout(false)
        Me.pnlClash.PerformLayout
        Me.pnlListContainer.ResumeLayout(false)
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents trackVolume As System.Windows.Forms.TrackBar
    Friend WithEvents picMediaItemImage As System.Windows.Forms.PictureBox
    Friend WithEvents lblNowPlaying As System.Windows.Forms.Label
    Friend WithEvents lblRemaining As System.Windows.Forms.Label
    Friend WithEvents lblPosition As System.Windows.Forms.Label
    Friend WithEvents ctlProgressNow As GaldeLio.MyriadAutoPlayer5.UWaveformProgress
    Friend WithEvents lblVolume As System.Windows.Forms.Label
    Friend WithEvents btnPlayPause As System.Windows.Forms.Button
    Friend WithEvents btnEject As System.Windows.Forms.Button
    Friend WithEvents pnlPlayer As System.Windows.Forms.Panel
    Friend WithEvents pnlPeakRight As GaldeLio.MyriadAutoPlayer5.UPeakBar
    Friend WithEvents pnlPeakLeft As GaldeLio.MyriadAutoPlayer5.UPeakBar
    Friend WithEvents imgButtons As System.Windows.Forms.ImageList
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents tipMain As System.Windows.Forms.ToolTip
    Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpTop As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents pnlClash As System.Windows.Forms.Panel
    Friend WithEvents lblOverlap As System.Windows.Forms.Label
    Friend WithEvents pnlClashExMark As System.Windows.Forms.Panel
    Friend WithEvents lblWhat As System.Windows.Forms.Label
    Friend WithEvents cmdEditSchedule As System.Windows.Forms.Button
    Friend WithEvents pnlListContainer As System.Windows.Forms.Panel
    Friend WithEvents lvwItems As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents lblNextCaption As System.Windows.Forms.Label
    Friend WithEvents lblNext As System.Windows.Forms.Label

End Class
