''' <summary>
''' Base for flood fill algorithms. It keeps the target layer's pixel array as returned by
''' IPixelSource.Data, its size, the color being replaced and the fill color; derived classes supply
''' FloodFill from a start point, optionally against another layer. CheckColor reads colors as
''' packed ARGB integers and matches when each RGB channel and then alpha differ by at most 25% of
''' 255, that is 63.75. Red 200 against 140 differs by 60 and passes; 200 against 136 differs by 64
''' and fails.
''' </summary>
Public MustInherit Class FloodFillerBase
    Private Const COLOR_TOLERANCE As Double = 0.25

    Protected mBitmapData As Integer()
    Protected mBitmapWidth As Integer
    Protected mBitmapHeight As Integer
    Protected mOldColor As Integer
    Protected mFillColor As Integer

    Public MustOverride Sub FloodFill(ByVal x As Integer, ByVal y As Integer)
    Public MustOverride Sub FloodFill(ByVal x As Integer, ByVal y As Integer, ByVal otherLayer As IPixelSource)

    Public Shared Function CheckColor(ByVal colorA As Integer, ByVal colorB As Integer) As Boolean
        Dim redA As Integer = (colorA >> 16) And &HFF
        Dim greenA As Integer = (colorA >> 8) And &HFF
        Dim blueA As Integer = (colorA) And &HFF
        Dim redB As Integer = (colorB >> 16) And &HFF
        Dim greenB As Integer = (colorB >> 8) And &HFF
        Dim blueB As Integer = (colorB) And &HFF
        Dim redDiff As Integer = Math.Abs(redA - redB)
        Dim greenDiff As Integer = Math.Abs(greenA - greenB)
        Dim blueDiff As Integer = Math.Abs(blueA - blueB)
        Dim maxDiff As Double = Math.Max(redDiff, Math.Max(greenDiff, blueDiff))
        Dim rgbCheck As Boolean = maxDiff / 255 <= COLOR_TOLERANCE

        If Not rgbCheck Then
            Return False
        End If

        Dim alphaA As Integer = (colorA >> 24) And &HFF
        Dim alphaB As Integer = (colorB >> 24) And &HFF
        Dim alphaDiff As Integer = Math.Abs(alphaA - alphaB)
        Dim alphaCheck As Boolean = alphaDiff / 255 <= COLOR_TOLERANCE

        Return alphaCheck
    End Function

    Public Sub New(ByVal bitmap As IPixelSource, ByVal oldColor As Integer, ByVal fillColor As Integer)
        mBitmapData = bitmap.Data : mBitmapWidth = bitmap.Width : mBitmapHeight = bitmap.Height : mOldColor = oldColor : mFillColor = fillColor
    End Sub
End Class
