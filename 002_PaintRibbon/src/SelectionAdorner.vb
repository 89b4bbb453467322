Imports System.Windows.Documents
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives

''' <summary>
''' An adorner for selection
''' </summary>
''' <remarks></remarks>
Public Class SelectionAdorner
    Inherits Adorner
    ''' <summary>
    ''' Four side thumbs and four corner thumbs. Each one resizes the adorned element directly on
    ''' every DragDelta.
    ''' </summary>
    Dim mLeftThumb As Thumb
    Dim mRightThumb As Thumb
    Dim mTopThumb As Thumb
    Dim mBottomThumb As Thumb
    Dim mTopLeftThumb As Thumb
    Dim mTopRightThumb As Thumb
    Dim mBottomLeftThumb As Thumb
    Dim mBottomRightThumb As Thumb
    ''' <summary>
    ''' Holds the thumbs in the order they are built. That order sets their visual indexes and their
    ''' draw order.
    ''' </summary>
    Dim mVisualChildren As VisualCollection

    ' Raised when the user drags the thumb.
    Public Event DragCompleted As EventHandler
    Public Event DragStarted As EventHandler

    ' Adjust the width if the thumb that was dragged is on the left.
    '
    ' As we are resizing we need to be conscious of the ContentControl width.
    ' We are inverting to ensure that the opposite corner remains where it is.
    ' In addition we consider the ContentControl MinWidth and the Adorner MinWidth.
    Private Sub HandleLeft(ByVal sender As Object, ByVal args As DragDeltaEventArgs)
        Dim adornedElement As FrameworkElement = TryCast(Me.AdornedElement, FrameworkElement)
        Dim thumb As Thumb = TryCast(sender, Thumb)

        If adornedElement Is Nothing OrElse thumb Is Nothing Then Return

        ' Ensure that the Width and Height are properly initialized after the resize.
        EnforceSize(adornedElement)

        ' Change the size by the amount the user drags the mouse, as long as it's larger 
        ' than the width or height of an adorner, respectively.
        Dim oldWidth As Double = adornedElement.Width
        ' EnforceSize must run first. An unset Width is NaN, and NaN minus the change would stay
        ' NaN. The lower bound is the thumb's own desired size, which shrinks as the zoom grows.
        Dim newWidth As Double = Math.Max(adornedElement.Width - args.HorizontalChange, thumb.DesiredSize.Width)
        ' Canvas.GetLeft returns NaN if Left was never set, which would make the new Left NaN as
        ' well.
        Dim left As Double = Canvas.GetLeft(adornedElement)
        ' Width is assigned only after oldWidth and Left have been read, because both feed the
        ' Left correction below.
        adornedElement.Width = newWidth
        ' Width 100 at Left 50, dragged 10 to the right, gives width 90 and Left 60. The right
        ' edge stays at 150. When the clamp applies, Left moves only by the width actually lost.
        Canvas.SetLeft(adornedElement, left - (newWidth - oldWidth))
    End Sub

    ' Adjust the width if the thumb that was dragged is on the right.
    '
    ' As we are resizing we need to be conscious of the ContentControl width.
    ' In addition we consider the ContentControl MinWidth and the Adorner MinWidth.
    Private Sub HandleRight(ByVal sender As Object, ByVal args As DragDeltaEventArgs)
        ' Only Width changes and Left is left alone, so the left edge stays fixed. A positive
        ' HorizontalChange widens the element.
        Dim adornedElement As FrameworkElement = TryCast(Me.AdornedElement, FrameworkElement)
        Dim thumb As Thumb = TryCast(sender, Thumb)

        If adornedElement Is Nothing OrElse thumb Is Nothing Then Return

        ' Ensure that the Width and Height are properly initialized after the resize.
        EnforceSize(adornedElement)

        ' Change the size by the amount the user drags the mouse, as long as it's larger 
        ' than the width or height of an adorner, respectively.
        adornedElement.Width = Math.Max(adornedElement.Width + args.HorizontalChange, thumb.DesiredSize.Width)
    End Sub

    ' Adjust the height if the thumb that was dragged is on the top.
    '
    ' As we are resizing we need to be conscious of the ContentControl height.
    ' We are inverting to ensure that the opposite corner remains where it is.
    ' In addition we consider the ContentControl MinWidth and the Adorner MinWidth.
    Private Sub HandleTop(ByVal sender As Object, ByVal args As DragDeltaEventArgs)
        Dim adornedElement As FrameworkElement = TryCast(Me.AdornedElement, FrameworkElement)
        Dim thumb As Thumb = TryCast(sender, Thumb)

        If adornedElement Is Nothing OrElse thumb Is Nothing Then Return

        ' Ensure that the Width and Height are properly initialized after the resize.
        EnforceSize(adornedElement)

        ' Change the size by the amount the user drags the mouse, as long as it's larger 
        ' than the width or height of an adorner, respectively.
        Dim oldHeight As Double = adornedElement.Height
        ' Height 80 at Top 20, dragged 5 down, gives height 75 and Top 25. The bottom edge stays
        ' at 100.
        Dim newHeight As Double = Math.Max(adornedElement.Height - args.VerticalChange, thumb.DesiredSize.Height)

        Dim top As Double = Canvas.GetTop(adornedElement)
        adornedElement.Height = newHeight
        ' The Top correction uses the clamped height, so at the minimum size the bottom edge still
        ' stays put.
        Canvas.SetTop(adornedElement, top - (newHeight - oldHeight))
    End Sub

    ' Adjust the height if the thumb that was dragged is on the bottom.
    '
    ' As we are resizing we need to be conscious of the ContentControl height.
    ' In addition we consider the ContentControl MinWidth and the Adorner MinWidth.
    Private Sub HandleBottom(ByVal sender As Object, ByVal args As DragDeltaEventArgs)
        ' Top is untouched, so the top edge stays fixed. The height follows the drag and never
        ' drops below the thumb's height.
        Dim adornedElement As FrameworkElement = TryCast(Me.AdornedElement, FrameworkElement)
        Dim thumb As Thumb = TryCast(sender, Thumb)

        If adornedElement Is Nothing OrElse thumb Is Nothing Then Return

        ' Ensure that the Width and Height are properly initialized after the resize.
        EnforceSize(adornedElement)

        ' Change the size by the amount the user drags the mouse, as long as it's larger 
        ' than the width or height of an adorner, respectively.
        adornedElement.Height = Math.Max(args.VerticalChange + adornedElement.Height, thumb.DesiredSize.Height)
    End Sub

    ' Adjust the Width and Height if the thumb that was dragged is on the TopLeft.
    '
    ' As we are resizing we need to be conscious of the ContentControl Width and Height.
    ' We are inverting to ensure that the opposite corners remains where it is.
    ' In addition we consider the ContentControl MinWidth,MinHeight and the Adorner MinWidth and MinHeight.
    Private Sub HandleTopLeft(ByVal sender As Object, ByVal args As DragDeltaEventArgs)

        Dim adornedElement As FrameworkElement = TryCast(Me.AdornedElement, FrameworkElement)
        Dim thumb As Thumb = TryCast(sender, Thumb)

        If adornedElement Is Nothing OrElse thumb Is Nothing Then Return

        ' Ensure that the Width and Height are properly initialized after the resize.
        EnforceSize(adornedElement)
        ' Change the size by the amount the user drags the mouse, as long as it's larger 
        ' than the width or height of an adorner, respectively.
        Dim newWidth As Double
        Dim newHeight As Double

        ' The two axes are handled independently, each pinning its opposite edge, so the
        ' bottom-right corner stays put. Each axis must read its old size before assigning the new
        ' one.
        Dim oldWidth As Double = adornedElement.Width
        newWidth = Math.Max(adornedElement.Width - args.HorizontalChange, thumb.DesiredSize.Width)
        Dim left As Double = Canvas.GetLeft(adornedElement)
        adornedElement.Width = newWidth
        Canvas.SetLeft(adornedElement, left - (newWidth - oldWidth))

        Dim oldHeight As Double = adornedElement.Height
        newHeight = Math.Max(adornedElement.Height - args.VerticalChange, thumb.DesiredSize.Height)

        Dim top As Double = Canvas.GetTop(adornedElement)
        adornedElement.Height = newHeight
        Canvas.SetTop(adornedElement, top - (newHeight - oldHeight))

    End Sub

    ' Adjust the Width and Height if the thumb that was dragged is on the TopRight.
    '
    ' As we are resizing we need to be conscious of the ContentControl Width and Height.
    ' We are inverting to ensure that the opposite corners remains where it is.
    ' In addition we consider the ContentControl MinWidth,MinHeight and the Adorner MinWidth and MinHeight.
    Private Sub HandleTopRight(ByVal sender As Object, ByVal args As DragDeltaEventArgs)

        Dim adornedElement As FrameworkElement = TryCast(Me.AdornedElement, FrameworkElement)
        Dim thumb As Thumb = TryCast(sender, Thumb)

        If adornedElement Is Nothing OrElse thumb Is Nothing Then Return

        ' Ensure that the Width and Height are properly initialized after the resize.
        EnforceSize(adornedElement)

        ' Change the size by the amount the user drags the mouse, as long as it's larger 
        ' than the width or height of an adorner, respectively.
        Dim newHeight As Double

        ' The width follows the right edge with Left unchanged. The height is taken from the top
        ' with the bottom edge pinned, so the bottom-left corner stays put.
        adornedElement.Width = Math.Max(adornedElement.Width + args.HorizontalChange, thumb.DesiredSize.Width)
        Dim oldHeight As Double = adornedElement.Height
        newHeight = Math.Max(adornedElement.Height - args.VerticalChange, thumb.DesiredSize.Height)

        Dim top As Double = Canvas.GetTop(adornedElement)
        adornedElement.Height = newHeight
        Canvas.SetTop(adornedElement, top - (newHeight - oldHeight))


    End Sub

    ' Adjust the Width and Height if the thumb that was dragged is on the BottomLeft.
    '
    ' As we are resizing we need to be conscious of the ContentControl Width and Height.
    ' We are inverting to ensure that the opposite corners remains where it is.
    ' In addition we consider the ContentControl MinWidth,MinHeight and the Adorner MinWidth and MinHeight.
    Private Sub HandleBottomLeft(ByVal sender As Object, ByVal args As DragDeltaEventArgs)

        Dim adornedElement As FrameworkElement = TryCast(Me.AdornedElement, FrameworkElement)
        Dim thumb As Thumb = TryCast(sender, Thumb)

        If adornedElement Is Nothing OrElse thumb Is Nothing Then Return

        ' Ensure that the Width and Height are properly initialized after the resize.
        EnforceSize(adornedElement)

        ' Change the size by the amount the user drags the mouse, as long as it's larger 
        ' than the width or height of an adorner, respectively.
        Dim newWidth As Double

        ' The height grows downward with Top unchanged. The width changes with the right edge
        ' pinned, so the top-right corner stays put.
        adornedElement.Height = Math.Max(args.VerticalChange + adornedElement.Height, thumb.DesiredSize.Height)

        Dim oldWidth As Double = adornedElement.Width
        newWidth = Math.Max(adornedElement.Width - args.HorizontalChange, thumb.DesiredSize.Width)

        Dim left As Double = Canvas.GetLeft(adornedElement)
        adornedElement.Width = newWidth
        Canvas.SetLeft(adornedElement, left - (newWidth - oldWidth))

    End Sub

    ' Adjust the Width and Height if the thumb that was dragged is on the BottomRight.
    '
    ' As we are resizing we need to be conscious of the ContentControl Width and Height.
    ' In addition we consider the ContentControl MinWidth,MinHeight and the Adorner MinWidth and MinHeight.
    Private Sub HandleBottomRight(ByVal sender As Object, ByVal args As DragDeltaEventArgs)

        ' Neither Left nor Top changes, so the top-left corner stays put and the element grows or
        ' shrinks toward the bottom right.
        Dim adornedElement As FrameworkElement = TryCast(Me.AdornedElement, FrameworkElement)
        Dim thumb As Thumb = TryCast(sender, Thumb)

        If adornedElement Is Nothing OrElse thumb Is Nothing Then Return

        ' Ensure that the Width and Height are properly initialized after the resize.
        EnforceSize(adornedElement)

        ' Change the size by the amount the user drags the mouse, as long as it's larger 
        ' than the width or height of an adorner, respectively.
        adornedElement.Width = Math.Max(adornedElement.Width + args.HorizontalChange, thumb.DesiredSize.Width)
        adornedElement.Height = Math.Max(args.VerticalChange + adornedElement.Height, thumb.DesiredSize.Height)

    End Sub

    ' Handler for drag completion
    Private Sub HandleDragCompleted(ByVal sender As Object, ByVal e As DragCompletedEventArgs)
        ' All eight thumbs share this handler. Listeners get one event with EventArgs.Empty and
        ' cannot tell which thumb was dragged. The element has already been resized by each
        ' DragDelta before this is raised.
        RaiseEvent DragCompleted(Me, EventArgs.Empty)
    End Sub

    Protected Overrides Function ArrangeOverride(ByVal finalSize As System.Windows.Size) As System.Windows.Size
        Dim adornedWidth As Double = Me.AdornedElement.DesiredSize.Width
        Dim adornedHeight As Double = Me.AdornedElement.DesiredSize.Height
        ' slotWidth and slotHeight come from the adorner's own DesiredSize, not from a thumb's
        ' size.
        Dim slotWidth As Double = Me.DesiredSize.Width
        Dim slotHeight As Double = Me.DesiredSize.Height

        Dim leftRect As Rect = New Rect(-slotWidth / 2, adornedHeight - slotHeight, slotWidth, slotHeight)
        Dim rightRect As Rect = New Rect(adornedWidth - slotWidth / 2, adornedHeight - slotHeight, slotWidth, slotHeight)
        Dim topRect As Rect = New Rect(adornedWidth - slotWidth, -slotHeight / 2, slotWidth, slotHeight)
        Dim bottomRect As Rect = New Rect(adornedWidth - slotWidth, adornedHeight - slotHeight / 2, slotWidth, slotHeight)
        ' The corner rectangles are centred on the element's corners. The top-left one starts at
        ' minus half a thumb on each axis, and the others are offset by the element's width or
        ' height.
        Dim topLeftRect As Rect = New Rect(-slotWidth / 2, -slotHeight / 2, slotWidth, slotHeight)
        Dim topRightRect As Rect = New Rect(adornedWidth - slotWidth / 2, -slotHeight / 2, slotWidth, slotHeight)
        Dim bottomLeftRect As Rect = New Rect(-slotWidth / 2, adornedHeight - slotHeight / 2, slotWidth, slotHeight)
        Dim bottomRightRect As Rect = New Rect(adornedWidth - slotWidth / 2, adornedHeight - slotHeight / 2, slotWidth, slotHeight)

        ' Every thumb must be arranged here; a thumb that is not arranged gets no layout slot and
        ' is not shown.
        mLeftThumb.Arrange(leftRect)
        mRightThumb.Arrange(rightRect)
        mTopThumb.Arrange(topRect)
        mBottomThumb.Arrange(bottomRect)

        mTopLeftThumb.Arrange(topLeftRect)
        mTopRightThumb.Arrange(topRightRect)
        mBottomLeftThumb.Arrange(bottomLeftRect)
        mBottomRightThumb.Arrange(bottomRightRect)

        ' Return the final size.
        Return finalSize
    End Function

    ''' <summary>
    ''' isRound picks ResizeThumbTemplate, which the constructor uses for the corners. False picks
    ''' CanvasThumbTemplate, which it uses for the sides.
    ''' </summary>
    Private Sub BuildAdornerCorner(ByRef cornerThumb As Thumb, ByVal customizedCursor As Cursor, ByVal isRound As Boolean)
        If Not (cornerThumb Is Nothing) Then Return

        cornerThumb = New Thumb()

        ' Set some arbitrary visual characteristics.
        cornerThumb.Cursor = customizedCursor
        ' ForceCursor keeps the resize cursor during a drag, even after the pointer leaves the 6
        ' pixel thumb.
        cornerThumb.ForceCursor = True
        cornerThumb.Width = 6
        cornerThumb.Height = 6

        If isRound Then
            cornerThumb.Template = CType(Me.FindResource("ResizeThumbTemplate"), ControlTemplate)
        Else
            cornerThumb.Template = CType(Me.FindResource("CanvasThumbTemplate"), ControlTemplate)
        End If

        mVisualChildren.Add(cornerThumb)
    End Sub

    ' Helper to force the element to a specific size.
    Private Sub EnforceSize(ByVal adornedElement As FrameworkElement)
        ' Double.Equals treats NaN as equal to itself, unlike =, so an unset Width or Height is
        ' caught here.
        If adornedElement.Width.Equals(Double.NaN) Then
            adornedElement.Width = adornedElement.DesiredSize.Width
        End If
        If adornedElement.Height.Equals(Double.NaN) Then
            adornedElement.Height = adornedElement.DesiredSize.Height
        End If

        Dim parent As FrameworkElement = TryCast(adornedElement.Parent, FrameworkElement)
        If parent IsNot Nothing Then
            ' Before the parent has been arranged, its ActualHeight and ActualWidth are 0, and
            ' these become the caps.
            adornedElement.MaxHeight = parent.ActualHeight
            adornedElement.MaxWidth = parent.ActualWidth
        End If
    End Sub

    ''' <summary>
    ''' WPF finds the thumbs only through these two overrides. GetVisualChild expects an index from
    ''' 0 to Count - 1.
    ''' </summary>
    Protected Overrides ReadOnly Property VisualChildrenCount() As Integer
        Get
            Return mVisualChildren.Count
        End Get
    End Property

    Protected Overrides Function GetVisualChild(ByVal index As Integer) As System.Windows.Media.Visual
        Return mVisualChildren(index)
    End Function

    Public Overrides Function GetDesiredTransform(ByVal transform As GeneralTransform) As GeneralTransform
        Dim matrixTransform As MatrixTransform = DirectCast(transform, MatrixTransform)
        ' Only M11 is read, so the same scale is applied to both axes. A transform that is not a
        ' MatrixTransform makes DirectCast throw.
        Dim scale As Double = matrixTransform.Matrix.M11

        ' The inverse LayoutTransform keeps each thumb the same size on screen at any zoom. At
        ' scale 2 a 6 unit thumb is laid out at 3 units, which also lowers the minimum size used
        ' by the resize handlers.
        mTopLeftThumb.LayoutTransform = New ScaleTransform(1 / scale, 1 / scale)
        mTopRightThumb.LayoutTransform = New ScaleTransform(1 / scale, 1 / scale)
        mBottomLeftThumb.LayoutTransform = New ScaleTransform(1 / scale, 1 / scale)
        mBottomRightThumb.LayoutTransform = New ScaleTransform(1 / scale, 1 / scale)

        mLeftThumb.LayoutTransform = New ScaleTransform(1 / scale, 1 / scale)
        mTopThumb.LayoutTransform = New ScaleTransform(1 / scale, 1 / scale)
        mRightThumb.LayoutTransform = New ScaleTransform(1 / scale, 1 / scale)
        mBottomThumb.LayoutTransform = New ScaleTransform(1 / scale, 1 / scale)
        Return MyBase.GetDesiredTransform(transform)
    End Function


    ''' <summary>
    ''' The VisualCollection must exist before any BuildAdornerCorner call, because each new thumb
    ''' is added to it.
    ''' </summary>
    Public Sub New(ByVal adornedElement As UIElement)
        ' Call base constructor.
        MyBase.New(adornedElement)

        ' Create a VisualCollection to contain the adorner.
        mVisualChildren = New VisualCollection(Me)

        ' Initialize the left, right, top, and bottom adorner.
        BuildAdornerCorner(mLeftThumb, Cursors.SizeWE, False)
        BuildAdornerCorner(mRightThumb, Cursors.SizeWE, False)
        BuildAdornerCorner(mTopThumb, Cursors.SizeNS, False)
        BuildAdornerCorner(mBottomThumb, Cursors.SizeNS, False)

        ' Initialize the four corner adorners.
        BuildAdornerCorner(mTopLeftThumb, Cursors.SizeNWSE, True)
        BuildAdornerCorner(mTopRightThumb, Cursors.SizeNESW, True)
        BuildAdornerCorner(mBottomLeftThumb, Cursors.SizeNESW, True)
        BuildAdornerCorner(mBottomRightThumb, Cursors.SizeNWSE, True)

        ' Add handlers for resizing.
        AddHandler mLeftThumb.DragDelta, AddressOf HandleLeft
        ' Each thumb has its own DragDelta handler, because each one pins a different edge or
        ' corner.
        AddHandler mRightThumb.DragDelta, AddressOf HandleRight
        AddHandler mTopThumb.DragDelta, AddressOf HandleTop
        AddHandler mBottomThumb.DragDelta, AddressOf HandleBottom
        AddHandler mTopLeftThumb.DragDelta, AddressOf HandleTopLeft
        AddHandler mTopRightThumb.DragDelta, AddressOf HandleTopRight
        AddHandler mBottomLeftThumb.DragDelta, AddressOf HandleBottomLeft
        AddHandler mBottomRightThumb.DragDelta, AddressOf HandleBottomRight

        AddHandler mLeftThumb.DragCompleted, AddressOf HandleDragCompleted
        AddHandler mRightThumb.DragCompleted, AddressOf HandleDragCompleted
        AddHandler mTopThumb.DragCompleted, AddressOf HandleDragCompleted
        AddHandler mBottomThumb.DragCompleted, AddressOf HandleDragCompleted
        AddHandler mTopLeftThumb.DragCompleted, AddressOf HandleDragCompleted
        AddHandler mTopRightThumb.DragCompleted, AddressOf HandleDragCompleted
        AddHandler mBottomLeftThumb.DragCompleted, AddressOf HandleDragCompleted
        AddHandler mBottomRightThumb.DragCompleted, AddressOf HandleDragCompleted
    End Sub
End Class
