Imports GaldeLio.MyriadMediaEngineCore5

''' <summary>
''' How far the current item has played. No waveform data can be had, so the display is a plain
''' progress drawing: the played share of the item's length in the theme's text colour.
''' </summary>
Public Class UWaveformProgress
    Inherits UserControl

    ''' <summary>The drawing itself; it redraws on each new position while AutoRedraw is on.</summary>
    Public Class WaveformView
        Inherits Control

        Private mPosition As TimeSpan
        Friend Length As TimeSpan

        Public Property AutoRedraw As Boolean = True

        Public Property PlayPositionTime As TimeSpan
            Get
                Return mPosition
            End Get
            Set(value As TimeSpan)
                mPosition = value
                If AutoRedraw Then Invalidate()
            End Set
        End Property

        Public Sub New()
            DoubleBuffered = True
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If Length <= TimeSpan.Zero Then Return
            Dim played As Double = Math.Min(1, mPosition.TotalSeconds / Length.TotalSeconds)
            Using brush As New SolidBrush(ForeColor)
                e.Graphics.FillRectangle(brush, 0, 0, CInt(ClientSize.Width * played), ClientSize.Height)
            End Using
        End Sub
    End Class

    Public ReadOnly Property WaveformDisplay As New WaveformView With {.Dock = DockStyle.Fill}

    Public Sub New()
        Controls.Add(WaveformDisplay)
    End Sub

    Public Sub SetTheme(theme As Themes.ITheme)
        WaveformDisplay.BackColor = theme.DashboardBackColour
        WaveformDisplay.ForeColor = theme.DashboardTextColour
    End Sub

    ''' <summary>Nothing clears the display.</summary>
    Public Sub SetMediaItem(item As MediaItem)
        WaveformDisplay.Length = If(item Is Nothing, TimeSpan.Zero, item.MediaLength.Length)
        WaveformDisplay.PlayPositionTime = TimeSpan.Zero
        WaveformDisplay.Invalidate()
    End Sub

End Class
