' Single shared application model for the paint program. It is a DependencyObject with a private
' constructor, and its one instance, reached through Instance, holds the current document,
' selection and editor, the drawing colors, the font and the view options as dependency properties
' behind shared wrapper properties the UI can bind to. Setting CurrentDocument or CurrentEditor
' raises an event with the old and new values, and ForeColor and BackColor also raise
' PropertyChanged. Shared methods act on layers and selections: resizing a document, grayscale and
' sepia filters, inverting a selection, and moving pixel arrays to and from bitmaps, each pixel
' being one Integer with alpha in its high byte.
Imports System
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Ink
Imports System.Collections.Generic

Public Class UIModel
    Inherits DependencyObject
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' The constructor is private so the only instance is the one UIModelCreator builds, and every
    ''' shared property reads and writes that instance.
    ''' </summary>
    Private Sub New()

    End Sub

#Region "Global event"
    Public Event CurrentDocumentChanged As DocumentChangedEventHandler
    ''' <summary>
    ''' Only the CurrentDocument setter calls this, after the new value is stored, so handlers
    ''' reading CurrentDocument already see the new document.
    ''' </summary>
    Protected Sub RaiseDocumentChanged(ByVal oldDocument As Document, ByVal newDocument As Document)
        RaiseEvent CurrentDocumentChanged(oldDocument, newDocument)
    End Sub

    Public Event CurrentEditorChanged As EditorChangedEventHandler
    Protected Sub RaiseEditorChanged(ByVal oldEditor As EditorBase, ByVal newEditor As EditorBase)
        RaiseEvent CurrentEditorChanged(oldEditor, newEditor)
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Only ForeColor and BackColor call this; the other properties rely on dependency property
    ''' change tracking alone.
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub
#End Region

#Region "Dependency Property"
    ''' <summary>
    ''' Each registration names the wrapper, the value type and the owner. The metadata supplies the
    ''' value GetValue returns before anything is set, so ForeColor starts red, BackColor blue, and
    ''' the font Arial at 12.
    ''' </summary>
    Public Shared ReadOnly CurrentDocumentProperty As DependencyProperty = DependencyProperty.Register("CurrentDocument", GetType(Document), GetType(UIModel), New PropertyMetadata())
    Public Shared ReadOnly CurrentSelectorProperty As DependencyProperty = DependencyProperty.Register("CurrentSelector", GetType(SelectionBase), GetType(UIModel), New PropertyMetadata())
    Public Shared ReadOnly CurrentEditorProperty As DependencyProperty = DependencyProperty.Register("CurrentEditor", GetType(EditorBase), GetType(UIModel), New PropertyMetadata())
    ''' <summary>
    ''' Shared field initializers run in declaration order, so this list must be created before
    ''' RecentDocumentsProperty uses it as the default value. Until RecentDocuments is set, every
    ''' read returns this same list object.
    ''' </summary>
    Private Shared mRecentDocument As New RecentDocumentList
    Public Shared ReadOnly RecentDocumentsProperty As DependencyProperty = DependencyProperty.Register("RecentDocuments", GetType(RecentDocumentList), GetType(UIModel), New PropertyMetadata(mRecentDocument))
    Public Shared ReadOnly MousePositionProperty As DependencyProperty = DependencyProperty.Register("MousePosition", GetType(String), GetType(UIModel), New PropertyMetadata(String.Empty))
    Public Shared ReadOnly StatusMessageProperty As DependencyProperty = DependencyProperty.Register("StatusMessage", GetType(String), GetType(UIModel), New PropertyMetadata(String.Empty))
    Public Shared ReadOnly ForeColorProperty As DependencyProperty = DependencyProperty.Register("ForeColor", GetType(Color), GetType(UIModel), New PropertyMetadata(Colors.Red))
    Public Shared ReadOnly BackColorProperty As DependencyProperty = DependencyProperty.Register("BackColor", GetType(Color), GetType(UIModel), New PropertyMetadata(Colors.Blue))
    ''' <summary>
    ''' This is declared before FontProperty for the same initialization-order reason as
    ''' mRecentDocument.
    ''' </summary>
    Private Shared mDefaultFontFamily As New FontFamily("Arial")
    Public Shared ReadOnly FontProperty As DependencyProperty = DependencyProperty.Register("Font", GetType(FontFamily), GetType(UIModel), New PropertyMetadata(mDefaultFontFamily))
    Public Shared ReadOnly FontSizeProperty As DependencyProperty = DependencyProperty.Register("FontSize", GetType(Double), GetType(UIModel), New PropertyMetadata(Convert.ToDouble(12)))
    Public Shared ReadOnly IsBoldProperty As DependencyProperty = DependencyProperty.Register("IsBold", GetType(Boolean), GetType(UIModel), New PropertyMetadata(False))
    Public Shared ReadOnly IsItalicProperty As DependencyProperty = DependencyProperty.Register("IsItalic", GetType(Boolean), GetType(UIModel), New PropertyMetadata(False))
    Public Shared ReadOnly IsUnderlineProperty As DependencyProperty = DependencyProperty.Register("IsUnderline", GetType(Boolean), GetType(UIModel), New PropertyMetadata(False))
    Public Shared ReadOnly ShowStatusBarProperty As DependencyProperty = DependencyProperty.Register("ShowStatusBar", GetType(Boolean), GetType(UIModel), New PropertyMetadata(True))
    Public Shared ReadOnly ShowLayerWindowProperty As DependencyProperty = DependencyProperty.Register("ShowLayerWindow", GetType(Boolean), GetType(UIModel), New PropertyMetadata(True))
    Public Shared ReadOnly ShowColorWindowProperty As DependencyProperty = DependencyProperty.Register("ShowColorWindow", GetType(Boolean), GetType(UIModel), New PropertyMetadata(True))
    Public Shared ReadOnly ShowResizeAdornerProperty As DependencyProperty = DependencyProperty.Register("ShowResizeAdorner", GetType(Boolean), GetType(UIModel), New PropertyMetadata(True))
    Public Shared ReadOnly SettingStorageProperty As DependencyProperty = DependencyProperty.Register("SettingStorage", GetType(SettingStorage), GetType(UIModel), New PropertyMetadata(SettingStorage.File))
    Public Shared ReadOnly BrushModeProperty As DependencyProperty = DependencyProperty.Register("BrushMode", GetType(BrushMode), GetType(UIModel), New PropertyMetadata(BrushMode.Filled))
    Public Shared ReadOnly StrokeModeProperty As DependencyProperty = DependencyProperty.Register("StrokeMode", GetType(StrokeMode), GetType(UIModel), New PropertyMetadata(StrokeMode.FullLine))
#End Region

#Region "Dependency Property access"
    ''' <summary>
    ''' Dependency objects check thread access, so this wrapper and every other one must be used on
    ''' the thread that created the instance.
    ''' </summary>
    Public Shared Property CurrentDocument() As Document
        Get
            Return CType(Instance.GetValue(CurrentDocumentProperty), Document)
        End Get
        Set(ByVal value As Document)
            ' The old value is read before SetValue so the event can report both values. The event
            ' is raised even when the same document is set again.
            Dim oldDocument As Document = CType(Instance.GetValue(CurrentDocumentProperty), Document)
            Instance.SetValue(CurrentDocumentProperty, value)
            Instance.RaiseDocumentChanged(oldDocument, value)
        End Set
    End Property

    Public Shared Property CurrentSelector() As SelectionBase
        Get
            Return CType(Instance.GetValue(CurrentSelectorProperty), SelectionBase)
        End Get
        Set(ByVal value As SelectionBase)
            ' Unlike CurrentDocument and CurrentEditor, replacing the selector raises no event of
            ' its own.
            Instance.SetValue(CurrentSelectorProperty, value)
        End Set
    End Property

    Public Shared Property CurrentEditor() As EditorBase
        Get
            Return CType(Instance.GetValue(CurrentEditorProperty), EditorBase)
        End Get
        Set(ByVal value As EditorBase)
            ' Uses the same old/new pattern as CurrentDocument, firing on every set.
            Dim oldEditor As EditorBase = CType(Instance.GetValue(CurrentEditorProperty), EditorBase)
            Instance.SetValue(CurrentEditorProperty, value)
            Instance.RaiseEditorChanged(oldEditor, value)
        End Set
    End Property

    Public Shared Property RecentDocuments() As RecentDocumentList
        Get
            Return CType(Instance.GetValue(RecentDocumentsProperty), RecentDocumentList)
        End Get
        Set(ByVal value As RecentDocumentList)
            Instance.SetValue(RecentDocumentsProperty, value)
        End Set
    End Property

    Public Shared Property MousePosition() As String
        Get
            Return CType(Instance.GetValue(MousePositionProperty), String)
        End Get
        Set(ByVal value As String)
            Instance.SetValue(MousePositionProperty, value)
        End Set
    End Property

    Public Shared Property StatusMessage() As String
        Get
            Return CType(Instance.GetValue(StatusMessageProperty), String)
        End Get
        Set(ByVal value As String)
            Instance.SetValue(StatusMessageProperty, value)
        End Set
    End Property

    Public Shared Property ForeColor() As Color
        Get
            Dim value As Object = Instance.GetValue(ForeColorProperty)
            ' Color is a structure, so Nothing here yields the all-zero color.
            If value Is Nothing Then Return Nothing
            Return CType(value, Color)
        End Get
        Set(ByVal value As Color)
            Instance.SetValue(ForeColorProperty, value)
            ' PropertyChanged is raised in addition to the dependency property change, for
            ' INotifyPropertyChanged listeners. It fires on every set, even when the color is
            ' unchanged.
            Instance.NotifyPropertyChanged("ForeColor")
        End Set
    End Property

    Public Shared Property BackColor() As Color
        Get
            Dim value As Object = Instance.GetValue(BackColorProperty)
            If value Is Nothing Then Return Nothing
            Return CType(value, Color)
        End Get
        Set(ByVal value As Color)
            Instance.SetValue(BackColorProperty, value)
            Instance.NotifyPropertyChanged("BackColor")
        End Set
    End Property

    Public Shared Property StrokeThickness() As Double
        Get
            Return Instance.mStrokeThickness
        End Get
        Set(ByVal value As Double)
            Instance.mStrokeThickness = value
        End Set
    End Property
    ''' <summary>
    ''' This is a plain field rather than a dependency property, so setting StrokeThickness raises
    ''' neither a dependency property change nor PropertyChanged.
    ''' </summary>
    Private mStrokeThickness As Double = 1

    Public Shared Property Font() As FontFamily
        Get
            Return CType(Instance.GetValue(FontProperty), FontFamily)
        End Get
        Set(ByVal value As FontFamily)
            Instance.SetValue(FontProperty, value)
        End Set
    End Property

    Public Shared Property FontSize() As Double
        Get
            Return CType(Instance.GetValue(FontSizeProperty), Double)
        End Get
        Set(ByVal value As Double)
            Instance.SetValue(FontSizeProperty, value)
        End Set
    End Property

    Public Shared Property IsBold() As Boolean
        Get
            Return CType(Instance.GetValue(IsBoldProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Instance.SetValue(IsBoldProperty, value)
        End Set
    End Property

    Public Shared Property IsItalic() As Boolean
        Get
            Return CType(Instance.GetValue(IsItalicProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Instance.SetValue(IsItalicProperty, value)
        End Set
    End Property

    Public Shared Property IsUnderline() As Boolean
        Get
            Return CType(Instance.GetValue(IsUnderlineProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Instance.SetValue(IsUnderlineProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' A new list is built on every read, so changes to a returned list are not kept. It holds 8 to
    ''' 20 in steps of 1 (13 sizes), 22 to 28 in steps of 2 (4 sizes), then six larger sizes, 23 in
    ''' all.
    ''' </summary>
    Public Shared ReadOnly Property FontSizes() As ICollection(Of Double)
        Get
            Dim list As New List(Of Double)
            For i As Double = 8 To 20
                list.Add(i)
            Next i
            For i As Double = 22 To 28 Step 2
                list.Add(i)
            Next i
            list.Add(32)
            list.Add(36)
            list.Add(40)
            list.Add(48)
            list.Add(56)
            list.Add(72)
            Return list
        End Get
    End Property

    ''' <summary>
    ''' Created with the instance and never replaced; Transformer only exposes it read-only.
    ''' </summary>
    Private mTransformer As ITransformer = New WpfTransformer()
    Public Shared ReadOnly Property Transformer() As ITransformer
        Get
            Return Instance.mTransformer
        End Get
    End Property

    Public Shared Property ShowStatusBar() As Boolean
        Get
            Return CType(Instance.GetValue(ShowStatusBarProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Instance.SetValue(ShowStatusBarProperty, value)
        End Set
    End Property

    Public Shared Property ShowLayerWindow() As Boolean
        Get
            Return CType(Instance.GetValue(ShowLayerWindowProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Instance.SetValue(ShowLayerWindowProperty, value)
        End Set
    End Property

    Public Shared Property ShowColorWindow() As Boolean
        Get
            Return CType(Instance.GetValue(ShowColorWindowProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Instance.SetValue(ShowColorWindowProperty, value)
        End Set
    End Property

    Public Shared Property ShowResizeAdorner() As Boolean
        Get
            Return CType(Instance.GetValue(ShowResizeAdornerProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Instance.SetValue(ShowResizeAdornerProperty, value)
        End Set
    End Property

    Public Shared Property SettingStorage() As SettingStorage
        Get
            Return CType(Instance.GetValue(SettingStorageProperty), SettingStorage)
        End Get
        Set(ByVal value As SettingStorage)
            Instance.SetValue(SettingStorageProperty, value)
        End Set
    End Property

    Public Shared Property BrushMode() As BrushMode
        Get
            Return CType(Instance.GetValue(BrushModeProperty), BrushMode)
        End Get
        Set(ByVal value As BrushMode)
            Instance.SetValue(BrushModeProperty, value)
        End Set
    End Property

    Public Shared Property StrokeMode() As StrokeMode
        Get
            Return CType(Instance.GetValue(StrokeModeProperty), StrokeMode)
        End Get
        Set(ByVal value As StrokeMode)
            Instance.SetValue(StrokeModeProperty, value)
        End Set
    End Property
#End Region

#Region "Method"
    ''' <summary>
    ''' The returned document is newly created at the requested size and holds each layer resized.
    ''' </summary>
    Public Shared Function Resize(ByVal originalDocument As Document, ByVal width As Integer, ByVal height As Integer) As Document
        ' Layers are resized one by one and added in the order LayerList enumerates them, so the
        ' new document keeps the same stacking order.
        Dim layers As LayerList = originalDocument.Layers
        Dim newDocument As New Document(width, height)
        For Each originalLayer As IPixelSource In layers
            newDocument.AddLayer(ResizeLayer(originalLayer, width, height))
        Next
        Return newDocument
    End Function

    ''' <summary>
    ''' Scales one layer to exactly bitmapWidth by bitmapHeight by drawing its image off screen.
    ''' Stretch.Fill ignores aspect ratio, so a 100x50 layer resized to 200x200 is doubled across
    ''' and quadrupled down. The layer must actually be a Layer, since the result comes from
    ''' Layer.Clone.
    ''' </summary>
    Public Shared Function ResizeLayer(ByVal originalLayer As IPixelSource, ByVal bitmapWidth As Integer, ByVal bitmapHeight As Integer) As IPixelSource

        ' Creating the Image object which is used to display the original image
        Dim imageObj As New Image()
        imageObj.Width = bitmapWidth
        imageObj.Height = bitmapHeight
        imageObj.Stretch = System.Windows.Media.Stretch.Fill

        ' Attach the image source from the "originalLayer" parameter
        imageObj.Source = originalLayer.Image

        ' Creating a temporary canvas to render the original image onto it.
        Dim canvas As New Canvas()
        canvas.Children.Add(imageObj)

        ' Render the original image bitmap onto the canvas
        canvas.Arrange(New Rect(0, 0, bitmapWidth, bitmapHeight))

        ' Create a render bitmap and push the surface to it
        Dim renderTargetBitmap As New RenderTargetBitmap(bitmapWidth, bitmapHeight, 96.0, 96.0, System.Windows.Media.PixelFormats.Default)
        ' The bitmap above is created at 96 DPI, so one device-independent unit is one pixel and
        ' the rendered image exactly fills bitmapWidth by bitmapHeight pixels.
        renderTargetBitmap.Render(canvas)

        Dim newLayer = CType(originalLayer, Layer).Clone(bitmapWidth, bitmapHeight)
        ' Clone gives a layer at the new size, and its Data receives the rendered pixels using the
        ' layer's own stride. Invalidate follows this direct write to Data, as in the filters
        ' below.
        renderTargetBitmap.CopyPixels(newLayer.Data, newLayer.Stride, 0)
        newLayer.Invalidate()
        Return newLayer
    End Function

    ''' <summary>
    ''' Inverse of ConvertFromRGBToPixel, splitting a packed ARGB Integer back into bytes;
    ''' &amp;HFFFF0000 (-65536) gives alpha 255, red 255, green 0 and blue 0.
    ''' </summary>
    Public Shared Function ConvertLongToRGB(ByVal value As Integer) As Color
        Dim alpha As Integer = (value >> 24) And &HFF
        Dim red As Integer = (value >> 16) And &HFF
        Dim green As Integer = (value >> 8) And &HFF
        Dim blue As Integer = (value) And &HFF

        Return Color.FromArgb(alpha, red, green, blue)
    End Function

    ''' <summary>
    ''' Floors each value independently, so (1.7, 2.2, 10.9, 5.5) becomes (1, 2, 10, 5) and -0.5
    ''' becomes -1. Edges are not rounded, so in that example the right edge moves from 12.6 to 11.
    ''' </summary>
    Public Shared Function NormalizeBounds(ByVal x As Double, ByVal y As Double, ByVal width As Double, ByVal height As Double) As Int32Rect
        Dim xRound As Integer = CType(System.Math.Floor(x), Integer)
        Dim yRound As Integer = CType(System.Math.Floor(y), Integer)
        Dim widthRound As Integer = CType(System.Math.Floor(width), Integer)
        Dim heightRound As Integer = CType(System.Math.Floor(height), Integer)

        Return New Int32Rect(xRound, yRound, widthRound, heightRound)
    End Function

    Public Shared Function NormalizeBounds(ByVal rect As Rect) As Int32Rect
        Return NormalizeBounds(rect.X, rect.Y, rect.Width, rect.Height)
    End Function

    ''' <summary>
    ''' Replaces each pixel's color channels in place with one gray value and keeps alpha. Data is
    ''' read as Width*Height packed pixels, row by row, with no row padding.
    ''' </summary>
    Public Shared Sub ApplyGrayscaleFilter(ByVal layer As Layer)
        Dim alpha As Integer
        Dim red As Integer
        Dim green As Integer
        Dim blue As Integer
        Dim gray As Integer
        Dim index As Integer
        Dim data As Integer() = layer.Data

        For row As Integer = 0 To layer.Height - 1
            For column As Integer = 0 To layer.Width - 1
                index = row * layer.Width + column
                alpha = (data(index) >> 24) And &HFF
                red = (data(index) >> 16) And &HFF
                green = (data(index) >> 8) And &HFF
                blue = (data(index)) And &HFF

                ' The weights sum to 1, so gray never exceeds the largest channel. CType rounds,
                ' so opaque pure red gives 0.299*255 = 76.245, stored as 76.
                gray = CType(0.299 * red + 0.587 * green + 0.114 * blue, Integer)
                red = gray
                green = gray
                blue = gray

                data(index) = alpha << 24 Or red << 16 Or green << 8 Or blue
            Next
        Next

        layer.Invalidate()
    End Sub

    ''' <summary>
    ''' Tones layer.Data sepia in place, like ApplyGrayscaleFilter. Alpha is kept unchanged; the
    ''' pixels are premultiplied, so no channel is let past alpha.
    ''' </summary>
    Public Shared Sub ApplySepiaFilter(ByVal layer As Layer)
        Dim alpha As Integer
        Dim red As Integer
        Dim green As Integer
        Dim blue As Integer
        Dim index As Integer
        Dim data As Integer() = layer.Data

        For row As Integer = 0 To layer.Height - 1
            For column As Integer = 0 To layer.Width - 1
                index = row * layer.Width + column
                alpha = (data(index) >> 24) And &HFF
                red = (data(index) >> 16) And &HFF
                green = (data(index) >> 8) And &HFF
                blue = (data(index)) And &HFF

                ' Worked case: opaque white (255, 255, 255) gives 344.5, 306.8 and 238.9, so red
                ' and green are capped at alpha 255 and blue rounds to 239.
                data(index) = alpha << 24 Or _
                    Math.Min(CType(0.393 * red + 0.769 * green + 0.189 * blue, Integer), alpha) << 16 Or _
                    Math.Min(CType(0.349 * red + 0.686 * green + 0.168 * blue, Integer), alpha) << 8 Or _
                    Math.Min(CType(0.272 * red + 0.534 * green + 0.131 * blue, Integer), alpha)
            Next
        Next

        layer.Invalidate()
    End Sub

    ''' <summary>
    ''' Turns the current selection inside out over the selected layer. A pixel ends up selected
    ''' unless it lies inside the old selection's bounds with a fully opaque mask value, so pixels
    ''' the old mask only partly selected (alpha below 255) join the new selection. Needs a current
    ''' document with a selected layer whenever a selector is set.
    ''' </summary>
    Public Shared Sub InvertSelection()
        If CurrentSelector Is Nothing Then Return

        Dim currentSelection As SelectionBase = CurrentSelector
        Dim currentMask As Integer() = currentSelection.GetSelectionMask()
        Dim currentLayer As Layer = CurrentDocument.SelectedLayer
        Dim currentLayerData As Integer() = currentLayer.Data
        Dim maskData(currentLayerData.Length - 1) As Integer
        ' Marker written into the mask for each pixel of the new selection; FindMaskBounds is
        ' given the same value to locate them.
        Dim color As Integer = -5185306
        Dim index As Integer
        Dim maskIndex As Integer
        For yLayer As Integer = 0 To currentLayer.Height - 1

            For xLayer As Integer = 0 To currentLayer.Width - 1

                index = yLayer * currentLayer.Width + xLayer

                If (yLayer >= currentSelection.Y And xLayer >= currentSelection.X And yLayer < currentSelection.Y + currentSelection.Height And xLayer < currentSelection.X + currentSelection.Width) Then

                    ' The old mask is laid out row by row relative to the selection's own origin,
                    ' with the selection's width as its row length.
                    maskIndex = (yLayer - currentSelection.Y) * currentSelection.Width + (xLayer - currentSelection.X)

                    If ((currentMask(maskIndex) >> 24 And &HFF) = 255) Then
                        maskData(index) = 0
                    Else
                        maskData(index) = color
                    End If
                Else
                    maskData(index) = color
                End If

            Next

        Next

        ' When FindMaskBounds returns Empty, the selector is cleared rather than an empty
        ' selection being created.
        Dim bound As Int32Rect = SelectionBase.FindMaskBounds(currentLayer.Width, currentLayer.Height, maskData, color)
        If bound = Int32Rect.Empty Then
            CurrentSelector = Nothing
            Return
        End If

        Dim x As Integer = bound.X
        Dim y As Integer = bound.Y
        ' The returned Width and Height are used as the last included column and row, not as
        ' sizes. For example, X = 2 with Width = 5 gives width 4, covering columns 2 through 5.
        Dim width As Integer = bound.Width + 1 - x
        Dim height As Integer = bound.Height + 1 - y
        Dim dataLength As Integer = width * height * 4

        Dim data(dataLength - 1) As Integer
        Dim dataIndex As Integer
        ' Copies the bounded block of the full-layer mask into a compact row-major array with the
        ' new width as its row length. AreaSelection receives this array along with the block's
        ' position.
        For yMask As Integer = y To y + height - 1
            For xMask As Integer = x To x + width - 1
                index = yMask * currentLayer.Width + xMask
                dataIndex = (yMask - y) * width + (xMask - x)

                data(dataIndex) = maskData(index)
            Next
        Next

        Dim newSelection As New AreaSelection(x, y, width, height, data)
        CurrentSelector = newSelection
    End Sub

    ''' <summary>
    ''' Encodes the bitmap as a single-frame PNG and writes it to a fixed file path; File.Create
    ''' replaces any file already there.
    ''' </summary>
    Public Shared Sub SaveBitmapToDisk(ByVal bitmap As BitmapSource)
        ' image saver code 
        Dim pngImage As New PngBitmapEncoder()
        pngImage.Frames.Add(BitmapFrame.Create(bitmap))
        Using fileStream As System.IO.FileStream = System.IO.File.Create("D:\\test.png")
            pngImage.Save(fileStream)
        End Using
    End Sub

    ''' <summary>
    ''' Only rect's Width and Height are used, and its X and Y are ignored. bitmapData must hold at
    ''' least Width*Height Integers, one premultiplied Pbgra32 pixel each. On little-endian machines
    ''' such a pixel, read as an Integer, has alpha in the top byte, which is the layout the shifts
    ''' in this class use.
    ''' </summary>
    Public Shared Function GetBitmapFromData(ByVal rect As Int32Rect, ByVal bitmapData As Integer()) As BitmapSource
        Dim newBitmapImage As New WriteableBitmap(rect.Width, rect.Height, 96, 96, System.Windows.Media.PixelFormats.Pbgra32, Nothing)
        newBitmapImage.WritePixels(New Int32Rect(0, 0, rect.Width, rect.Height), bitmapData, rect.Width * 4, 0)

        ' Return value
        Return newBitmapImage
    End Function

    ''' <summary>
    ''' Each of these returns an opaque primary color packed as ARGB, the layout
    ''' ConvertFromRGBToPixel produces. The hex literals have the top bit set, so the Integers are
    ''' negative.
    ''' </summary>
    Public Shared Function GetRedColor() As Integer
        Dim value As Integer = &HFFFF0000
        Return value
    End Function
    Public Shared Function GetGreenColor() As Integer
        Dim value As Integer = &HFF00FF00
        Return value
    End Function
    Public Shared Function GetBlueColor() As Integer
        Dim value As Integer = &HFF0000FF
        Return value
    End Function
#End Region

    ''' <summary>
    ''' Holds the single instance in a shared read-only field, so the type initializer creates it
    ''' once and every caller of Instance gets the same object.
    ''' </summary>
    Private NotInheritable Class UIModelCreator
        Private Shared ReadOnly mInstance As New UIModel()
        Public Shared ReadOnly Property CreatorInstance() As UIModel
            Get
                Return mInstance
            End Get
        End Property
    End Class

    Public Shared ReadOnly Property Instance() As UIModel
        Get
            Return UIModelCreator.CreatorInstance
        End Get
    End Property

    ''' <summary>
    ''' Handlers receive the previous value first, then the new one. Either may be Nothing, since
    ''' the first set starts from the unset default.
    ''' </summary>
    Public Delegate Sub DocumentChangedEventHandler(ByVal oldDocument As Document, ByVal newDocument As Document)
    Public Delegate Sub EditorChangedEventHandler(ByVal oldEditor As EditorBase, ByVal newEditor As EditorBase)

End Class
