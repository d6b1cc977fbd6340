<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPad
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPad))
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.ctlMediaBrowserHost = New System.Windows.Forms.Integration.ElementHost()
        Me.ctlPadHost = New System.Windows.Forms.Integration.ElementHost()
        Me.tableMain = New System.Windows.Forms.TableLayoutPanel()
        Me.tableMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.AutoSize = True
        Me.cmdClose.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(749, 439)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Padding = New System.Windows.Forms.Padding(7, 2, 7, 2)
        Me.cmdClose.Size = New System.Drawing.Size(57, 27)
        Me.cmdClose.TabIndex = 2
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'ctlMediaBrowserHost
        '
        Me.ctlMediaBrowserHost.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlMediaBrowserHost.BackColor = System.Drawing.SystemColors.Window
        Me.ctlMediaBrowserHost.Location = New System.Drawing.Point(407, 3)
        Me.ctlMediaBrowserHost.Name = "ctlMediaBrowserHost"
        Me.ctlMediaBrowserHost.Size = New System.Drawing.Size(399, 430)
        Me.ctlMediaBrowserHost.TabIndex = 7
        Me.ctlMediaBrowserHost.Child = Nothing
        '
        'ctlPadHost
        '
        Me.ctlPadHost.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlPadHost.BackColor = System.Drawing.SystemColors.Window
        Me.ctlPadHost.Location = New System.Drawing.Point(3, 3)
        Me.ctlPadHost.Name = "ctlPadHost"
        Me.ctlPadHost.Size = New System.Drawing.Size(398, 430)
        Me.ctlPadHost.TabIndex = 8
        Me.ctlPadHost.Child = Nothing
        '
        'tableMain
        '
        Me.tableMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tableMain.ColumnCount = 2
        Me.tableMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tableMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tableMain.Controls.Add(Me.ctlPadHost, 0, 0)
        Me.tableMain.Controls.Add(Me.cmdClose, 1, 1)
        Me.tableMain.Controls.Add(Me.ctlMediaBrowserHost, 1, 0)
        Me.tableMain.Location = New System.Drawing.Point(12, 12)
        Me.tableMain.Name = "tableMain"
        Me.tableMain.RowCount = 2
        Me.tableMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tableMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tableMain.Size = New System.Drawing.Size(809, 469)
        Me.tableMain.TabIndex = 9
        '
        'frmPad
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(833, 493)
        Me.Controls.Add(Me.tableMain)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(670, 510)
        Me.Name = "frmPad"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Playlist"
        Me.tableMain.ResumeLayout(False)
        Me.tableMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents ctlMediaBrowserHost As System.Windows.Forms.Integration.ElementHost
    Friend WithEvents ctlPadHost As System.Windows.Forms.Integration.ElementHost
    Friend WithEvents tableMain As System.Windows.Forms.TableLayoutPanel
End Class
