' Links a slider to a Color's alpha byte, remembering the color in Convert so ConvertBack can
' change only alpha.
Imports System.Windows.Data
Imports System.Globalization
Imports System.Windows.Media

Public Class SliderToAlphaConverter
    Implements IValueConverter

#Region " Data "

    Private mColor As Color

#End Region

#Region " Methods "

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim oColor As Color = value
        mColor = oColor
        Return CDbl(oColor.A)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Converting the slider's Double rounds to the nearest integer, ties to even; values
        ' outside 0 to 255 overflow when assigned to the byte.
        Dim iValue As Integer = value
        mColor.A = iValue
        Return mColor
    End Function

#End Region

End Class
