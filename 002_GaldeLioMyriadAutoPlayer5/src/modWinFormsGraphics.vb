' Holds WinForms drawing helpers. One turns on double buffering, through a native extended-style
' message for a TreeView and through the protected DoubleBuffered property for other controls. The
' other makes 16x16 colour swatches on demand and caches them in an ImageList keyed by the
' colour's integer text.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Reflection
Imports System.Drawing

Module modWinFormsGraphics

#Region "double Buffering"
    Public Sub EnableDoubleBuffering(ctl As Control, enable As Boolean)
        Try
            If TypeOf (ctl) Is TreeView Then
                ' For a TreeView only enabling sends the message, with the flag as both mask and
                ' value; reading Handle creates the window if needed.
                If enable Then

                    NativeMethods.SendMessageW(ctl.Handle, TVM_SETEXTENDEDSTYLE, TVS_EX_DOUBLEBUFFER, TVS_EX_DOUBLEBUFFER)
                End If
            Else
                ' DoubleBuffered is protected on Control, so it is found with NonPublic instance
                ' binding.
                Dim doubleBufferedProperty As PropertyInfo = ctl.GetType().GetProperty("DoubleBuffered", BindingFlags.Instance Or BindingFlags.NonPublic)
                If doubleBufferedProperty IsNot Nothing Then
                    doubleBufferedProperty.SetValue(ctl, enable, Nothing)
                End If
            End If
        Catch ex As Exception
            'Someone isn't respecting access levels
        End Try
    End Sub
    Private Const TVM_SETEXTENDEDSTYLE As Integer = &H112C
    Private Const TVS_EX_DOUBLEBUFFER As Integer = &H4

    Private Class NativeMethods
        <DllImport("user32.dll", EntryPoint:="SendMessageW")>
        Public Shared Function SendMessageW(<[In]> ByVal hWnd As IntPtr, ByVal Msg As Integer, <MarshalAs(UnmanagedType.SysInt)> ByVal wParam As Integer, <MarshalAs(UnmanagedType.SysInt)> ByVal lParam As Integer) As <MarshalAs(UnmanagedType.SysInt)> Integer
        End Function
    End Class

#End Region
#Region "Color ImageList Creation"
    Public Function GetColorImageIndex(ByRef imageList As ImageList, ByRef iColor As Integer) As Integer
        Dim index As Integer = imageList.Images.IndexOfKey(CStr(iColor))
        If index = -1 Then
            ' Alpha is forced to opaque and written back through ByRef, so the image is stored
            ' under the opaque key. Passing &HFF0000 adds key "-65536" and leaves the caller's
            ' variable at -65536, which finds the image on the next call.
            iColor = iColor Or CInt(&HFF000000)
            Dim pc As Color = Color.FromArgb(iColor)

            Dim bmp As Image = New Bitmap(16, 16, PixelFormat.Format32bppArgb)
            Using brushColor As New SolidBrush(pc)
                Using penFrame As New Pen(Brushes.Gray)
                    Using g As Graphics = Drawing.Graphics.FromImage(bmp)
                        g.SmoothingMode = SmoothingMode.None
                        g.FillRectangle(Brushes.Transparent, 0, 0, bmp.Width, bmp.Height)
                        ' The 11x11 swatch covers pixels 3 to 13, and the gray lines sit one pixel
                        ' outside it on each side, leaving the corners open.
                        g.FillRectangle(brushColor, 3, 3, 11, 11)
                        g.DrawLine(penFrame, 3, 2, 13, 2)
                        g.DrawLine(penFrame, 14, 3, 14, 13)
                        g.DrawLine(penFrame, 3, 14, 13, 14)
                        g.DrawLine(penFrame, 2, 3, 2, 13)
                        imageList.Images.Add(CStr(iColor), bmp)
                    End Using
                End Using
            End Using
            index = imageList.Images.IndexOfKey(CStr(iColor))
        End If
        Return index
    End Function

#End Region

End Module
