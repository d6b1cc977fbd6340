' Paints a light gray placeholder panel with a dashed dark gray border and a centered "Insert
' Here" caption. The constructor builds the fonts, pen and string format once, and the Paint
' handler reuses them on every redraw.
Option Strict Off
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Imports GaldeLio.MyriadPlayoutCore5
Imports GaldeLio.MyriadDatabaseCore5

Public Class UInsertHolder
    Const INSERT_HERE = "Insert Here"

    Private ReadOnly mStringFormat As StringFormat
    Private ReadOnly mTitleFont As Font
    Private ReadOnly mTimeFont As Font
    ''' <summary>
    ''' The Day value is only stored and returned here; nothing in this class reads it when
    ''' painting.
    ''' </summary>
    Private mDay As Integer

    Private mBorderPen As Pen

    Property Day() As Integer
        Get
            Return mDay
        End Get
        Set(value As Integer)
            mDay = value
        End Set
    End Property

    Private Sub UInsertHolder_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        Dim tGraphics As Graphics = e.Graphics

        tGraphics.SmoothingMode = SmoothingMode.AntiAlias
        tGraphics.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit

        Dim tRect As Rectangle = Me.DisplayRectangle

        tGraphics.FillRectangle(Brushes.LightGray, tRect)
        ' Width and height are reduced by one so the right and bottom edges fall inside the
        ' control; the 5-pixel pen still straddles the edges.
        tGraphics.DrawRectangle(mBorderPen, tRect.Left, tRect.Top, tRect.Width - 1, tRect.Height - 1)
        Dim tSz As SizeF = TextRenderer.MeasureText(INSERT_HERE, mTitleFont)

        ' For example, a 200x40 control and 80x20 text give a drawing origin of (60, 10).
        tGraphics.DrawString(INSERT_HERE, mTitleFont, Brushes.Black,
           (Me.DisplayRectangle.Width - tSz.Width) / 2, (Me.DisplayRectangle.Height - tSz.Height) / 2)

    End Sub

    Public Sub New()
        InitializeComponent()

        mTitleFont = New Font("Segoe UI", 11, FontStyle.Regular)
        mTimeFont = New Font("Segoe UI", 9, FontStyle.Regular)

        mStringFormat = New StringFormat()
        mStringFormat.Alignment = StringAlignment.Near
        mStringFormat.LineAlignment = StringAlignment.Center
        mStringFormat.FormatFlags = StringFormatFlags.NoWrap
        mStringFormat.Trimming = StringTrimming.EllipsisCharacter

        mBorderPen = New Pen(Brushes.DarkGray, 5)

        mBorderPen.DashStyle = Drawing2D.DashStyle.Dash
    End Sub

End Class
