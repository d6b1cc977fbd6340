''' <summary>
''' A vertical level bar: Value 0 to 1 fills that share of the height, from the bottom, in Colour.
''' </summary>
Public Class UPeakBar
    Inherits Panel

    ''' <summary>
    ''' The bar is lime until Colour is set.
    ''' </summary>
    Private mColour As Color = Color.Lime
    Private mValue As Single

    Public Sub New()
        DoubleBuffered = True
    End Sub

    Public Property Colour As Color
        Get
            Return mColour
        End Get
        Set(value As Color)
            mColour = value
            Invalidate()
        End Set
    End Property

    Public Property Value As Single
        Get
            Return mValue
        End Get
        Set(value As Single)
            ' Out-of-range input is clamped: 1.3 becomes 1, and -0.2 becomes 0.
            mValue = Math.Max(0, Math.Min(1, value))
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        ' For example, a height of 200 and a Value of 0.25 give a 50-pixel bar that starts at y
        ' 150.
        Dim barHeight As Integer = CInt(ClientSize.Height * mValue)
        Using brush As New SolidBrush(mColour)
            e.Graphics.FillRectangle(brush, 0, ClientSize.Height - barHeight, ClientSize.Width, barHeight)
        End Using
    End Sub

End Class
