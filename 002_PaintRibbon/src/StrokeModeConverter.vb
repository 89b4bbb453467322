' Combines a stroke mode and a stroke color from a multi-binding into the brush used to paint
' outlines.
Imports System.Windows.Data
Imports System.Windows.Media

Public Class StrokeModeConverter
    Implements IMultiValueConverter

    Public Function Convert(ByVal value() As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' The binding must supply the mode first and the color second. NoLine yields Nothing, so
        ' no outline is painted, and every other mode gets a new solid brush of that color.
        Dim mode As StrokeMode = CType(value(0), StrokeMode)
        Dim strokeColor As Color = CType(value(1), Color)

        If mode <> StrokeMode.NoLine Then
            Return New SolidColorBrush(strokeColor)
        End If

        Return Nothing
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
