' Stand-in for the maker's WaitCursor: shows the wait cursor while it lives.
Imports System.Windows.Forms

Public Class WaitCursor
    Implements IDisposable

    Private ReadOnly mPrevious As Cursor = Cursor.Current

    Public Sub New()
        Cursor.Current = Cursors.WaitCursor
    End Sub

    ''' <summary>True gives the normal cursor back before the wait is over.</summary>
    Public Property DisableCursorOverride As Boolean
        Get
            Return Cursor.Current IsNot Cursors.WaitCursor
        End Get
        Set(value As Boolean)
            Cursor.Current = If(value, mPrevious, Cursors.WaitCursor)
        End Set
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        Cursor.Current = mPrevious
    End Sub

End Class
