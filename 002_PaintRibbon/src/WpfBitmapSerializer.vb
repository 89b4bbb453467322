' Loads an image file into a new single-layer document, and saves a document by flattening all its
' layers into one picture encoded as BMP, JPEG, PNG, GIF or TIFF. Opening decodes the file,
' converts it to premultiplied 32-bit BGRA and copies it into a layer named Background. Every save
' override follows the same path: MergeLayersToBitmap renders the layers to a bitmap, then
' SaveToFile wraps it in a frame and writes it with the encoder that override chooses.
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.IO
Imports System.Windows
Public Class WpfBitmapSerializer
    Inherits BitmapSerializerBase

    Protected Overrides Function OnOpen(filePath As String) As Document
        Dim imageSource = New BitmapImage()
        imageSource.BeginInit()
        imageSource.UriSource = New Uri(filePath)
        ' Read whole at once, so the file is not held open and can be saved over later.
        imageSource.CacheOption = BitmapCacheOption.OnLoad
        imageSource.EndInit()
        Dim newDoc = New Document(imageSource.PixelWidth, imageSource.PixelHeight)
        Dim newLayer = New Layer(imageSource.PixelWidth, imageSource.PixelHeight)
        newLayer.Name = "Background"
        ' The conversion makes the copied pixels Pbgra32 whatever format the file used, and they
        ' are written straight into the layer's buffer using the layer's own stride.
        Call New FormatConvertedBitmap(imageSource, PixelFormats.Pbgra32, Nothing, 0).CopyPixels(newLayer.Data, newLayer.Stride, 0)
        Dim i As Integer = 0
        For x As Integer = 0 To newLayer.Width - 1
            For y As Integer = 0 To newLayer.Height - 1
                i = y * newLayer.Width + x
                ' The top byte of each packed value is alpha; any pixel with alpha 0 is cleared to
                ' 0, so &H00FF0000 becomes 0 and fully transparent pixels never keep stray colour
                ' bytes.
                Dim alpha As Integer = (newLayer.Data(i) >> 24) And &HFF
                If alpha = 0 Then
                    newLayer.Data(i) = 0
                End If
            Next
        Next
        newLayer.Invalidate()
        newDoc.AddLayer(newLayer)
        Return newDoc
    End Function

    Private Sub SaveToFile(bitmap As ImageSource, filePath As String, encoder As BitmapEncoder)

        Dim frame = BitmapFrame.Create(DirectCast(bitmap, BitmapSource))
        encoder.Frames.Add(frame)

        ' File.Create overwrites any existing file at the path.
        Using stream = File.Create(filePath)
            encoder.Save(stream)
        End Using
    End Sub

    Private Function MergeLayersToBitmap(document As Document) As ImageSource
        Dim bitmapWidth As Integer = document.Width
        Dim bitmapHeight As Integer = document.Height
        Dim c = New Canvas()

        ' Layers are added as canvas children in list order, so later layers are drawn over
        ' earlier ones.
        For Each pixelSource As IPixelSource In document.Layers
            Dim sourceImage = New System.Windows.Controls.Image()
            sourceImage.Source = pixelSource.Image
            c.Children.Add(sourceImage)
        Next

        c.Arrange(New Rect(0, 0, bitmapWidth, bitmapHeight))
        ' At 96 DPI one layout unit equals one pixel, so the render covers exactly the document's
        ' width and height.
        Dim renderBmp = New RenderTargetBitmap(bitmapWidth, bitmapHeight, 96.0, 96.0, PixelFormats.[Default])
        renderBmp.Render(c)
        Return renderBmp
    End Function

    Protected Overrides Sub OnSaveBmp(document As Document, filePath As String)
        Dim renderBmp = MergeLayersToBitmap(document)
        SaveToFile(renderBmp, filePath, New BmpBitmapEncoder())
    End Sub

    Protected Overrides Sub OnSaveJpg(document As Document, filePath As String)
        Dim renderBmp = MergeLayersToBitmap(document)
        SaveToFile(renderBmp, filePath, New JpegBitmapEncoder())
    End Sub

    Protected Overrides Sub OnSavePng(document As Document, filePath As String)
        Dim renderBmp = MergeLayersToBitmap(document)
        SaveToFile(renderBmp, filePath, New PngBitmapEncoder())
    End Sub

    Protected Overrides Sub OnSaveGif(document As Document, filePath As String)
        Dim renderBmp = MergeLayersToBitmap(document)
        SaveToFile(renderBmp, filePath, New GifBitmapEncoder())
    End Sub

    Protected Overrides Sub OnSaveTiff(document As Document, filePath As String)
        Dim renderBmp = MergeLayersToBitmap(document)
        SaveToFile(renderBmp, filePath, New TiffBitmapEncoder())
    End Sub

    Public Sub New(customSerializer As ICustomSerializer)
        MyBase.New(customSerializer)
    End Sub

End Class
