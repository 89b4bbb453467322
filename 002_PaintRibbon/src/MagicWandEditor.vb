' Magic-wand selection: a click flood-fills the area matching the clicked pixel, reading from a
' copy of the layer and writing into a blank layer, then crops the marked pixels into an
' AreaSelection. One AreaSelection is shown on the canvas, and a second, built from the same data,
' becomes UIModel.CurrentSelector. Escape removes both.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class MagicWandEditor
    Inherits EditorBase
    Implements ISelectionEditor

    Private mVirtualLayer As Layer
    Private mLayerCopy As Layer
    ''' <summary>
    ''' The marker written into the virtual layer, later used to find the filled pixels.
    ''' </summary>
    Private mReplacementColor As Integer = &HFF000000
    Private mSelector As AreaSelection
    Private mShape As Visual

    Public Sub ClearSelection() Implements ISelectionEditor.ClearSelection
        Children.Clear()
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Input.MouseButtonEventArgs)
        If Children.Contains(mShape) Then
            Children.Remove(mShape)
        End If

        mVirtualLayer = New Layer(Layer.Width, Layer.Height)
        mLayerCopy = New Layer(Layer.Width, Layer.Height)

        ' The filler works on this copy, so the layer being edited is never handed to it.
        Array.Copy(Layer.Data, mLayerCopy.Data, Layer.Data.Length)
        mLayerCopy.Invalidate()

        Dim pos As Point = e.GetPosition(Me)
        Dim c As Color
        Dim filler As FloodFillerBase
        Dim x As Integer = Math.Floor(pos.X)
        Dim y As Integer = Math.Floor(pos.Y)
        Dim r, g, b As Integer
        Dim target As Integer = Layer.Data(y * Layer.Width + x)
        Dim w, h As Integer
        Dim bounds As Int32Rect

        c = UIModel.ConvertLongToRGB(target)

        ' The marker inverts the clicked colour at full opacity: R 10, G 200, B 255 gives
        ' &HFFF53700.
        r = Math.Abs(255 - c.R)
        g = Math.Abs(255 - c.G)
        b = Math.Abs(255 - c.B)

        mReplacementColor = &HFF000000 Or (r << 16) Or (g << 8) Or b

        filler = New QueueLinearFloodFiller(mLayerCopy, target, mReplacementColor)
        filler.FloodFill(x, y, mVirtualLayer)

        mVirtualLayer.Invalidate()

        bounds = SelectionBase.FindMaskBounds(mVirtualLayer.Width, mVirtualLayer.Height, mVirtualLayer.Data, mReplacementColor)

        Dim x0 = bounds.X
        Dim y0 = bounds.Y
        Dim dataSize As Integer
        Dim data As Integer()
        Dim i = 0
        Dim n = 0

        ' The Width and Height of the returned bounds are read as inclusive right and bottom
        ' coordinates, so X 10 with Width 19 gives w 10.
        w = bounds.Width - x0 + 1
        h = bounds.Height - y0 + 1
        dataSize = w * h * mVirtualLayer.BytesPerPixel
        data = New Integer(dataSize - 1) {}

        ' Copies the bounded block of the virtual layer row by row into a buffer indexed from the
        ' block's own top-left corner.
        For y1 = y0 To y0 + h - 1
            For x1 = x0 To x0 + w - 1
                n = y1 * mVirtualLayer.Width + x1
                i = (y1 - y0) * w + (x1 - x0)
                data(i) = mVirtualLayer.Data(n)
            Next
        Next

        mShape = New AreaSelection(x0, y0, w, h, data)
        mSelector = New AreaSelection(x0, y0, w, h, data)

        Canvas.SetLeft(mShape, x0)
        Canvas.SetTop(mShape, y0)

        UIModel.CurrentSelector = mSelector

        Children.Add(mShape)
    End Sub

    Public Overrides Sub NotifyEditorChanged(ByVal nextEditor As EditorBase)
    End Sub

    Public Overrides Sub NotifyKeyDown(ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = Key.Escape AndAlso Children.Contains(mShape) Then
            Children.Clear()
            UIModel.CurrentSelector = Nothing
        End If
    End Sub

    Public Sub New()
        Cursor = CType(FindResource("CursorMagicWand"), TextBlock).Cursor
    End Sub

End Class
