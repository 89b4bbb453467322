' Keeps one layer's pixels in two places. Data is an Integer array with one premultiplied BGRA
' pixel per element at index y x width + x, which drawing code reads and writes. Image is a
' WriteableBitmap used for display. Changes to Data reach Image only when Invalidate copies the
' affected rectangle across and raises DataChanged; the Set methods call it themselves, and the
' Get methods only read. Mask arguments are laid out like the requested rectangle, and a pixel
' counts only where its mask alpha byte is 255. Equality and hashing use the Guid alone.
#Region "Imports"

Imports System.ComponentModel

Imports SW = System.Windows
Imports SWM = System.Windows.Media
Imports SWMI = System.Windows.Media.Imaging

#End Region

Public Class Layer : Implements IPixelSource, INotifyPropertyChanged

#Region "Constants"

    Private Const DpiX As Integer = 96
    Private Const DpiY As Integer = 96

#End Region

#Region "Ctor"

    Public Sub New(ByVal width As Integer, ByVal height As Integer)
        mWidth = width
        mHeight = height
        ' Both buffers are sized from mWidth and mHeight, so these must be assigned first.
        CreateImage()
        CreateBuffer()
    End Sub

#End Region

#Region "Methods"

    'Forces the backing store of this layer to sync with the in memory bitmap
    Public Sub Invalidate(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer) Implements IPixelSource.Invalidate
        Dim rect As SW.Int32Rect
        ' Row length in bytes of Data as WritePixels reads it: a 100-pixel-wide layer gives 400.
        Dim stride As Integer = mWidth * BytesPerPixel

        x = If(x < 0, 0, x)
        y = If(y < 0, 0, y)
        ' Trims the rectangle at the right and bottom edges, so on a 100-wide layer, x = 90 with
        ' width 20 becomes width 10.
        width = If(x + width > mWidth, mWidth - x, width)
        height = If(y + height > mHeight, mHeight - y, height)

        rect = New SW.Int32Rect(x, y, width, height)

        ' Copies the same rectangle from Data into the bitmap at the same position, since source
        ' and destination share x and y.
        mImage.WritePixels(rect, Data, stride, x, y)

        RaiseEvent DataChanged(Me, EventArgs.Empty)
    End Sub

    Public Sub Invalidate() Implements IPixelSource.Invalidate
        Invalidate(0, 0, mWidth, mHeight)
    End Sub

    Public Sub Invalidate(ByVal rect As SW.Int32Rect)
        Invalidate(rect.X, rect.Y, rect.Width, rect.Height)
    End Sub

    ''' <summary>
    ''' Returns a blank layer of the new size with no pixels copied. Name, visibility and ID are
    ''' kept, so Equals treats the copy as the same layer.
    ''' </summary>
    Public Function Clone(ByVal width As Integer, ByVal height As Integer) As Layer
        Dim layer As New Layer(width, height)

        layer.Name = mName
        layer.Visible = mVisible
        layer.mID = mID

        Return layer
    End Function

    ''' <summary>
    ''' Same clamping as Invalidate: negative origins move to 0 and the extent is trimmed to end at
    ''' the layer edge.
    ''' </summary>
    Private Function NormalizeBounds(ByVal rect As SW.Int32Rect) As SW.Int32Rect
        Dim x, y, width, height As Integer

        x = If(rect.X < 0, 0, rect.X)
        y = If(rect.Y < 0, 0, rect.Y)
        width = If(x + rect.Width > mWidth, mWidth - x, rect.Width)
        height = If(y + rect.Height > mHeight, mHeight - y, rect.Height)

        Return New SW.Int32Rect(x, y, width, height)
    End Function

    Public Function GetBounds(ByVal rectangle As SW.Int32Rect) As Integer()
        Dim pixelDataLength As Integer
        Dim pixelBuffer() As Integer
        Dim pixelPosition As Integer
        Dim pixelBufferPosition As Integer
        Dim bounds As SW.Int32Rect

        ' The length comes from the unclamped rectangle times BytesPerPixel, which is at least the
        ' clamped pixel count written below.
        pixelDataLength = rectangle.Width * rectangle.Height * BytesPerPixel
        pixelBuffer = New Integer(pixelDataLength - 1) {}
        bounds = NormalizeBounds(rectangle)

        For y As Integer = bounds.Y To bounds.Y + bounds.Height - 1
            For x As Integer = bounds.X To bounds.X + bounds.Width - 1
                pixelPosition = y * mWidth + x
                ' Output is packed by the clamped width. For a 10 x 10 request at (0, 0) on an 8 x
                ' 8 layer, rows of 8 fill indices 0 to 63 of a 400-element buffer.
                pixelBufferPosition = (y - bounds.Y) * bounds.Width + (x - bounds.X)
                pixelBuffer(pixelBufferPosition) = Data(pixelPosition)
            Next
        Next

        Return pixelBuffer
    End Function

    ''' <summary>
    ''' Copies the rectangle through a mask without clamping it. Positions outside the layer are
    ''' skipped and stay 0. Output and mask both use rect.Width as the row length, so maskData needs
    ''' rect.Width x rect.Height entries.
    ''' </summary>
    Public Function GetSelection(ByVal rect As SW.Int32Rect, ByVal maskData() As Integer) As Integer()
        Dim lengthOfPixels As Integer
        Dim pixelBuffer() As Integer
        Dim pixelPosition As Integer
        Dim pixelBufferPosition As Integer
        Dim maskPosition As Integer

        lengthOfPixels = rect.Width * rect.Height * BytesPerPixel
        pixelBuffer = New Integer(lengthOfPixels - 1) {}

        For y As Integer = rect.Y To rect.Y + rect.Height - 1
            For x As Integer = rect.X To rect.X + rect.Width - 1
                If (y >= 0 And x >= 0 And y < mHeight And x < mWidth) Then
                    pixelPosition = y * mWidth + x
                    pixelBufferPosition = (y - rect.Y) * rect.Width + (x - rect.X)
                    maskPosition = pixelBufferPosition
                    ' Only a fully opaque mask pixel selects; anything else yields
                    ' mTransparentColor.
                    If ((maskData(maskPosition) >> 24) And 255) = 255 Then
                        pixelBuffer(pixelBufferPosition) = Data(pixelPosition)
                    Else
                        pixelBuffer(pixelBufferPosition) = mTransparentColor
                    End If
                End If
            Next
        Next

        Return pixelBuffer
    End Function

    ''' <summary>
    ''' Paints colorValue wherever the mask is opaque and skips pixels outside the layer. It then
    ''' pushes the rectangle to the bitmap, where Invalidate clamps it.
    ''' </summary>
    Public Sub SetSelection(ByVal rect As SW.Int32Rect, ByVal colorValue As Integer, ByVal maskData() As Integer)
        Dim pixelPosition As Integer
        Dim pixelBufferPosition As Integer
        Dim maskPosition As Integer

        For y As Integer = rect.Y To rect.Y + rect.Height - 1
            For x As Integer = rect.X To rect.X + rect.Width - 1
                If (y >= 0 And x >= 0 And y < mHeight And x < mWidth) Then
                    pixelPosition = y * mWidth + x
                    pixelBufferPosition = (y - rect.Y) * rect.Width + (x - rect.X)
                    maskPosition = pixelBufferPosition
                    If ((maskData(maskPosition) >> 24) And 255) = 255 Then
                        Data(pixelPosition) = colorValue
                    End If
                End If
            Next
        Next

        Invalidate(rect)
    End Sub

    ''' <summary>
    ''' Unlike GetSelection, this clamps the rectangle before the loops, so maskData is indexed by
    ''' the clamped width and must be laid out for the clamped rectangle.
    ''' </summary>
    Public Function GetBounds(ByVal rect As SW.Int32Rect, ByVal maskData() As Integer) As Integer()
        Dim pixelPosition As Integer
        Dim pixelBufferPosition As Integer
        Dim lengthOfPixels As Integer
        Dim pixelBuffer() As Integer
        Dim maskPosition As Integer

        rect.X = If(rect.X < 0, 0, rect.X)
        rect.Y = If(rect.Y < 0, 0, rect.Y)
        rect.Width = If(rect.X + rect.Width > mWidth, mWidth - rect.X, rect.Width)
        rect.Height = If(rect.Y + rect.Height > mHeight, mHeight - rect.Y, rect.Height)

        lengthOfPixels = rect.Width * rect.Height * BytesPerPixel
        pixelBuffer = New Integer(lengthOfPixels - 1) {}

        For y As Integer = rect.Y To rect.Y + rect.Height - 1
            For x As Integer = rect.X To rect.X + rect.Width - 1
                pixelPosition = y * mWidth + x
                pixelBufferPosition = (y - rect.Y) * rect.Width + (x - rect.X)
                maskPosition = pixelBufferPosition
                If ((maskData(maskPosition) >> 24) And 255) = 255 Then
                    pixelBuffer(pixelBufferPosition) = Data(pixelPosition)
                Else
                    pixelBuffer(pixelBufferPosition) = mTransparentColor
                End If
            Next
        Next

        Return pixelBuffer
    End Function

    ''' <summary>
    ''' No clamping: the rectangle must lie inside the layer, and pixels holds its rows packed at
    ''' rect.Width per row.
    ''' </summary>
    Public Sub SetBounds(ByVal rect As SW.Int32Rect, ByVal pixels() As Integer)
        Dim pixelPosition As Integer
        Dim pixelBufferPosition As Integer

        For y As Integer = rect.Y To rect.Y + rect.Height - 1
            For x As Integer = rect.X To rect.X + rect.Width - 1
                pixelPosition = y * mWidth + x
                pixelBufferPosition = (y - rect.Y) * rect.Width + (x - rect.X)
                Data(pixelPosition) = pixels(pixelBufferPosition)
            Next
        Next

        Invalidate(rect)
    End Sub

    ''' <summary>
    ''' Fills the whole rectangle with one colour, and like the overload above it does no clamping.
    ''' </summary>
    Public Sub SetBounds(ByVal rect As SW.Int32Rect, ByVal colorValue As Integer)
        Dim pixelPosition As Integer
        Dim pixelBufferPosition As Integer

        For y As Integer = rect.Y To rect.Y + rect.Height - 1
            For x As Integer = rect.X To rect.X + rect.Width - 1
                pixelPosition = y * mWidth + x
                pixelBufferPosition = (y - rect.Y) * rect.Width + (x - rect.X)
                Data(pixelPosition) = colorValue
            Next
        Next

        Invalidate(rect)
    End Sub

    Public Sub SetBounds(ByVal rect As SW.Int32Rect, ByVal colorValue As Integer, ByVal maskData() As Integer)
        Dim pixelPosition As Integer
        Dim pixelBufferPosition As Integer

        ' Clamps first, so as in the masked GetBounds the mask rows use the clamped width.
        rect = NormalizeBounds(rect)

        For y As Integer = rect.Y To rect.Y + rect.Height - 1
            For x As Integer = rect.X To rect.X + rect.Width - 1
                pixelPosition = y * mWidth + x
                pixelBufferPosition = (y - rect.Y) * rect.Width + (x - rect.X)
                If ((maskData(pixelBufferPosition) >> 24) And 255) = 255 Then
                    Data(pixelPosition) = colorValue
                End If
            Next
        Next

        Invalidate(rect)
    End Sub

    Private Sub CreateImage()
        ' 96 DPI, the layer's pixel format and no palette.
        mImage = New SWMI.WriteableBitmap(mWidth, mHeight, DpiX, DpiY, mFormat, Nothing)
    End Sub

    Private Sub CreateBuffer()
        Dim pixelDataLength As Integer

        ' Holds width x height x BytesPerPixel elements, the count that BinaryCustomSerializer
        ' writes and checks on load.
        pixelDataLength = mWidth * mHeight * BytesPerPixel
        mData = New Integer(pixelDataLength - 1) {}
    End Sub

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Layers compare equal by ID alone, whatever their pixels, size or name.
        Return TypeOf obj Is Layer AndAlso CType(obj, Layer).ID = mID
    End Function

    Public Overrides Function GetHashCode() As Integer
        Dim hash As Integer = 0

        ' Derived from the ID only, matching Equals.
        hash = hash Xor mID.GetHashCode

        Return hash
    End Function

#End Region

#Region "Fields"

    Private mID As Guid = Guid.NewGuid
    Private mVisible As Boolean = True
    Private mName As String = String.Empty
    ''' <summary>
    ''' Zero is fully transparent in premultiplied BGRA, and it fills unselected positions.
    ''' </summary>
    Private mTransparentColor As Integer = 0

    Public ReadOnly Property ID() As Guid
        Get
            Return mID
        End Get
    End Property

#End Region

#Region "Implements IPixelSource"

    Public Property Visible() As Boolean
        Get
            Return mVisible
        End Get

        Set(ByVal value As Boolean)
            mVisible = value

            ' Raised on every assignment, even when the value is unchanged.
            NotifyPropertyChanged("Visible")
        End Set
    End Property

    Public Property Name() As String
        Get
            Return mName
        End Get

        Set(ByVal value As String)
            mName = value

            NotifyPropertyChanged("Name")
        End Set
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    ''' <summary>
    ''' Raised by each Invalidate after the bitmap has been updated.
    ''' </summary>
    Public Event DataChanged As EventHandler

    'stores a writeable backing store that holds the actual pixel data
    Private mImage As SWMI.WriteableBitmap

    Public ReadOnly Property Image() As SWM.ImageSource Implements IPixelSource.Image
        Get
            Return mImage
        End Get
    End Property

    Private mWidth As Integer

    Public ReadOnly Property Width() As Integer Implements IPixelSource.Width
        Get
            Return mWidth
        End Get
    End Property

    Private mHeight As Integer

    Public ReadOnly Property Height() As Integer Implements IPixelSource.Height
        Get
            Return mHeight
        End Get
    End Property

    ' Calculates the number of bytes used to store one pixel
    Public ReadOnly Property BytesPerPixel() As Integer Implements IPixelSource.BytesPerPixel
        Get
            ' Pbgra32 has 32 bits per pixel, so this is 4.
            Return mFormat.BitsPerPixel / 8
        End Get
    End Property

    Public ReadOnly Property Stride() As Integer Implements IPixelSource.Stride
        Get
            ' Reports the bitmap's own back-buffer stride rather than the width x BytesPerPixel
            ' value that Invalidate computes.
            Return mImage.BackBufferStride
        End Get
    End Property

    Private mFormat As SWM.PixelFormat = SWM.PixelFormats.Pbgra32

    Public ReadOnly Property Format() As SWM.PixelFormat Implements IPixelSource.Format
        Get
            Return mFormat
        End Get
    End Property

    'holds the actual pixel data for this layer
    Private mData() As Integer

    Public Property Data() As Integer() Implements IPixelSource.Data
        Get
            Return mData
        End Get

        Set(ByVal value As Integer())
            ' Replacing the array neither updates the bitmap nor checks the length, so call
            ' Invalidate afterwards, as BinaryCustomSerializer.Open does.
            mData = value
        End Set
    End Property

#End Region
End Class
