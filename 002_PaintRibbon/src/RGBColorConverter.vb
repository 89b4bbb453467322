' Value converters for WPF bindings between a Color and the forms a colour editor shows: a brush,
' one channel as text, an HslColor and a hex string. The four channel converters store the last
' converted colour in a field. Their ConvertBack replaces one channel of that stored colour and
' returns it, so each instance carries state from Convert to ConvertBack. The brush and hex
' converters work one way and return Nothing from ConvertBack.
Imports System.Windows.Data
Imports System.Windows.Media

<ValueConversion(GetType(Color), GetType(Brush))> _
Public Class ColorToBrushConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim brushColor As Color = DirectCast(value, Color)

        ' A new brush is created on every conversion.
        Dim brush As SolidColorBrush = New SolidColorBrush(brushColor)
        Return brush
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class

Public Class RgbToRedConverter
    Implements IValueConverter

    ''' <summary>
    ''' Color is a structure, so this field is a copy of the colour taken in Convert and is not
    ''' linked to the binding source.
    ''' </summary>
    Private mColor As Color

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Dim rgb As Color = CType(value, Color)
        ' Stored so ConvertBack can return the whole colour with only red replaced; G, B and A
        ' come from the last Convert on this instance.
        mColor = rgb
        Return rgb.R.ToString
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim s As String = CStr(value)
        Dim r As Integer
        ' Empty or null text becomes 0, and anything above 255 becomes 255: "" gives 0, "300"
        ' gives 255 and "12" gives 12. Non-numeric text makes Integer.Parse throw. A negative
        ' number passes the upper check and then makes the Byte conversion throw
        ' OverflowException.
        If String.IsNullOrEmpty(s) Then
            r = 0
        Else
            If Integer.Parse(s) > 255 Then
                r = 255
            Else
                r = Integer.Parse(s)
            End If
        End If

        ' The assignment changes mColor in place because it targets a field, not a copy returned
        ' by a property.
        mColor.R = CType(r, Byte)

        Return mColor
    End Function
End Class

Public Class RgbToGreenConverter
    Implements IValueConverter

    ''' <summary>
    ''' Same scheme as RgbToRedConverter for green, with the same clamping and the same exceptions
    ''' on bad text.
    ''' </summary>
    Private mColor As Color

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Dim rgb As Color = CType(value, Color)
        mColor = rgb
        Return rgb.G.ToString
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim s As String = CStr(value)
        Dim g As Integer
        If String.IsNullOrEmpty(s) Then
            g = 0
        Else
            If Integer.Parse(s) > 255 Then
                g = 255
            Else
                g = Integer.Parse(s)
            End If
        End If

        mColor.G = CType(g, Byte)
        Return mColor
    End Function
End Class

Public Class RgbToBlueConverter
    Implements IValueConverter

    ''' <summary>
    ''' Same scheme for blue; the returned colour keeps R, G and A from the last Convert.
    ''' </summary>
    Private mColor As Color

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Dim rgb As Color = CType(value, Color)
        mColor = rgb
        Return rgb.B.ToString
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim s As String = CStr(value)
        Dim b As Integer
        If String.IsNullOrEmpty(s) Then
            b = 0
        Else
            If Integer.Parse(s) > 255 Then
                b = 255
            Else
                b = Integer.Parse(s)
            End If
        End If

        mColor.B = CType(b, Byte)

        Return mColor
    End Function
End Class

Public Class RgbToAlphaConverter
    Implements IValueConverter

    Private mColor As Color

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Dim rgb As Color = CType(value, Color)
        mColor = rgb
        Return rgb.A.ToString
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim s As String = CStr(value)
        Dim a As Integer
        If String.IsNullOrEmpty(s) Then
            a = 0
        Else
            If Integer.Parse(s) > 255 Then
                a = 255
            Else
                a = Integer.Parse(s)
            End If
        End If

        ' Empty text gives alpha 0, which makes the returned colour fully transparent.
        mColor.A = CType(a, Byte)

        Return mColor
    End Function
End Class

Public Class RgbToHslConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Dim rgb As Color = CType(value, Color)

        Dim hsl As HslColor = HslColor.FromColor(rgb)

        Return hsl
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' DirectCast throws InvalidCastException when the bound value is some other non-Nothing
        ' type.
        Dim hsl As HslColor = DirectCast(value, HslColor)
        Return HslColor.ToColor(hsl)
    End Function
End Class

Public Class RgbToHexConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Dim rgb As Color = CType(value, Color)

        ' WPF formats an ordinary Color as "#AARRGGBB". Dropping the first three characters
        ' removes the # and the alpha digits, so opaque red "#FFFF0000" becomes "FF0000". Alpha is
        ' lost, which leaves no way to convert back.
        Dim s As String = rgb.ToString
        Return s.Substring(3)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
