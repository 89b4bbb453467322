' Links a slider to a Color's blue byte; Convert keeps the whole color so ConvertBack can replace
' blue alone.
Imports System.Windows.Data
Imports System.Globalization
Imports System.Windows.Media

Public Class SliderToBlueConverter
    Implements IValueConverter

#Region " Data "

    Private mColor As Color

#End Region

#Region " Methods "

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim oColor As Color = value
        mColor = oColor
        Return CDbl(oColor.B)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' The slider Double rounds to the nearest integer, ties to even, so 100.5 gives 100; a
        ' value above 255 would overflow the byte.
        Dim iValue As Integer = value
        mColor.B = iValue
        Return mColor
    End Function

#End Region

End Class
