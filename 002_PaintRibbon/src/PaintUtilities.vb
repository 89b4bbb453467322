' Shared helpers for the paint program: dialog filter strings, pixel/inch/centimetre conversion
' based on the main window's device scale, packing a color into one 32-bit ARGB integer, a
' pixel-by-pixel bitmap comparison, and off-screen rendering of an element into a pixel array. The
' pixel helpers treat each Integer as one 32-bit pixel, with alpha in the top byte and red, green
' and blue below it.
Imports System.Windows.Media.Imaging
Imports System.Windows.Media
Imports System.Windows
Imports System.Windows.Controls

Public Class PaintUtilities
    ''' <summary>
    ''' Dialog filters alternate description|pattern pairs, and the layer file extension from
    ''' Setting fills each {0}.
    ''' </summary>
    Public Shared SupportedFileExtensionFilter As String = String.Format("All image files (*.{0}, *.bmp, *.jpg, *.jpeg, *.png, *.tif, *.tiff)|*.{0}; *.bmp;*.jpg;*.jpeg;*.png;*.tif;*.tiff|PaintRibbon files (*.{0})|*.{0}", Setting.LayerFileExtension)
    Public Shared BmpFileExtensionFilter As String = "BMP (*.bmp)|*.bmp"
    Public Shared JpgFileExtensionFilter As String = "JPG (*.jpg, *.jpeg, *.jpe, *.jfif)|*.jpg; *.jpeg; *.jpe; *.jfif"
    Public Shared PngFileExtensionFilter As String = "PNG (*.png)|*.png"
    Public Shared TiffFileExtensionFilter As String = "TIFF (*.tif, *.tiff)|*.tif; *.tiff"
    Public Shared PaintFileExtensionFilter As String = String.Format("PaintRibbon files (*.{0})|*.{0}", Setting.LayerFileExtension)
    Public Shared ConfigFileExtensionFilter As String = "INI (*.ini)|*.ini"

    Public Const TransparentColorValue As Integer = &H0

    Public Const FileStorageDirectory As String = "PaintRibbon Resources"
    Public Const SettingFileName As String = "Setting.ini"

    ''' <summary>
    ''' Returns True only when both bitmaps exist, have the same pixel size, and every pixel has
    ''' equal red, green and blue. Alpha is masked out and never compared, and 32 bits per pixel are
    ''' assumed.
    ''' </summary>
    Public Shared Function CompareBitmap(ByVal bitmapA As BitmapSource, ByVal bitmapB As BitmapSource) As Boolean
        If bitmapA Is Nothing Or bitmapB Is Nothing Then Return False
        If bitmapA.PixelWidth <> bitmapB.PixelWidth Or bitmapA.PixelHeight <> bitmapB.PixelHeight Then Return False

        Dim red1 As Integer, green1 As Integer, blue1 As Integer
        Dim red2 As Integer, green2 As Integer, blue2 As Integer
        Dim index As Integer

        Dim data1(bitmapA.PixelWidth * bitmapB.PixelHeight * 4 - 1) As Integer
        bitmapA.CopyPixels(data1, bitmapA.PixelWidth * 4, 0)

        Dim data2(bitmapB.PixelWidth * bitmapB.PixelHeight * 4 - 1) As Integer
        bitmapB.CopyPixels(data2, bitmapB.PixelWidth * 4, 0)

        For row As Integer = 0 To bitmapA.PixelHeight - 1
            For column As Integer = 0 To bitmapA.PixelWidth - 1
                index = row * bitmapA.PixelWidth + column

                red1 = (data1(index) >> 16) And &HFF
                green1 = (data1(index) >> 8) And &HFF
                blue1 = (data1(index)) And &HFF

                red2 = (data2(index) >> 16) And &HFF
                green2 = (data2(index) >> 8) And &HFF
                blue2 = (data2(index)) And &HFF

                If (red1 <> red2) Or (green1 <> green2) Or (blue1 <> blue2) Then
                    Return False
                End If
            Next
        Next

        Return True
    End Function

    Public Shared Function GetSystemDPI() As Double
        ' Scales the 96-DPI baseline by the main window's device transform, so an X scale of 1.25
        ' gives 120. The main window must already be connected to a presentation source.
        Return PresentationSource.FromVisual(Application.Current.MainWindow).CompositionTarget.TransformToDevice.M11 * 96
    End Function

    Public Shared Function ConvertFromPixelToInch(ByVal pixel As Integer) As Double
        Return pixel / GetSystemDPI()
    End Function

    Public Shared Function ConvertFromInchToPixel(ByVal inch As Double) As Integer
        Return CType(inch * GetSystemDPI(), Integer)
    End Function

    Public Shared Function ConvertFromPixelToCentimetres(ByVal pixel As Integer) As Double
        Return pixel * 2.54 / GetSystemDPI()
    End Function

    Public Shared Function ConvertFromCentimetresToPixel(ByVal centimetres As Double) As Integer
        ' One inch is 2.54 cm, so at 96 DPI 1 cm is 37.795 pixels, which CType rounds to 38 rather
        ' than truncating.
        Return CType(centimetres / 2.54 * GetSystemDPI(), Integer)
    End Function

    Public Shared Function ConvertFromRGBToPixel(ByVal color As System.Windows.Media.Color) As Integer
        ' Packs the bytes as A, R, G, B from high to low, so opaque red gives &HFFFF0000, a
        ' negative Integer; UIModel.ConvertLongToRGB unpacks this same layout.
        Return (CType(color.A, Integer) << 24) Or (CType(color.R, Integer) << 16) Or (CType(color.G, Integer) << 8) Or CType(color.B, Integer)
    End Function

    Public Shared Function RenderVisual(ByVal visual As FrameworkElement) As Int32()
        ' Put the element in a dummy canvas
        Dim canvas As New Canvas()
        ' The element becomes the canvas's child, so it must not already have a parent. Its Width
        ' and Height must be set explicitly, because they size both the arrange rectangle and the
        ' bitmap.
        canvas.Children.Add(visual)
        canvas.Arrange(New Rect(0, 0, visual.Width, visual.Height))

        ' Render data for the bound and store in the data array
        Dim bitmap As New RenderTargetBitmap(CType(visual.Width, Integer), CType(visual.Height, Integer), 96.0, 96.0, System.Windows.Media.PixelFormats.Default)
        bitmap.Render(canvas)

        ' The array holds one Int32 per 32-bit pixel at 96 DPI, Width*Height pixels row by row,
        ' copied with a stride of Width*4 bytes.
        Dim pixels(CType(visual.Width * visual.Height, Integer) - 1) As Int32
        bitmap.CopyPixels(pixels, CType(visual.Width * 4, Integer), 0)

        Return pixels
    End Function
End Class
