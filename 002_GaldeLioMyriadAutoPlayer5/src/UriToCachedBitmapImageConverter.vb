Imports System
Imports System.Globalization
Imports System.IO
Imports System.Net.Cache
Imports System.Windows
Imports System.Windows.Data

Public Class UriToCachedBitmapImageConverter
    Implements IValueConverter


    ' Converts a Uri to a BitmapImage, so that we can control the CacheOption property.
    ' Another advantage is that no exception is thrown if the Uri can't be resolved.
    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If value Is Nothing Then
            Return DependencyProperty.UnsetValue
        ElseIf Not String.IsNullOrEmpty(value.ToString()) Then
            Dim sValid As String = value.ToString()
            ' Local paths, whether file:, drive-letter or UNC, are checked with File.Exists (a file:
            ' URI as its local path), so a missing file gives UnsetValue instead of a failed load.
            If sValid.StartsWith("file:", StringComparison.InvariantCultureIgnoreCase) OrElse Mid(sValid, 2, 1) = ":" OrElse sValid.StartsWith("\\") Then
                If Not File.Exists(If(sValid.StartsWith("file:", StringComparison.InvariantCultureIgnoreCase), New Uri(sValid).LocalPath, sValid)) Then
                    Return DependencyProperty.UnsetValue
                End If
            ElseIf Not sValid.StartsWith("http:", StringComparison.InvariantCultureIgnoreCase) AndAlso Not sValid.StartsWith("https:", StringComparison.InvariantCultureIgnoreCase) Then
                Return DependencyProperty.UnsetValue
            End If
            Try
                Dim bi As New System.Windows.Media.Imaging.BitmapImage()
                bi.BeginInit()
                bi.UriSource = New Uri(sValid)
                ' OnLoad reads the whole image at load time, so the file is not held open
                ' afterwards. IgnoreImageCache rereads it, so a replaced file at the same path
                ' shows its new content.
                bi.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad
                bi.CreateOptions = System.Windows.Media.Imaging.BitmapCreateOptions.IgnoreImageCache
                bi.EndInit()
                ' Freezing makes the bitmap usable across threads. CanFreeze guards the case where
                ' the image cannot be frozen yet.
                If bi.CanFreeze Then
                    bi.Freeze()
                End If
                Return bi
            Catch ex As Exception
                Return DependencyProperty.UnsetValue
            End Try
        Else
            Return DependencyProperty.UnsetValue
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException("Two way conversion Is Not supported.")
    End Function
End Class
