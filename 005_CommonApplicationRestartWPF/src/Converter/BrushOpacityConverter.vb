' Turns a brush into a frozen copy with the opacity given by the converter parameter, for one-way
' WPF bindings. The parameter is parsed with the invariant culture and clamped to 0..1, defaulting
' to 1.0, and ConvertBack returns Binding.DoNothing.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media

Namespace Converter

''' <summary>
''' Value = Brush
''' Parameter = Opacity Value (0.0 to 1.0)
''' </summary>
Public Class BrushOpacityConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object _
        Implements IValueConverter.Convert

        Dim sourceBrush As Brush = TryCast(value, Brush)
        ' Values that are not brushes pass through unchanged.
        If sourceBrush Is Nothing Then Return value

        Dim opacity As Double = 1.0
        Dim parsedOpacity As Double

        If parameter IsNot Nothing AndAlso Double.TryParse(parameter.ToString(),
                System.Globalization.NumberStyles.Any,
                System.Globalization.CultureInfo.InvariantCulture,
                parsedOpacity) Then
            ' Clamping example: "1.5" gives 1.0, "0.4" stays 0.4, and "abc" fails to parse and
            ' keeps 1.0.
            opacity = Math.Max(0.0, Math.Min(1.0, parsedOpacity))
        End If

        ' Возвращаем клон с заданной прозрачностью
        Dim result As Brush = sourceBrush.Clone()
        result.Opacity = opacity
        If result.CanFreeze Then result.Freeze()
        Return result
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object _
        Implements IValueConverter.ConvertBack

        Return Binding.DoNothing
    End Function
End Class
End Namespace
