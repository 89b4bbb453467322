' Links a slider to a Color's luminance scaled by 100, caching the HSL form in Convert so
' ConvertBack changes luminance alone.
Imports System.Windows.Data
Imports System.Globalization
Imports System.Windows.Media

Public Class SliderToLuminanceConverter
    Implements IValueConverter

#Region " Data "

    Private mHslColor As HslColor

#End Region

#Region " Methods "

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim oColor As Color = value
        mHslColor = HslColor.FromColor(oColor)
        Return mHslColor.L * 100
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim iValue As Integer = value
        ' The slider value is first rounded to an integer, then divided as floating point, so 62.7
        ' becomes 63 and L becomes 0.63.
        mHslColor.L = iValue / 100
        Return HslColor.ToColor(mHslColor)
    End Function

#End Region

End Class
