Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

''' <summary>
''' A selection of any outline, given as a mask. The given array is kept, never changed; a new size
''' scales it to the shape (nearest pixel). On a canvas it shows the mask stretched to its size.
''' </summary>
Public Class AreaSelection
    Inherits SelectionBase

    Private mSource As Integer()
    Private mSourceWidth As Integer
    Private mSourceHeight As Integer
    Private mImage As BitmapSource

    ''' <summary>
    ''' Sets X, Y, Width and Height; Canvas.Left and Top are left to the caller.
    ''' </summary>
    Public Sub New(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal mask As Integer())
        Me.X = x
        Me.Y = y
        Me.Width = width
        Me.Height = height
        mSource = mask
        mSourceWidth = width
        mSourceHeight = height
        SetSelectionMask(mask)

        ' Selected pixels show in the marquee's colour, at the marquee's opacity.
        Dim pixels(width * height - 1) As Integer
        For i As Integer = 0 To pixels.Length - 1
            If IsSelected(mask(i)) Then pixels(i) = PaintUtilities.ConvertFromRGBToPixel(Colors.PowderBlue)
        Next
        mImage = BitmapSource.Create(width, height, 96, 96, PixelFormats.Pbgra32, Nothing, pixels, width * 4)
        Opacity = 0.5
        RenderOptions.SetBitmapScalingMode(Me, BitmapScalingMode.NearestNeighbor)
    End Sub

    Protected Overrides Function IsSelected(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer) As Boolean
        Return IsSelected(mSource((y * mSourceHeight \ height) * mSourceWidth + x * mSourceWidth \ width))
    End Function

    Protected Overrides Sub OnRender(ByVal drawingContext As DrawingContext)
        drawingContext.DrawImage(mImage, New Rect(RenderSize))
    End Sub
End Class
