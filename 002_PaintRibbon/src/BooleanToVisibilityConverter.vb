' Maps a Boolean binding value to a WPF Visibility and back, so a flag can show or hide an
' element.
Imports System.Windows
Imports System.Windows.Data

Public Class BooleanToVisibilityConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Dim booleanValue As Boolean = CBool(value)
        ' False gives Collapsed rather than Hidden, so the element also gives up its layout space.
        Return If(booleanValue, Visibility.Visible, Visibility.Collapsed)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim visibilityValue As Visibility = CType(value, Visibility)
        ' Hidden and Collapsed both convert back to False; only Visible yields True.
        Return visibilityValue = Visibility.Visible
    End Function
End Class
