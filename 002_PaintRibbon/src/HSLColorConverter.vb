Imports System.Windows.Data

''' <summary>
''' Each of these converters turns an HslColor into the decimal text of one RGB channel, 0 to 255.
''' ConvertBack returns Nothing, so they suit only one-way bindings.
''' </summary>
Public Class HslToRedConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' DirectCast throws InvalidCastException when the bound value holds any type other than
        ' HslColor, so the binding source must supply exactly that type.
        Dim hsl As HslColor = DirectCast(value, HslColor)
        ' The whole HSL-to-RGB conversion runs on each call and only the red byte is kept;
        ' ToString here ignores the culture argument and gives plain digits such as "255" or "0".
        Return HslColor.ToColor(hsl).R.ToString
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' The incoming value, targetType, parameter and culture are all ignored.
        Return Nothing
    End Function
End Class

Public Class HslToGreenConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Dim hsl As HslColor = DirectCast(value, HslColor)
        ' This is the same conversion as the red converter, but only the green byte of the result
        ' is read.
        Return HslColor.ToColor(hsl).G.ToString
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class

Public Class HslToBlueConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Dim hsl As HslColor = DirectCast(value, HslColor)
        ' This repeats the conversion again, reading only the blue byte, so the three converters
        ' together show every channel of one color.
        Return HslColor.ToColor(hsl).B.ToString
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
