' Base canvas for the paint tools. The host forwards input through the overridable Notify methods,
' and a tool draws preview shapes as children of this canvas. Layer is read afresh on each access
' as the selected layer of the current document. CanRender lets a tool skip drawing when the layer
' is hidden or there would be neither fill nor stroke. OnDecorateVisual styles a shape from the UI
' model's colours and modes, and RenderToLayer composites the children over the layer's bitmap,
' writes the pixels back into the layer and clears the preview.
Imports System
Imports System.Windows
Imports System.Windows.Controls

Public Class EditorBase
    Inherits Canvas

    Protected ReadOnly Property Layer() As Layer
        Get
            Return UIModel.CurrentDocument.SelectedLayer
        End Get
    End Property
    Protected ReadOnly Property CanRender() As Boolean
        Get
            Return OnCanRender()
        End Get
    End Property
    Protected Overridable Function OnCanRender() As Boolean
        If Not Me.Layer.Visible Then
            Return False
        End If
        ' Unfilled with no line would draw nothing visible, so rendering is refused.
        If UIModel.BrushMode = BrushMode.Unfilled And UIModel.StrokeMode = StrokeMode.NoLine Then
            Return False
        End If
        Return True
    End Function

    Public Overridable Sub NotifyMouseDown(ByVal e As System.Windows.Input.MouseEventArgs)
    End Sub
    Public Overridable Sub NotifyMouseMove(ByVal e As System.Windows.Input.MouseEventArgs)

    End Sub
    Public Overridable Sub NotifyMouseUp(ByVal e As System.Windows.Input.MouseEventArgs)
    End Sub
    Public Overridable Sub NotifyMouseEnter(ByVal e As System.Windows.Input.MouseEventArgs)
    End Sub
    Public Overridable Sub NotifyKeyDown(ByVal e As System.Windows.Input.KeyEventArgs)
    End Sub
    Public Overridable Sub NotifyKeyUp(ByVal e As System.Windows.Input.KeyEventArgs)
    End Sub
    Public Overridable Function NotifyEditorChanging(ByVal nextEditor As EditorBase) As Boolean
        Return True
    End Function
    Public Overridable Sub NotifyEditorChanged(ByVal nextEditor As EditorBase)
    End Sub

    Protected Sub OnDecorateVisual(ByRef shape As System.Windows.Shapes.Shape, ByVal leftButton As Boolean)
        ' The fill uses the background colour, and only in Filled mode.
        shape.Fill = If(UIModel.BrushMode = BrushMode.Filled, New System.Windows.Media.SolidColorBrush(UIModel.BackColor), Nothing)
        If UIModel.StrokeMode = StrokeMode.FullLine Then
            ' In full-line mode the left button strokes with the foreground colour and any other
            ' button with the background colour; dotted lines always use the foreground colour.
            If leftButton Then
                shape.Stroke = New System.Windows.Media.SolidColorBrush(UIModel.ForeColor)
            Else
                shape.Stroke = New System.Windows.Media.SolidColorBrush(UIModel.BackColor)
            End If
        ElseIf UIModel.StrokeMode = StrokeMode.DottedLine Then
            shape.Stroke = New System.Windows.Media.SolidColorBrush(UIModel.ForeColor)
            ' WPF dash entries are multiples of the stroke thickness: a dash two thicknesses long,
            ' then a gap of one thickness.
            shape.StrokeDashArray = New System.Windows.Media.DoubleCollection() From {2, 1}
        ElseIf UIModel.StrokeMode = StrokeMode.NoLine Then
            shape.Stroke = Nothing
        End If
        shape.StrokeThickness = UIModel.StrokeThickness
    End Sub

    Private Function GetBounds(ByVal shape As System.Windows.Media.Visual) As Int32Rect
        Dim b As Int32Rect = OnGetBounds(shape)
        Return b
    End Function

    Protected Overridable Function OnGetBounds(ByVal shape As System.Windows.Media.Visual) As Int32Rect
        ' Empty content yields Int32Rect.Empty; otherwise the bounds are widened to whole pixels,
        ' so a partly covered edge column or row is inside.
        Dim contentBounds As Rect = System.Windows.Media.VisualTreeHelper.GetContentBounds(shape)
        If contentBounds = System.Windows.Rect.Empty Then
            Return Int32Rect.Empty
        End If
        ' Example: content from X 2.5 to Right 7.2 gives X 2 and width Ceiling(7.2) - 2 = 6.
        Dim pixelBounds As New System.Windows.Int32Rect(Math.Floor(contentBounds.X), Math.Floor(contentBounds.Y), Math.Ceiling(contentBounds.Right) - Math.Floor(contentBounds.X), Math.Ceiling(contentBounds.Bottom) - Math.Floor(contentBounds.Y))
        Return pixelBounds
    End Function

    ''' <summary>
    ''' Records the whole layer rectangle with the undo service; the bounds argument does not narrow
    ''' it.
    ''' </summary>
    Protected Overridable Sub OnPrepareUndo(ByVal bounds As System.Windows.Int32Rect)
        Dim selectedLayer As PaintRibbon.Layer = UIModel.CurrentDocument.SelectedLayer
        Dim rect As New Int32Rect(0, 0, Me.Layer.Width, Me.Layer.Height)
        UndoService.PushUndo(selectedLayer, rect)
    End Sub
    ''' <summary>
    ''' Clips a rectangle to the layer. A negative origin moves to 0 and the overhang comes off the
    ''' size, so X -5 with width 20 becomes X 0 with width 15. Any part past the right or bottom
    ''' edge is then trimmed.
    ''' </summary>
    Protected Overridable Function OnNormalizeBounds(ByVal bounds As Int32Rect) As Int32Rect
        If bounds.X < 0 Then
            bounds.Width += bounds.X
            bounds.X = 0
        End If
        If bounds.Y < 0 Then
            bounds.Height += bounds.Y
            bounds.Y = 0
        End If
        bounds.Width = If((bounds.Width + bounds.X > Me.Layer.Width), (Me.Layer.Width - bounds.X), bounds.Width)

        bounds.Height = If((bounds.Height + bounds.Y > Me.Layer.Height), (Me.Layer.Height - bounds.Y), bounds.Height)

        Return bounds
    End Function
    Protected Sub RenderToLayer(ByVal shape As System.Windows.Media.Visual)
        Dim bmp As System.Windows.Media.Imaging.RenderTargetBitmap

        Dim bounds As Int32Rect = GetBounds(shape)
        Dim x2 As Integer
        Dim y2 As Integer
        Dim x1 As Integer = bounds.X
        Dim y1 As Integer = bounds.Y
        x2 = bounds.X + bounds.Width
        y2 = bounds.Y + bounds.Height
        ' A shape wholly left of or above the layer, or starting beyond its far edge, changes no
        ' pixels, so the preview is dropped with no undo entry.
        If x2 <= 0 Or y2 <= 0 Or x1 > Me.Layer.Width Or y1 > Me.Layer.Height Then
            MyBase.Children.Clear()
        Else
            bounds = OnNormalizeBounds(bounds)
            ' Undo is prepared before the layer data is overwritten below.
            OnPrepareUndo(bounds)
            Dim image As New Image()
            image.Width = Me.Layer.Width
            image.Height = Me.Layer.Height
            image.SetValue(LeftProperty, 0.0)
            image.SetValue(TopProperty, 0.0)
            image.SetValue(System.Windows.Media.RenderOptions.BitmapScalingModeProperty, System.Windows.Media.BitmapScalingMode.NearestNeighbor)
            image.Source = Me.Layer.Image
            ' Inserting at index 0 puts the current layer image beneath the preview shapes, since
            ' a canvas draws its children in order.
            MyBase.Children.Insert(0, image)
            ' Forces measure and arrange so the new image has a layout before the canvas is
            ' rendered.
            Me.UpdateLayout()
            ' The bitmap matches the layer's pixel size at 96 DPI, so one device-independent unit
            ' maps to one pixel.
            bmp = New System.Windows.Media.Imaging.RenderTargetBitmap(Me.Layer.Width, Me.Layer.Height, 96.0R, 96.0R, System.Windows.Media.PixelFormats.[Default])
            bmp.Render(Me)
            MyBase.Children.Clear()
            ' Copies the composited pixels over the layer's data array using the layer's stride,
            ' then invalidates only the normalized bounds.
            bmp.CopyPixels(Me.Layer.Data, Me.Layer.Stride, 0)
            Me.Layer.Invalidate(bounds)
        End If
    End Sub
End Class
