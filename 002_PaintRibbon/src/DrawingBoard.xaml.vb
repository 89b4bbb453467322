' Shows the current document as a stack of layer images inside a zoomable, scrollable canvas, and
' passes mouse and key input to the active editor. Scale, TranslateX and TranslateY are dependency
' properties, and their change callbacks drive the view. A scale change updates the canvas
' transform, recenters the canvas through PerformScaleCalculation and refits the scrollbars
' through PerformScrollingCalculation. A translation change moves the container and writes the
' negated offset into the matching scrollbar, so scrollbar drags, wheel input and the scroll
' helpers all work by setting the translations. On construction the board subscribes to UIModel
' document and editor changes, rebuilds the layer images for each new document, and then tracks
' that document's layer list and each layer's visibility.
Imports System.Windows.Input
Imports System.Windows.Media.Effects
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Markup
Imports System.Windows
Imports System.Windows.Documents
Imports System.Collections.Generic

Partial Public Class DrawingBoard
    Inherits UserControl

    ''' <summary>
    ''' Picks the axis for plain wheel scrolling in NotifyScroll; whichever scrollbar last captured
    ''' the mouse sets it, and it stays vertical until then.
    ''' </summary>
    Private mScrollVertically As Boolean = True
    ''' <summary>
    ''' Running rotation in degrees; Rotate adds to it on each call rather than replacing it.
    ''' </summary>
    Private mAngle As Double = 0
    ''' <summary>
    ''' Zoom factor, default 1; changes go through ScalePropertyChanged to OnScaleChanged.
    ''' </summary>
    Public Shared ReadOnly ScaleProperty As DependencyProperty = DependencyProperty.Register("Scale", GetType(Double), GetType(DrawingBoard), New PropertyMetadata(CType(1, Double), AddressOf ScalePropertyChanged))

    <System.ComponentModel.DefaultValue(1.0)> _
    Public Property Scale() As Double
        Get
            Return CDbl(GetValue(ScaleProperty))
        End Get
        Set(ByVal value As Double)
            ' Values outside 0.125 to 32 are dropped without error, so a doubling or halving past
            ' a limit leaves the scale as it was. Example: 32 * 2 = 64 is ignored and Scale stays
            ' 32.
            If value >= 0.125 And value <= 32 Then
                SetValue(ScaleProperty, value)
            End If

        End Set
    End Property

    ''' <summary>
    ''' Applies the new factor to both axes of the canvas scale transform, then recenters the canvas
    ''' and recomputes the scrollbar ranges, since both depend on Scale.
    ''' </summary>
    Protected Overridable Sub OnScaleChanged(ByVal e As DependencyPropertyChangedEventArgs)
        Dim newValue As Double = CDbl(e.NewValue)
        canvasScale.ScaleX = newValue
        canvasScale.ScaleY = newValue
        PerformScaleCalculation()
        PerformScrollingCalculation()
    End Sub

    ''' <summary>
    ''' The static callback registered in the metadata forwards to the overridable instance handler,
    ''' so subclasses can extend the reaction.
    ''' </summary>
    Private Shared Sub ScalePropertyChanged(ByVal target As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim d As DrawingBoard = CType(target, DrawingBoard)
        d.OnScaleChanged(e)
    End Sub


    ''' <summary>
    ''' Horizontal offset of the canvas, applied as the container's Canvas.Left.
    ''' </summary>
    Public Shared ReadOnly TranslateXProperty As DependencyProperty = DependencyProperty.Register("TranslateX", GetType(Double), GetType(DrawingBoard), New PropertyMetadata(CType(1, Double), AddressOf TranslateXPropertyChanged))
    <System.ComponentModel.DefaultValue(0.0)> _
    Public Property TranslateX() As Double
        Get
            Return CDbl(GetValue(TranslateXProperty))
        End Get
        Set(ByVal value As Double)
            SetValue(TranslateXProperty, value)
        End Set
    End Property

    Protected Overridable Sub OnTranslateXChanged(ByVal e As DependencyPropertyChangedEventArgs)
        ' The scrollbar shows the negated offset: an offset of -120 appears as a scrollbar value
        ' of 120.
        container.SetValue(Canvas.LeftProperty, CDbl(e.NewValue))

        scrollBarWidth.Value = -e.NewValue
    End Sub

    Private Shared Sub TranslateXPropertyChanged(ByVal target As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim d As DrawingBoard = CType(target, DrawingBoard)
        d.OnTranslateXChanged(e)
    End Sub

    ''' <summary>
    ''' Vertical counterpart of TranslateX, applied as the container's Canvas.Top.
    ''' </summary>
    Public Shared ReadOnly TranslateYProperty As DependencyProperty = DependencyProperty.Register("TranslateY", GetType(Double), GetType(DrawingBoard), New PropertyMetadata(CType(1, Double), AddressOf TranslateYPropertyChanged))
    <System.ComponentModel.DefaultValue(0.0)> _
    Public Property TranslateY() As Double
        Get
            Return CDbl(GetValue(TranslateYProperty))
        End Get
        Set(ByVal value As Double)
            SetValue(TranslateYProperty, value)
        End Set
    End Property

    Protected Overridable Sub OnTranslateYChanged(ByVal e As DependencyPropertyChangedEventArgs)
        container.SetValue(Canvas.TopProperty, e.NewValue)

        scrollBarHeight.Value = -e.NewValue
    End Sub

    Private Shared Sub TranslateYPropertyChanged(ByVal target As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim d As DrawingBoard = CType(target, DrawingBoard)
        d.OnTranslateYChanged(e)
    End Sub

    ''' <summary>
    ''' A user drag moves the canvas the opposite way; setting TranslateX then writes the same value
    ''' back into the scrollbar.
    ''' </summary>
    Private Sub scrollBarWidth_Scroll(ByVal sender As Object, ByVal e As System.Windows.Controls.Primitives.ScrollEventArgs) Handles scrollBarWidth.Scroll
        TranslateX = -e.NewValue
    End Sub

    Private Sub scrollBarHeight_Scroll(ByVal sender As Object, ByVal e As System.Windows.Controls.Primitives.ScrollEventArgs) Handles scrollBarHeight.Scroll
        TranslateY = -e.NewValue
    End Sub

    ''' <summary>
    ''' Records that the vertical bar was used last, so the wheel keeps scrolling vertically.
    ''' </summary>
    Private Sub scrollBarHeight_GotMouseCapture(ByVal sender As Object, ByVal e As MouseEventArgs) Handles scrollBarHeight.GotMouseCapture
        mScrollVertically = True
    End Sub

    Private Sub scrollBarWidth_GotMouseCapture(ByVal sender As Object, ByVal e As MouseEventArgs) Handles scrollBarWidth.GotMouseCapture
        mScrollVertically = False
    End Sub

    Public Sub Document_SelectedLayerChanged(ByVal sender As Object, ByVal e As EventArgs)
        'nothing
    End Sub

    ''' <summary>
    ''' Moves the collection handlers from the old document to the new one, then rebuilds one Image
    ''' per layer in layer order. Layers_CollectionChanged and layer_PropertyChanged depend on that
    ''' order, because they index layerContainer.Children by layer index.
    ''' </summary>
    Public Sub UIModel_CurrentDocumentChanged(ByVal oldDocument As Document, ByVal newDocument As Document)
        If (Not oldDocument Is Nothing) Then
            UnbindDocument(oldDocument)
        End If
        If (Not newDocument Is Nothing) Then
            BindDocument(newDocument)
        End If
        If newDocument Is Nothing Then Return
        container.Width = newDocument.Width
        container.Height = newDocument.Height
        layerContainer.Children.Clear()
        ' Nearest-neighbor scaling keeps pixels sharp when zoomed in. Hidden layers are collapsed
        ' rather than left out, so image indices still match layer indices.
        For Each currentLayer As Layer In newDocument.Layers
            AddHandler currentLayer.PropertyChanged, AddressOf layer_PropertyChanged
            Dim i As Image = New Image
            RenderOptions.SetBitmapScalingMode(i, BitmapScalingMode.NearestNeighbor)
            i.Source = currentLayer.Image
            i.Visibility = If(currentLayer.Visible, Visibility.Visible, Visibility.Collapsed)
            layerContainer.Children.Add(i)
        Next
        ' Layout is computed for the current scale first, because setting Scale to 1 raises no
        ' change callback when it is already 1. FitToWindow then halves the scale until the
        ' document fits.
        PerformScaleCalculation()
        PerformScrollingCalculation()
        Scale = 1
        FitToWindow()
    End Sub

    ''' <summary>
    ''' With no new editor, the editor area is just cleared. Otherwise the old editor may veto the
    ''' change through NotifyEditorChanging. If the change is approved, the new editor is sized to
    ''' the current document and becomes the only child of paintEditor. NotifyEditorChanged reaches
    ''' the old editor whether or not the change was approved.
    ''' </summary>
    Private Sub UIModel_CurrentEditorChanged(ByVal oldEditor As EditorBase, ByVal newEditor As EditorBase)
        If (newEditor Is Nothing) Then
            paintEditor.Children.Clear()
            Return
        End If

        Dim changeApproved As Boolean = True

        If (Not oldEditor Is Nothing) Then
            changeApproved = oldEditor.NotifyEditorChanging(newEditor)
        End If

        If changeApproved Then
            newEditor.Width = UIModel.CurrentDocument.Width
            newEditor.Height = UIModel.CurrentDocument.Height
            newEditor.Focusable = True
            ' A transparent background, unlike no background, lets the editor receive mouse input
            ' over its whole area while the layers show through.
            newEditor.Background = Brushes.Transparent
            paintEditor.Children.Clear()
            'Adiciona o editor visivel

            paintEditor.Children.Add(newEditor)
        End If

        If (Not oldEditor Is Nothing) Then
            oldEditor.NotifyEditorChanged(newEditor)
        End If

    End Sub


    ''' <summary>
    ''' Mirrors changes to the document's layer list in layerContainer, which holds one Image per
    ''' layer at the same index. On Add only the first new item is handled, and other actions such
    ''' as Replace or Reset are ignored.
    ''' </summary>
    Public Sub Layers_CollectionChanged(ByVal sender As Object, _
    ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)


        If (e.Action = System.Collections.Specialized.NotifyCollectionChangedAction.Add) Then
            Dim newLayer As Layer = CType(e.NewItems(0), Layer)
            AddHandler newLayer.PropertyChanged, AddressOf layer_PropertyChanged
            Dim i As Image = New Image
            RenderOptions.SetBitmapScalingMode(i, BitmapScalingMode.NearestNeighbor)
            i.Source = newLayer.Image
            Dim ind As Integer
            ' The image is inserted at the layer's position in the document's list, so image order
            ' keeps matching layer order.
            ind = UIModel.CurrentDocument.Layers.IndexOf(newLayer)
            layerContainer.Children.Insert(ind, i)

        ElseIf (e.Action = System.Collections.Specialized.NotifyCollectionChangedAction.Remove) Then
            ' Removes the image at the index the layer had before it was removed.
            layerContainer.Children.RemoveAt(e.OldStartingIndex)
        ElseIf (e.Action = System.Collections.Specialized.NotifyCollectionChangedAction.Move) Then
            ' The Image elements stay in place. The Source and Visibility of each image from the
            ' old to the new index, the layers between them shifted too, are reassigned from the
            ' list as it is after the move.
            For n As Integer = Math.Min(e.OldStartingIndex, e.NewStartingIndex) To Math.Max(e.OldStartingIndex, e.NewStartingIndex)
                ' Example: moving a layer from index 1 to 3 refreshes images 1, 2 and 3.
                Dim l2show As Layer = UIModel.CurrentDocument.Layers(n)
                Dim i2show As Image = layerContainer.Children(n)
                i2show.Source = l2show.Image
                i2show.Visibility = If((l2show.Visible), Visibility.Visible, Visibility.Collapsed)
            Next

        End If

    End Sub

    ''' <summary>
    ''' Only Visible changes are shown. The layer is looked up by its index in the current document,
    ''' and the image at that index is shown or collapsed.
    ''' </summary>
    Public Sub layer_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        If e.PropertyName = "Visible" Then
            Dim l As Layer = CType(sender, Layer)
            Dim ind As Integer
            ind = UIModel.CurrentDocument.Layers.IndexOf(l)
            layerContainer.Children(ind).Visibility = If((l.Visible), Visibility.Visible, Visibility.Collapsed)
        End If
    End Sub

    ''' <summary>
    ''' On resize the canvas is recentered once the control is loaded; the scrollbar ranges are not
    ''' recomputed here.
    ''' </summary>
    Protected Overrides Sub OnRenderSizeChanged(ByVal sizeInfo As System.Windows.SizeChangedInfo)
        If (IsLoaded = True) Then
            PerformScaleCalculation()
        End If

    End Sub

    ''' <summary>
    ''' Mouse down and mouse enter reach the current editor only when one is set.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Input.MouseButtonEventArgs)
        If Not UIModel.CurrentEditor Is Nothing Then
            UIModel.CurrentEditor.NotifyMouseDown(e)
        End If
    End Sub


    Protected Overrides Sub OnMouseEnter(ByVal e As System.Windows.Input.MouseEventArgs)
        If Not UIModel.CurrentEditor Is Nothing Then
            UIModel.CurrentEditor.NotifyMouseEnter(e)
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Input.MouseButtonEventArgs)
        NotifyMouseUp(e)
    End Sub

    ''' <summary>
    ''' Left empty; editors receive mouse down through OnMouseDown instead.
    ''' </summary>
    Public Sub NotifyMouseDown(ByVal e As System.Windows.Input.MouseEventArgs)
    End Sub

    Public Sub NotifyMouseMove(ByVal e As MouseEventArgs)
        ' Reports the pointer position in editor coordinates, floored and clamped to the container
        ' size. Example: (-3.7, 120.4) over an 800 by 600 container floors to (-4, 120) and clamps
        ' to "0,120".
        Dim x As Integer = Math.Floor(e.GetPosition(paintEditor).X)
        Dim y As Integer = Math.Floor(e.GetPosition(paintEditor).Y)
        x = If(x < 0, 0, x)
        x = If(x > container.Width, container.Width, x)
        y = If(y < 0, 0, y)
        y = If(y > container.Height, container.Height, y)
        UIModel.MousePosition = String.Format("{0},{1}", x, y)
        If Not UIModel.CurrentEditor Is Nothing Then
            UIModel.CurrentEditor.NotifyMouseMove(e)
        End If
    End Sub


    Public Sub NotifyMouseUp(ByVal e As MouseEventArgs)
        If Not UIModel.CurrentEditor Is Nothing Then
            UIModel.CurrentEditor.NotifyMouseUp(e)
        End If
    End Sub

    Public Sub NotifyMouseEnter(ByVal e As MouseEventArgs)
    End Sub

    Public Sub NotifyKeyDown(ByVal e As KeyEventArgs)
        If Not UIModel.CurrentEditor Is Nothing Then
            UIModel.CurrentEditor.NotifyKeyDown(e)
        End If
    End Sub

    Public Sub NotifyKeyUp(ByVal e As KeyEventArgs)
        If Not UIModel.CurrentEditor Is Nothing Then
            UIModel.CurrentEditor.NotifyKeyUp(e)
        End If
    End Sub

    ''' <summary>
    ''' Halves the scale until both scrollbars collapse, or until another halving would go below
    ''' 0.125. Each Scale set already recomputes the scrollbars through OnScaleChanged, so the loop
    ''' condition sees the new layout. Example: from 1 it tries 0.5, 0.25 and 0.125, then stops.
    ''' </summary>
    Public Sub FitToWindow()
        While scrollBarWidth.Visibility = Visibility.Visible Or scrollBarHeight.Visibility = Visibility.Visible
            If Scale / 2 < 0.125 Then
                Exit While
            End If
            Scale = Scale / 2
            PerformScrollingCalculation()
        End While
    End Sub

    ''' <summary>
    ''' Percentages are taken of each bar's Maximum and applied only to a visible bar. Example: 50
    ''' with a Maximum of 400 gives TranslateX = -200.
    ''' </summary>
    Public Sub ScrollToPercentage(ByVal percentageX As Double, ByVal percentageY As Double)
        If scrollBarWidth.Visibility = Visibility.Visible Then
            TranslateX = -(percentageX * scrollBarWidth.Maximum) / 100
        End If
        If scrollBarHeight.Visibility = Visibility.Visible Then
            TranslateY = -(percentageY * scrollBarHeight.Maximum) / 100
        End If
    End Sub

    ''' <summary>
    ''' Negates the point into offsets, without clamping and without checking whether the scrollbars
    ''' are visible.
    ''' </summary>
    Public Sub ScrollToPoint(ByVal x As Integer, ByVal y As Integer)
        TranslateX = -x
        TranslateY = -y
    End Sub

    ''' <summary>
    ''' A positive delta scrolls up by raising TranslateY, clamped at 0; a negative delta scrolls
    ''' down, clamped at -Maximum. Example: with a scrollbar value of 30, a delta of 50 would give
    ''' -20, so TranslateY becomes 0. Nothing happens when the bar is hidden or delta is 0.
    ''' </summary>
    Public Sub ScrollToVerticalOffset(ByVal delta As Double)
        If scrollBarHeight.Visibility = Visibility.Visible Then
            If delta > 0 Then
                If scrollBarHeight.Value - delta < 0 Then
                    TranslateY = 0
                Else
                    TranslateY = TranslateY + delta
                End If
            ElseIf delta < 0 Then
                If scrollBarHeight.Value - delta > scrollBarHeight.Maximum Then
                    TranslateY = -scrollBarHeight.Maximum
                Else
                    TranslateY = TranslateY + delta
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Horizontal twin of ScrollToVerticalOffset: a positive delta moves toward the left edge,
    ''' clamped at 0, and a negative one toward the right, clamped at -Maximum.
    ''' </summary>
    Public Sub ScrollToHorizontalOffset(ByVal delta As Double)
        If scrollBarWidth.Visibility = Visibility.Visible Then
            If delta > 0 Then
                If scrollBarWidth.Value - delta < 0 Then
                    TranslateX = 0
                Else
                    TranslateX = TranslateX + delta
                End If

            ElseIf delta < 0 Then
                If scrollBarWidth.Value - delta > scrollBarWidth.Maximum Then
                    TranslateX = -scrollBarWidth.Maximum
                Else
                    TranslateX = TranslateX + delta
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' With only Ctrl held, a positive delta doubles the scale and a negative one halves it, within
    ''' the setter's limits. Ctrl together with another modifier fails the equality test and scrolls
    ''' instead. Without Ctrl, mScrollVertically picks the axis.
    ''' </summary>
    Public Overridable Sub NotifyScroll(ByVal delta As Double)
        If Keyboard.Modifiers = ModifierKeys.Control Then
            If delta > 0 Then
                Scale = Scale * 2
            ElseIf delta < 0 Then
                Scale = Scale / 2
            End If
        Else
            If mScrollVertically Then
                ScrollToVerticalOffset(delta)
            Else
                ScrollToHorizontalOffset(delta)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Shows a scrollbar only when the scaled document plus a 20-pixel margin is larger than the
    ''' control on that axis, with ranges in document units. Example: an 800-wide document at scale
    ''' 1 gives 820. In a 600-wide control with a 17-wide vertical bar, Maximum is (820 - 600 + 17)
    ''' / 1 = 237, SmallChange is 2 and LargeChange is 24.
    ''' </summary>
    Private Sub PerformScrollingCalculation()

        ' Skipped in the designer, since the calculation reads UIModel.CurrentDocument.
        If (System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me)) Then
            Return
        End If

        'Considera que as dimensoes do canvas são 20 pixels maiores que da imagem, facilitando o controle de edicao 
        'quando o mouse estiver com o mouse numa das bordas do canvas.
        Dim scaledImageWidth As Integer = UIModel.CurrentDocument.Width * Scale
        ' Conversion to Integer rounds the scaled size.
        Dim scaledImageHeight As Integer = UIModel.CurrentDocument.Height * Scale

        scaledImageWidth = scaledImageWidth + 20
        scaledImageHeight = scaledImageHeight + 20

        'The maximum value of the horizontal scrollbar. This is the number of zoomed pixels outside of the
        'display area to the right.

        If scaledImageWidth > ActualWidth Then
            ' Dividing by Scale turns the overflow in screen pixels back into document units, the
            ' same units the translations use.
            scrollBarWidth.Maximum = (scaledImageWidth - ActualWidth + scrollBarHeight.Width) / Scale
            'The small step is equal to the arrow keys in the interface
            scrollBarWidth.SmallChange = Math.Round(scrollBarWidth.Maximum / 100)
            'The large step is equal to the empty space in the bar
            scrollBarWidth.LargeChange = Math.Round(scrollBarWidth.Maximum / 10)
            ' ViewportSize is the visible width in document units, and it sets the thumb size.
            scrollBarWidth.ViewportSize = ActualWidth / Scale

            scrollBarWidth.Visibility = Visibility.Visible
        Else
            scrollBarWidth.Visibility = Visibility.Collapsed
        End If

        If scaledImageHeight > ActualHeight Then
            'The maximum value of the vertical scrollbar. This is the number of zoomed pixels outside of the
            'display area below.
            scrollBarHeight.Maximum = (scaledImageHeight - ActualHeight + scrollBarWidth.Height) / Scale
            'The small step is equal to the arrow keys in the interface
            scrollBarHeight.SmallChange = Math.Round(scrollBarHeight.Maximum / 100)
            'The large step is equal to the empty space in the bar
            scrollBarHeight.LargeChange = Math.Round(scrollBarHeight.Maximum / 10)
            scrollBarHeight.ViewportSize = ActualHeight / Scale

            scrollBarHeight.Visibility = Visibility.Visible
        Else
            scrollBarHeight.Visibility = Visibility.Collapsed
        End If

    End Sub


    ''' <summary>
    ''' Centers the canvas by setting both translations, then scales the checkerboard tiles and the
    ''' shadow depth by 1/Scale. Example: a 1000-wide control at scale 2 holding a 400-wide
    ''' container gives 1000 / 2 / 2 - 200 = 50.
    ''' </summary>
    Private Sub PerformScaleCalculation()

        If (System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me)) Then
            Return
        End If

        'Define a posicao do canvas
        'Poe no centro
        Dim x As Double = (ActualWidth / Scale) / 2 - container.Width / 2
        Dim y As Double = (ActualHeight / Scale) / 2 - container.Height / 2

        TranslateX = x
        TranslateY = y

        'Define o tamanho do fundo quadriculado (mostrando o alfa) conforme o zoom
        checkedBoardBrush.Viewport = New Rect(0, 0, 15 / Scale, 15 / Scale)
        ' The four rectangles fill the four quadrants of a tile whose sides are twice 15/Scale.
        geo1.Rect = New Rect(0, 0, 15 / Scale, 15 / Scale)
        geo2.Rect = New Rect(15 / Scale, 15 / Scale, 15 / Scale, 15 / Scale)
        geo3.Rect = New Rect(15 / Scale, 0, 15 / Scale, 15 / Scale)
        geo4.Rect = New Rect(0, 15 / Scale, 15 / Scale, 15 / Scale)
        shadowEffect.ShadowDepth = 10 / Scale
    End Sub
    ''' <summary>
    ''' Pair this with UnbindDocument on the same document, which removes exactly these two
    ''' handlers; the per-layer PropertyChanged handlers are added in UIModel_CurrentDocumentChanged
    ''' and Layers_CollectionChanged.
    ''' </summary>
    Public Sub BindDocument(ByVal doc As Document)
        AddHandler doc.Layers.CollectionChanged, AddressOf Layers_CollectionChanged
        AddHandler doc.SelectedLayerChanged, AddressOf Document_SelectedLayerChanged
    End Sub


    Public Sub UnbindDocument(ByVal doc As Document)
        RemoveHandler doc.Layers.CollectionChanged, AddressOf Layers_CollectionChanged
        RemoveHandler doc.SelectedLayerChanged, AddressOf Document_SelectedLayerChanged
    End Sub

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AddHandler Loaded, AddressOf DrawingBoard_Loaded
        ' Subscribes to the shared UIModel instance for document and editor changes. The adorner
        ' is added on Loaded, once the visual tree and its adorner layer exist.
        AddHandler UIModel.Instance.CurrentDocumentChanged, AddressOf UIModel_CurrentDocumentChanged
        AddHandler UIModel.Instance.CurrentEditorChanged, AddressOf UIModel_CurrentEditorChanged

    End Sub

    'ISSO NAO DEVERIA ESTAR AQUI, MAS SIM NO ARQUIVO DE CODIGO EXEMPLO DA VIEW
    'Initializations must go on the xaml file
    Public Sub DrawingBoard_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        PerformScrollingCalculation()

        'Adiciona o adorner, sendo que o adorner não é filho da View, e portanto não é filho da borda nem do canvas. A associação é feita através da camada de adorners
        Dim boardAdornerLayer As System.Windows.Documents.AdornerLayer = System.Windows.Documents.AdornerLayer.GetAdornerLayer(container)
        ' The adorner is drawn on the adorner layer above container rather than as its child, and
        ' its DragCompleted event drives the resize in adorner_DragCompleted.
        Dim cropAdorner As CanvasAdorner = New CanvasAdorner(container)
        AddHandler cropAdorner.DragCompleted, AddressOf adorner_DragCompleted
        boardAdornerLayer.Add(cropAdorner)

    End Sub


    ''' <summary>
    ''' Adds the angle to the running total and rotates only the layer images, about the document's
    ''' center. Example: Rotate(90) twice gives a 180-degree transform.
    ''' </summary>
    Public Sub Rotate(ByVal angle As Double)
        Dim t As New RotateTransform
        mAngle = mAngle + angle
        t.Angle = mAngle
        t.CenterX = UIModel.CurrentDocument.Width / 2
        t.CenterY = UIModel.CurrentDocument.Height / 2
        layerContainer.RenderTransform = t
    End Sub

    Public Sub Left(ByVal delta As Double)
        ' Lowers the scrollbar value by delta to show content further left. The value is read back
        ' after the scrollbar has kept it within its range.
        Dim value As Double = scrollBarWidth.Value
        scrollBarWidth.Value = value - delta
        ' Value set from code raises no Scroll, so the document is moved here.
        TranslateX = -scrollBarWidth.Value
    End Sub

    Public Sub Right(ByVal delta As Double)
        Dim value As Double = scrollBarWidth.Value
        scrollBarWidth.Value = value + delta
        TranslateX = -scrollBarWidth.Value
    End Sub


    Private Sub container_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles container.SizeChanged
    End Sub


    ''' <summary>
    ''' Ignores a drag that left the size unchanged. Otherwise it resizes the document to the
    ''' cropped size with Stretch.None and makes the result the current document.
    ''' </summary>
    Private Sub adorner_DragCompleted(ByVal sender As Object, ByVal e As EventArgs)
        Dim cropAdorner As CanvasAdorner = sender
        Dim crop As Size = cropAdorner.CroppedSize

        If (crop.Width = UIModel.CurrentDocument.Width And crop.Height = UIModel.CurrentDocument.Height) Then
            Return
        End If
        Dim d As Document = UIModel.Transformer.Resize(UIModel.CurrentDocument, CInt(crop.Width), CInt(crop.Height), Stretch.None)
        UIModel.CurrentDocument = d
    End Sub

End Class
