' Reduces a bound Thickness to its Top value for one-way binding and ignores the other three
' sides, so it suits thicknesses that are equal on every side.
Imports System.Windows.Data

Public Class ThicknessConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Return CType(value, System.Windows.Thickness).Top
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
