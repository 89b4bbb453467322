' Turns the current stroke mode into a WPF dash pattern, so an outline is dotted only in
' DottedLine mode.
Imports System.Windows.Data
Imports System.Windows.Media

Public Class StrokeDashConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Dim mode As StrokeMode = CType(value, StrokeMode)

        If mode = StrokeMode.DottedLine Then
            ' StrokeDashArray values are multiples of the stroke thickness, so 2 and 1 draw a dash
            ' twice the thickness followed by a gap equal to it.
            Dim collection As DoubleCollection = New DoubleCollection
            collection.Add(2)
            collection.Add(1)

            Return collection
        Else
            ' Nothing leaves the dash array unset, which draws a solid line.
            Return Nothing
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
