' Holds an image being edited as an ordered stack of layers, plus its size, file name and saved
' state, and raises change events a WPF view can bind to. Adding a layer subscribes to its
' DataChanged event, which clears IsSaved. The IsSaved and FileName setters rebuild Title, so each
' change to either raises PropertyChanged for Title and then for itself. Open and Save go through
' a WpfBitmapSerializer wrapping a BinaryCustomSerializer, then mark the document saved, not new,
' and tied to the given path. Image and MergeLayerDown both flatten layers by drawing them onto an
' off-screen Canvas and rendering it into a bitmap.
Imports System.IO, System.ComponentModel
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows
Imports System.Windows.Controls

Public Class Document
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Layer order is drawing order: index 0 is at the bottom, and later layers are drawn over
    ''' earlier ones.
    ''' </summary>
    Private mLayers As New LayerList
    Private mWidth As Integer
    Private mHeight As Integer
    Private mSelectedLayer As Layer
    Private mTitle As String = String.Empty
    Private mFileName As String = "Untitled.png"
    Private mIsNew As Boolean = True
    Private mIsSaved As Boolean = True

    Public ReadOnly Property Image() As ImageSource
        Get
            Dim layerCanvas As New Canvas

            ' Every read of Image builds a new canvas and bitmap, so the composite is recomputed
            ' on each access.
            For Each pixelSource As IPixelSource In Me.mLayers
                Dim layerImage As New System.Windows.Controls.Image
                layerImage.Source = pixelSource.Image
                layerCanvas.Children.Add(layerImage)
            Next

            ' The canvas is never placed in a window, so Arrange is what gives it a layout at the
            ' document size before Render draws it.
            layerCanvas.Arrange(New Rect(0, 0, mWidth, mHeight))

            ' At 96 DPI one bitmap pixel equals one device-independent unit, so the output is
            ' exactly Width by Height pixels.
            Dim bmp As New RenderTargetBitmap(mWidth, mHeight, 96, 96, PixelFormats.Default)
            bmp.Render(layerCanvas)
            Return bmp
        End Get
    End Property

    Public ReadOnly Property Layers() As LayerList
        Get
            Return mLayers
        End Get
    End Property

    Public ReadOnly Property Width() As Integer
        Get
            Return mWidth
        End Get
    End Property

    Public ReadOnly Property Height() As Integer
        Get
            Return mHeight
        End Get
    End Property

    Public Property SelectedLayer() As Layer
        Get
            Return mSelectedLayer
        End Get
        Set(ByVal value As Layer)
            mSelectedLayer = value
            ' The event fires on every assignment, even when the same layer is assigned again.
            RaiseEvent SelectedLayerChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Public Property Title() As String
        Get
            Return mTitle
        End Get
        Set(ByVal value As String)
            mTitle = value
            NotifyPropertyChanged("Title")
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return mFileName
        End Get
        Set(ByVal value As String)
            mFileName = value
            SetDocumentTitle()
            NotifyPropertyChanged("FileName")
        End Set
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return System.IO.Path.GetFileNameWithoutExtension(mFileName)
        End Get
    End Property

    Public Property IsNew() As Boolean
        Get
            Return mIsNew
        End Get
        Set(ByVal value As Boolean)
            mIsNew = value
        End Set
    End Property

    Public Property IsSaved() As Boolean
        Get
            Return mIsSaved
        End Get
        Set(ByVal value As Boolean)
            mIsSaved = value
            SetDocumentTitle()
            NotifyPropertyChanged("IsSaved")
        End Set
    End Property

    Public Event SelectedLayerChanged As EventHandler
    Public Event SizeChanged As EventHandler
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Private Sub SetDocumentTitle()
        ' For FileName "cat.png" with unsaved changes this gives "cat - PaintRibbon*". The
        ' constructor calls it, so a new document starts with the title "Untitled - PaintRibbon".
        Title = String.Format("{0} - PaintRibbon{1}", Path.GetFileNameWithoutExtension(mFileName), If(mIsSaved, String.Empty, "*"))
    End Sub

    Public Sub AddLayer(ByVal layer As Layer)
        ' With no selection the layer goes on top. Otherwise it is inserted just above the
        ' selected layer, so a selection at index 1 puts the new layer at 2. If the selected layer
        ' is not in the list, IndexOf returns -1 and the new layer is inserted at the bottom.
        If mSelectedLayer Is Nothing Then
            mLayers.Add(layer)
        Else
            Dim index As Integer = mLayers.IndexOf(mSelectedLayer)
            mLayers.Insert(index + 1, layer)
        End If

        ' Subscribing here is what lets later pixel edits on the layer mark the document unsaved.
        BindEvents(layer)
    End Sub

    Public Sub RemoveLayer(ByVal layer As Layer)
        mLayers.Remove(layer)
        UnbindEvents(layer)
    End Sub

    Public Sub BindEvents(ByVal layer As Layer)
        AddHandler layer.DataChanged, AddressOf layer_DataChanged
    End Sub

    Public Sub UnbindEvents(ByVal layer As Layer)
        RemoveHandler layer.DataChanged, AddressOf layer_DataChanged
    End Sub

    Private Sub layer_DataChanged(ByVal sender As Object, ByVal e As EventArgs)
        IsSaved = False
    End Sub

    Public Sub New(ByVal width As Integer, ByVal height As Integer)
        mWidth = width : mHeight = height
        SetDocumentTitle()
    End Sub

    Public Shared Function Open(ByVal filePath As String) As Document
        Dim bitmapSerializer As IBitmapSerializer = New WpfBitmapSerializer(New BinaryCustomSerializer)
        Dim doc As Document = bitmapSerializer.Open(filePath)
        ' Setting IsSaved before FileName rebuilds the title twice, and the second rebuild uses
        ' the opened path with no asterisk. mIsNew is written through the field, which raises no
        ' notification.
        doc.IsSaved = True : doc.mIsNew = False : doc.FileName = filePath
        Return doc
    End Function

    Public Shared Sub Save(ByVal document As Document, ByVal filePath As String)
        Dim bitmapSerializer As IBitmapSerializer = New WpfBitmapSerializer(New BinaryCustomSerializer)
        bitmapSerializer.Save(document, filePath)
        document.IsSaved = True : document.mIsNew = False : document.FileName = filePath
    End Sub

#Region " Merging "

    Public Sub MergeLayerDown(ByVal layerToBeMerged As IPixelSource)
        Dim index As Integer = mLayers.IndexOf(layerToBeMerged)

        ' Index 0 has no layer below it, and -1 means the layer is not in the list; in both cases
        ' the document is left unchanged.
        If index > 0 Then
            Dim layerCanvas As New Canvas

            ' Drawing the lower layer first and the merged layer over it reproduces how the pair
            ' looks in the full stack.
            For i As Integer = index - 1 To index
                Dim layerImage As New System.Windows.Controls.Image
                layerImage.Source = mLayers(i).Image
                layerCanvas.Children.Add(layerImage)
            Next

            layerCanvas.Arrange(New Rect(0, 0, mWidth, mHeight))

            Dim bmp As New RenderTargetBitmap(mWidth, mHeight, 96, 96, PixelFormats.Default)
            bmp.Render(layerCanvas)
            Dim data As Int32() = New Int32(mWidth * mHeight * layerToBeMerged.BytesPerPixel) {}
            ' The pixels are copied with the merged layer's stride, so the lower layer is expected
            ' to share its width and pixel format.
            bmp.CopyPixels(data, layerToBeMerged.Stride, 0)
            Dim layerBelow As Layer = CType(mLayers(index - 1), Layer)
            layerBelow.SetBounds(New System.Windows.Int32Rect(0, 0, layerToBeMerged.Width, layerToBeMerged.Height), data)
            ' The lower layer is invalidated only after its new pixels are written, and the upper
            ' layer is removed last, after its image has been rendered.
            mLayers(index - 1).Invalidate()
            Layers.Remove(layerToBeMerged)
        End If
    End Sub

#End Region

End Class
