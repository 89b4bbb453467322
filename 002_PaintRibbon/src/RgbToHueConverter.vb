' Shows a Color's hue as whole-number text and turns edited text back into a Color, changing only
' the hue of the last color passed to Convert.
Imports System.Windows.Data
Imports System.Globalization
Imports System.Windows.Media

Public Class RgbToHueConverter
    Implements IValueConverter

#Region " Data "

    ''' <summary>
    ''' Filled by Convert and edited by ConvertBack, so the other HSL components come from that
    ''' earlier call.
    ''' </summary>
    Private mHslColor As HslColor

#End Region

#Region " Methods "

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim oColor As Color = value
        mHslColor = HslColor.FromColor(oColor)

        Return mHslColor.H.ToString("n0")
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim sValue As String = value
        Dim iValue As Integer

        If String.IsNullOrEmpty(sValue) Then
            iValue = 0
        ElseIf Integer.Parse(sValue) > 360 Then
            iValue = 360
        Else
            iValue = Integer.Parse(sValue)
        End If

        mHslColor.H = iValue

        Dim oColor As Color = HslColor.ToColor(mHslColor)

        Return oColor
    End Function

#End Region

End Class
