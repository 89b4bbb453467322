Imports System.Windows.Media

''' <summary>
''' A colour as hue H in degrees (0 to 360, where 360 is 0), and saturation S and lightness L as
''' fractions from 0 to 1.
''' </summary>
Public Structure HslColor
    Public H As Double
    Public S As Double
    Public L As Double

    Public Sub New(ByVal h As Double, ByVal s As Double, ByVal l As Double)
        Me.H = h
        Me.S = s
        Me.L = l
    End Sub

    ''' <summary>
    ''' Alpha is dropped. A grey has H and S 0.
    ''' </summary>
    Public Shared Function FromColor(ByVal color As Color) As HslColor
        ' Channels are scaled to 0..1. Example: pure red (255,0,0) gives max 1, min 0, delta 1 and
        ' L 0.5, so S is 1/(1+0) = 1 and H is 0.
        Dim r As Double = color.R / 255, g As Double = color.G / 255, b As Double = color.B / 255
        Dim max As Double = Math.Max(r, Math.Max(g, b))
        Dim min As Double = Math.Min(r, Math.Min(g, b))
        Dim delta As Double = max - min
        Dim hsl As New HslColor(0, 0, (max + min) / 2)
        If delta > 0 Then
            ' Above L 0.5 the divisor becomes 2-max-min, which keeps S within 0..1 for light
            ' colours.
            hsl.S = If(hsl.L > 0.5, delta / (2 - max - min), delta / (max + min))
            If max = r Then
                ' Adding 6 keeps the hue non-negative when blue exceeds green. Magenta (255,0,255)
                ' gives (0-1)/1+6 = 5, so H is 300.
                hsl.H = ((g - b) / delta + If(g < b, 6, 0)) * 60
            ElseIf max = g Then
                hsl.H = ((b - r) / delta + 2) * 60
            Else
                hsl.H = ((r - g) / delta + 4) * 60
            End If
        End If
        Return hsl
    End Function

    ''' <summary>
    ''' Always opaque (alpha 255).
    ''' </summary>
    Public Shared Function ToColor(ByVal hsl As HslColor) As Color
        Dim q As Double = If(hsl.L < 0.5, hsl.L * (1 + hsl.S), hsl.L + hsl.S - hsl.L * hsl.S)
        Dim p As Double = 2 * hsl.L - q
        ' Any hue is wrapped into 0..1. For example, -30 Mod 360 is -30, plus 360 is 330, giving
        ' 0.9167.
        Dim hue As Double = ((hsl.H Mod 360 + 360) Mod 360) / 360
        ' Red samples a third ahead of the hue and blue a third behind. For H 0, S 1 and L 0.5, q
        ' is 1 and p is 0, so the result is (255,0,0).
        Return Color.FromArgb(255, Channel(p, q, hue + 1 / 3), Channel(p, q, hue), Channel(p, q, hue - 1 / 3))
    End Function

    Private Shared Function Channel(ByVal p As Double, ByVal q As Double, ByVal t As Double) As Byte
        ' Wraps the shifted hue back into 0..1, so -1/3 becomes 2/3.
        If t < 0 Then t += 1
        If t > 1 Then t -= 1
        Dim value As Double = p
        ' Rises from p to q over the first sixth, holds q up to one half, and falls back to p by
        ' two thirds. Beyond that it stays at p.
        If t < 1 / 6 Then
            value = p + (q - p) * 6 * t
        ElseIf t < 1 / 2 Then
            value = q
        ElseIf t < 2 / 3 Then
            value = p + (q - p) * (2 / 3 - t) * 6
        End If
        ' Math.Round rounds halves to even here. The value lies within 0..255 only while S and L
        ' lie within 0..1.
        Return CByte(Math.Round(value * 255))
    End Function
End Structure
