' Builds a linear gradient brush from a single Color in one of three styles chosen by the
' converter parameter. Each built brush is kept in a shared per-style dictionary, so the same
' colour and style always return the same brush instance. The darker shades come from scaling the
' colour and then forcing full opacity. Only conversion to a brush is supported; converting back
' throws.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Resources

Public Class ColorToGradientBrushValueConverter
    Implements IValueConverter

    ''' <summary>
    ''' The caches are Shared and nothing here removes entries, so every distinct colour adds an
    ''' entry that stays for the life of the process and is shared by all converter instances.
    ''' </summary>
    Private Shared ReadOnly SimpleBrushCache As Dictionary(Of Color, Brush) = New Dictionary(Of Color, Brush)
    Private Shared ReadOnly CenterBrushCache As Dictionary(Of Color, Brush) = New Dictionary(Of Color, Brush)
    Private Shared ReadOnly CenterBumpBrushCache As Dictionary(Of Color, Brush) = New Dictionary(Of Color, Brush)

    ''' <summary>
    ''' Passed as the ConverterParameter; a parameter of any other type selects SimpleSweep.
    ''' </summary>
    Public Enum GradientType
        SimpleSweep = 1
        CenterHighlight
        CenterBump
    End Enum

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If (value Is Nothing) Then
            Return Nothing
        End If

        ' This default also applies to a XAML string such as "CenterBump", because a String is not
        ' a GradientType.
        Dim type As GradientType = GradientType.SimpleSweep

        If TypeOf parameter Is GradientType Then
            type = parameter
        End If

        Dim color As Color

        If TypeOf value Is Color Then
            color = CType(value, Color)
            Dim cache As Dictionary(Of Color, Brush)
            Select Case type
                Case GradientType.SimpleSweep
                    cache = SimpleBrushCache
                Case GradientType.CenterHighlight
                    cache = CenterBrushCache
                ' A GradientType value outside the three named ones also lands here and shares the
                ' CenterBump cache.
                Case Else
                    cache = CenterBumpBrushCache
            End Select
            Dim brush As LinearGradientBrush = Nothing
            ' Because brushes are cached, callers get a shared instance, so changing one brush
            ' would change every element bound to that colour and style.
            If cache.TryGetValue(color, brush) = False Then
                brush = New LinearGradientBrush
                With brush
                    ' Multiply scales every channel, alpha included, so alpha is set back to fully
                    ' opaque. As a result, a half-transparent input still gets opaque dark stops.
                    Dim darkColor As Color = Color.Multiply(color, 0.75F)
                    darkColor.A = 255
                    Select Case type
                        Case GradientType.SimpleSweep
                            ' Diagonal sweep from the original colour at the top-left to the
                            ' darker shade at the bottom-right.
                            .StartPoint = New Point(0, 0)
                            .EndPoint = New Point(1, 1)
                            .GradientStops.Add(New GradientStop(color, 0))
                            .GradientStops.Add(New GradientStop(darkColor, 1))
                        Case GradientType.CenterHighlight
                            ' Vertical gradient, dark at the top and bottom with the original
                            ' colour in the middle, giving a lit band across the centre.
                            .StartPoint = New Point(0.5, 0)
                            .EndPoint = New Point(0.5, 1)
                            .GradientStops.Add(New GradientStop(darkColor, 0))
                            .GradientStops.Add(New GradientStop(color, 0.5))
                            .GradientStops.Add(New GradientStop(darkColor, 1))
                        Case Else
                            .StartPoint = New Point(0.5, 0)
                            .EndPoint = New Point(0.5, 1)
                            ' Half-scale shade for the very edges. The 0.1 and 0.9 stops give a
                            ' short, steep fall-off to it and leave a wide lit middle.
                            Dim darkerColor As Color = Color.Multiply(color, 0.5F)
                            darkerColor.A = 255
                            .GradientStops.Add(New GradientStop(darkerColor, 0))
                            .GradientStops.Add(New GradientStop(darkColor, 0.1))
                            .GradientStops.Add(New GradientStop(color, 0.5))
                            .GradientStops.Add(New GradientStop(darkColor, 0.9))
                            .GradientStops.Add(New GradientStop(darkerColor, 1))
                    End Select

                End With
                ' Keyed by the colour value, so equal colours coming from different bindings share
                ' one entry.
                cache.Add(color, brush)
            End If
            Return brush
        Else
            ' Null was handled above, so the value here is non-null but of the wrong type, for
            ' example a Brush or a colour name string.
            Throw New InvalidOperationException("Unsupported type [" & value.GetType.Name & "]")
        End If

    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' We don't need to convert back.
        Throw New NotImplementedException()
    End Function

End Class
