' Shows a Color's luminance as a whole percentage and turns edited percentage text back into a
' Color, keeping hue and saturation from the last Convert call.
Imports System.Windows.Data
Imports System.Globalization
Imports System.Windows.Media

Public Class RgbToLuminanceConverter
    Implements IValueConverter

#Region " Data "

    Private mHslColor As HslColor

#End Region

#Region " Methods "

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim oColor As Color = value
        mHslColor = HslColor.FromColor(oColor)

        ' L is scaled by 100 and rounded by "n0", so 0.456 shows as "46".
        Return (mHslColor.L * 100).ToString("n0")
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim sValue As String = value
        Dim iValue As Integer

        If String.IsNullOrEmpty(sValue) Then
            iValue = 0
        ElseIf Integer.Parse(sValue) > 100 Then
            iValue = 100
        Else
            iValue = Integer.Parse(sValue)
        End If

        ' The / operator divides as floating point, so "75" sets L to 0.75, not 0.
        mHslColor.L = iValue / 100

        Return HslColor.ToColor(mHslColor)
    End Function

#End Region

End Class
