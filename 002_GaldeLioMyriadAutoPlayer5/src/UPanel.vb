''' <summary>
''' The week view's scrolling panel: a Panel that paints double-buffered, so the day lines and
''' items redrawn on every scroll do not flicker.
''' </summary>
Public Class UPanel
    Inherits Panel

    Public Sub New()
        DoubleBuffered = True
    End Sub

End Class
