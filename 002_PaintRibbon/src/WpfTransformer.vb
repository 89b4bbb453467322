' Rotates, flips, resizes and crops documents, and turns a single layer grey in place. Each
' document-level operation builds a new Document and runs every layer through its matching layer
' helper. It then restores the selected layer by position, copies the IsNew flag and marks the
' result unsaved, leaving the original document untouched. Most helpers draw the layer's image in
' a fresh Image inside a fresh Canvas with a layout transform or size, render that to a 96 DPI
' bitmap and copy its pixels into a resized clone of the layer; cropping copies a CroppedBitmap
' instead. The mImage, mCanvas and mScaleTransform fields are assigned new instances by the
' helpers that use them and carry nothing from one call to the next.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Public Class WpfTransformer
    Implements ITransformer

#Region "private members"
    Private mImage As System.Windows.Controls.Image
    Private mCanvas As System.Windows.Controls.Canvas
    Private mScaleTransform As ScaleTransform
#End Region

    Public Function Rotate(originalDocument As Document, angle As Double) As Document Implements ITransformer.Rotate
        Dim originalList As LayerList = originalDocument.Layers
        ' Only 180 keeps the size; any other angle swaps width and height, so 800x600 at 90
        ' becomes 600x800.
        Dim canvasWidth As Integer = If(angle = 180, originalDocument.Width, originalDocument.Height)
        Dim canvasHeight As Integer = If(angle = 180, originalDocument.Height, originalDocument.Width)
        Dim selectedLayerIndex As Integer = originalDocument.Layers.IndexOf(originalDocument.SelectedLayer)
        Dim newDoc = New Document(canvasWidth, canvasHeight)
        newDoc.FileName = originalDocument.FileName
        For Each layer In originalList
            newDoc.AddLayer(RotateLayer(layer, angle))
        Next

        ' Layers are added in the original order, so the saved index picks the transformed
        ' counterpart of the layer that was selected.
        newDoc.SelectedLayer = newDoc.Layers(selectedLayerIndex)
        newDoc.IsSaved = False
        newDoc.IsNew = originalDocument.IsNew
        Return newDoc
    End Function

    Private Function RotateLayer(originalLayer As IPixelSource, angle As Double) As IPixelSource
        Dim canvasWidth As Integer = If(angle = 180, originalLayer.Width, originalLayer.Height)
        Dim canvasHeight As Integer = If(angle = 180, originalLayer.Height, originalLayer.Width)
        mImage = New System.Windows.Controls.Image()
        mImage.Source = originalLayer.Image
        mCanvas = New System.Windows.Controls.Canvas()
        mCanvas.Children.Add(mImage)
        ' As a layout transform the rotation is applied before arrangement, so the rotated content
        ' is placed back inside the positive canvas area rather than turning off-screen around the
        ' origin.
        mCanvas.LayoutTransform = New RotateTransform(angle)
        mCanvas.Arrange(New Rect(0, 0, canvasWidth, canvasHeight))
        Dim newBmp = New RenderTargetBitmap(canvasWidth, canvasHeight, 96.0, 96.0, PixelFormats.[Default])
        newBmp.Render(mCanvas)
        ' The clone takes the new size and then has its whole pixel buffer overwritten by the
        ' render; as in every helper, Invalidate follows once Data holds the final pixels.
        Dim newLayer = CType(originalLayer, Layer).Clone(canvasWidth, canvasHeight)
        newBmp.CopyPixels(newLayer.Data, newLayer.Stride, 0)
        newLayer.Invalidate()
        Return newLayer
    End Function

    Public Function Flip(originalDocument As Document, orientation As FlipOrientation) As Document Implements ITransformer.Flip
        Dim originalList As LayerList = originalDocument.Layers
        Dim selectedLayerIndex As Integer = originalDocument.Layers.IndexOf(originalDocument.SelectedLayer)
        Dim newDoc = New Document(originalDocument.Width, originalDocument.Height)
        newDoc.FileName = originalDocument.FileName
        For Each layer In originalList
            newDoc.AddLayer(FlipLayer(layer, orientation))
        Next

        newDoc.SelectedLayer = newDoc.Layers(selectedLayerIndex)
        newDoc.IsSaved = False
        newDoc.IsNew = originalDocument.IsNew
        Return newDoc
    End Function

    Private Function FlipLayer(originalLayer As IPixelSource, orientation As FlipOrientation) As IPixelSource
        Dim canvasWidth As Integer = originalLayer.Width
        Dim canvasHeight As Integer = originalLayer.Height
        mImage = New System.Windows.Controls.Image()
        ' Explicit sizes on both the Image and the Canvas make the mirrored bounds exactly the
        ' layer's size, so the flip lands back on the same rectangle.
        mImage.Width = canvasWidth
        mImage.Height = canvasHeight
        mImage.Source = originalLayer.Image
        mCanvas = New System.Windows.Controls.Canvas()
        mCanvas.Width = canvasWidth
        mCanvas.Height = canvasHeight
        mCanvas.Children.Add(mImage)
        ' A -1 scale on one axis mirrors across that axis: Horizontal negates X, and any other
        ' orientation negates Y.
        mScaleTransform = If(orientation = FlipOrientation.Horizontal, New ScaleTransform(-1.0, 1.0), New ScaleTransform(1.0, -1.0))
        mCanvas.LayoutTransform = mScaleTransform
        mCanvas.Arrange(New Rect(0, 0, canvasWidth, canvasHeight))
        Dim newBmp = New RenderTargetBitmap(canvasWidth, canvasHeight, 96.0, 96.0, PixelFormats.[Default])
        newBmp.Render(mCanvas)
        Dim newLayer = CType(originalLayer, Layer).Clone(canvasWidth, canvasHeight)
        newBmp.CopyPixels(newLayer.Data, newLayer.Stride, 0)
        newLayer.Invalidate()
        Return newLayer
    End Function

    Public Function Resize(originalDocument As Document, width As Integer, height As Integer, stretchMode As Stretch) As Document Implements ITransformer.Resize
        Dim originalList As LayerList = originalDocument.Layers
        Dim selectedLayerIndex As Integer = originalDocument.Layers.IndexOf(originalDocument.SelectedLayer)
        Dim newDoc = New Document(width, height)
        newDoc.FileName = originalDocument.FileName
        For Each layer In originalList
            newDoc.AddLayer(ResizeLayer(layer, width, height, stretchMode))
        Next

        newDoc.SelectedLayer = newDoc.Layers(selectedLayerIndex)
        newDoc.IsNew = originalDocument.IsNew
        newDoc.IsSaved = False
        Return newDoc
    End Function

    Private Function ResizeLayer(originalLayer As IPixelSource, bitmapWidth As Integer, bitmapHeight As Integer, stretchMode As Stretch) As IPixelSource
        mImage = New System.Windows.Controls.Image()
        mImage.Stretch = stretchMode
        mImage.Source = originalLayer.Image

        ' Only Fill gets an explicit Image size matching the target; other stretch modes leave the
        ' Image unsized within the Canvas, while the rendered bitmap is still bitmapWidth by
        ' bitmapHeight.
        If (stretchMode = Stretch.Fill) Then
            mImage.Width = bitmapWidth
            mImage.Height = bitmapHeight
        End If

        mCanvas = New System.Windows.Controls.Canvas()
        mCanvas.Children.Add(mImage)
        mCanvas.Arrange(New Rect(0, 0, bitmapWidth, bitmapHeight))
        Dim newBmp = New RenderTargetBitmap(bitmapWidth, bitmapHeight, 96.0, 96.0, PixelFormats.[Default])
        newBmp.Render(mCanvas)
        Dim newLayer = CType(originalLayer, Layer).Clone(bitmapWidth, bitmapHeight)
        newBmp.CopyPixels(newLayer.Data, newLayer.Stride, 0)
        newLayer.Invalidate()
        Return newLayer
    End Function

    Public Function Crop(originalDocument As Document, rect As System.Windows.Int32Rect) As Document Implements ITransformer.Crop
        Dim originalList As LayerList = originalDocument.Layers
        Dim selectedLayerIndex As Integer = originalDocument.Layers.IndexOf(originalDocument.SelectedLayer)
        ' The document takes the rectangle's size as passed, while each layer is cut from the
        ' clamped rectangle in CropLayer.
        Dim newDoc = New Document(rect.Width, rect.Height)
        newDoc.FileName = originalDocument.FileName
        For Each layer In originalList
            newDoc.AddLayer(CropLayer(layer, rect))
        Next

        newDoc.SelectedLayer = newDoc.Layers(selectedLayerIndex)
        newDoc.IsNew = originalDocument.IsNew
        newDoc.IsSaved = False
        Return newDoc
    End Function

    Private Function CropLayer(originalLayer As IPixelSource, rect As System.Windows.Int32Rect) As IPixelSource
        ' Int32Rect is a structure passed by value, so this clamping changes only the local copy
        ' and each layer starts from the caller's rectangle.
        rect.X = If(rect.X < 0, 0, rect.X)
        rect.Y = If(rect.Y < 0, 0, rect.Y)
        ' Example: a 100x80 layer with X=-10, Y=5, Width=50, Height=100 gives X=0, Y=5, Width=50
        ' since 0+50 fits, and Height=80-5=75.
        rect.Width = If(rect.X + rect.Width > originalLayer.Width, originalLayer.Width - rect.X, rect.Width)
        rect.Height = If(rect.Y + rect.Height > originalLayer.Height, originalLayer.Height - rect.Y, rect.Height)
        Dim cropped As New CroppedBitmap(originalLayer.Image, rect)
        Dim newLayer = CType(originalLayer, Layer).Clone(rect.Width, rect.Height)
        cropped.CopyPixels(newLayer.Data, newLayer.Stride, 0)
        newLayer.Invalidate()
        Return newLayer
    End Function

    ''' <summary>
    ''' Unlike the other operations, this changes the given layer in place rather than producing a
    ''' new document.
    ''' </summary>
    Public Sub ApplyGrayscale(layer As IPixelSource) Implements ITransformer.ApplyGrayscale

        ' Gray32Float has no alpha channel, so the layer's own image masks the grey one and its
        ' alpha is kept.
        Dim formatConvertedBmp = New FormatConvertedBitmap()
        formatConvertedBmp.BeginInit()
        formatConvertedBmp.Source = layer.Image
        ' http://msdn.microsoft.com/en-us/library/system.windows.media.pixelformats.gray32float.aspx
        formatConvertedBmp.DestinationFormat = PixelFormats.Gray32Float
        formatConvertedBmp.EndInit()

        mImage = New System.Windows.Controls.Image()
        mImage.Source = formatConvertedBmp
        mImage.OpacityMask = New ImageBrush(layer.Image)
        mCanvas = New System.Windows.Controls.Canvas()
        mCanvas.Children.Add(mImage)
        mCanvas.Arrange(New Rect(0, 0, layer.Width, layer.Height))
        ' The render is explicitly Pbgra32 at the layer's size, matching the layer's buffer that
        ' CopyPixels then overwrites.
        Dim newBmp = New RenderTargetBitmap(layer.Width, layer.Height, 96.0, 96.0, PixelFormats.Pbgra32)
        newBmp.Render(mCanvas)
        newBmp.CopyPixels(layer.Data, layer.Stride, 0)
        layer.Invalidate()
    End Sub

End Class
