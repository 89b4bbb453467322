' Links a slider to a Color's hue, caching the HSL form in Convert so ConvertBack changes hue
' alone and rebuilds a Color.
Imports System.Windows.Data
Imports System.Globalization
Imports System.Windows.Media

Public Class SliderToHueConverter
    Implements IValueConverter

#Region " Data "

    Private mHslColor As HslColor

#End Region

#Region " Methods "

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim oColor As Color = value
        mHslColor = HslColor.FromColor(oColor)

        Return mHslColor.H
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' The slider value is rounded to a whole number here, so a fractional hue is lost on the
        ' way back.
        Dim iValue As Integer = value
        mHslColor.H = iValue
        Return HslColor.ToColor(mHslColor)
    End Function

#End Region

End Class
