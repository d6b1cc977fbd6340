' Draws a small black triangle near the right edge of the adorned element to show a sort
' direction, pointing up for Ascending and down for Descending. The direction is fixed at
' construction, because its setter is private, and OnRender reads it each time the adorner is
' drawn.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Media

Public Class SortAdorner
    Inherits Adorner

    Public Property Direction As ListSortDirection
        Private Set(value As ListSortDirection)
            m_Direction = value
        End Set
        Get
            Return m_Direction
        End Get
    End Property

    ''' <summary>
    ''' Both triangles are 7 units wide and 4 units tall; the ascending one has its apex at the top
    ''' centre.
    ''' </summary>
    Private Shared ReadOnly ascGeometry As Geometry = Geometry.Parse("M 0 4 L 3.5 0 L 7 4 Z")
    Private Shared ReadOnly descGeometry As Geometry = Geometry.Parse("M 0 0 L 3.5 4 L 7 0 Z")
    Private m_Direction As ListSortDirection

    Public Sub New(element As UIElement, dir As ListSortDirection)
        MyBase.New(element)
        Direction = dir
    End Sub

    Protected Overrides Sub OnRender(drawingContext As DrawingContext)
        MyBase.OnRender(drawingContext)

        ' Elements narrower than 20 units get no triangle.
        If AdornedElement.RenderSize.Width >= 20 Then
            ' The left edge of the triangle sits 15 units in from the right edge, so its 7-unit
            ' width ends 8 units short of it; a height of 25 gives a vertical offset of 10.
            Dim transform = New TranslateTransform(AdornedElement.RenderSize.Width - 15, (AdornedElement.RenderSize.Height - 5) / 2)
            drawingContext.PushTransform(transform)

            Dim geometry = ascGeometry
            If Direction = ListSortDirection.Descending Then geometry = descGeometry
            drawingContext.DrawGeometry(Brushes.Black, Nothing, geometry)

            ' Restore the draw context so that 
            ' future draw context operations are
            ' not affected.
            drawingContext.Pop()
        End If
    End Sub
End Class
