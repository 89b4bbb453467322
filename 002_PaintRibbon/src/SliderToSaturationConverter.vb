' Links a slider to a Color's saturation scaled by 100, caching the HSL form in Convert so
' ConvertBack changes saturation alone.
Imports System.Windows.Data
Imports System.Globalization
Imports System.Windows.Media

Public Class SliderToSaturationConverter
    Implements IValueConverter

#Region " Data "

    Private mHslColor As HslColor

#End Region

#Region " Methods "

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim oColor As Color = value
        mHslColor = HslColor.FromColor(oColor)

        Return mHslColor.S * 100
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim iValue As Integer = value
        ' The slider value is rounded to an integer before the floating-point division, so 33.4
        ' gives 33 and S becomes 0.33.
        mHslColor.S = iValue / 100
        Return HslColor.ToColor(mHslColor)
    End Function

#End Region

End Class
