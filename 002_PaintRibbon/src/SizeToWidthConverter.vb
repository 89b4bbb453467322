' Extracts the Width of a bound WPF Size for one-way binding; ConvertBack returns Nothing, so
' edits on the target are not written back.
Imports System.Windows.Data

Public Class SizeToWidthConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' Only Width is read; the height of the Size is ignored.
        Return CType(value, System.Windows.Size).Width
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
