' Shows a Color's saturation as a whole percentage and turns edited text back into a Color,
' keeping hue and luminance from the last Convert call.
Imports System.Windows.Data
Imports System.Globalization
Imports System.Windows.Media

Public Class RgbToSaturationConverter
    Implements IValueConverter

#Region " Data "

    Private mHslColor As HslColor

#End Region

#Region " Methods "

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim oColor As Color = value
        mHslColor = HslColor.FromColor(oColor)

        Return (mHslColor.S * 100).ToString("n0")
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim sValue As String = value
        Dim iValue As Integer

        ' Empty text gives 0 and "150" is cut to 100; negative values pass through, and
        ' non-numeric text makes Integer.Parse throw.
        If String.IsNullOrEmpty(sValue) Then
            iValue = 0
        ElseIf Integer.Parse(sValue) > 100 Then
            iValue = 100
        Else
            iValue = Integer.Parse(sValue)
        End If

        ' Floating-point division, so "40" sets S to 0.4.
        mHslColor.S = iValue / 100

        Return HslColor.ToColor(mHslColor)
    End Function

#End Region

End Class
