' Links a slider to a Color's green byte; Convert keeps the whole color so ConvertBack can replace
' green alone.
Imports System.Windows.Data
Imports System.Globalization
Imports System.Windows.Media

Public Class SliderToGreenConverter
    Implements IValueConverter

#Region " Data "

    Private mColor As Color

#End Region

#Region " Methods "

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim oColor As Color = value
        ' Kept so ConvertBack returns this color with only green replaced, leaving alpha, red and
        ' blue unchanged.
        mColor = oColor
        Return CDbl(oColor.G)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' A slider Double such as 64.5 rounds to 64, ties going to the even integer.
        Dim iValue As Integer = value
        mColor.G = iValue
        Return mColor
    End Function

#End Region

End Class
