' Adds resize handles to the canvas: thumbs on the right edge, the bottom edge and the
' bottom-right corner, drawn over a translucent preview rectangle. When a drag starts, the preview
' is shown at the element's rendered size, and each drag step sizes the preview from that starting
' size and stores the result in CroppedSize. On release the preview is hidden and DragCompleted is
' raised, so listeners can read CroppedSize. GetDesiredTransform divides the thumb sizes by the
' view scale so the handles keep a steady on-screen size when zoomed.
Imports System.Windows.Documents
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives

''' <summary>
''' An adorner for Canvas
''' </summary>
''' <remarks></remarks>
Public Class CanvasAdorner
    Inherits Adorner

    Dim mRightThumb As Thumb
    Dim mBottomThumb As Thumb
    Dim mBottomRightThumb As Thumb
    ''' <summary>
    ''' Translucent rectangle showing the size being dragged; hidden except during a drag.
    ''' </summary>
    Dim mPreview As Rectangle
    ''' <summary>
    ''' Holds the preview at index 0 and then the three thumbs; adding the preview first puts it
    ''' under the thumbs.
    ''' </summary>
    Dim mVisualChildren As VisualCollection
    ''' <summary>
    ''' Latest preview size; also used as the preview's arrange rectangle.
    ''' </summary>
    Dim mCroppedSize As Size
    ''' <summary>
    ''' Rendered size captured when a drag begins; every delta is measured from it, not from the
    ''' previous step.
    ''' </summary>
    Dim mStartSize As Size

    ''' <summary>
    ''' Set on drag start and on every delta, so after DragCompleted it holds the last previewed
    ''' size.
    ''' </summary>
    Public Property CroppedSize As Size
        Get
            Return mCroppedSize
        End Get
        Set(ByVal value As Size)
            mCroppedSize = value
        End Set
    End Property

    ' Raised when the user drags the thumb.
    Public Event DragCompleted As EventHandler
    Public Event DragStarted As EventHandler


    Private Sub HandleDragCompleted(ByVal sender As Object, ByVal e As DragCompletedEventArgs)
        mPreview.Visibility = Visibility.Hidden
        RaiseEvent DragCompleted(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The preview starts at the canvas's size.
    ''' </summary>
    Private Sub HandleDragStarted(ByVal sender As Object, ByVal e As DragStartedEventArgs)
        ' RenderSize is used because it holds the laid-out size even when Width or Height is unset
        ' (NaN).
        mStartSize = Me.AdornedElement.RenderSize
        SetPreview(mStartSize)
        mPreview.Visibility = Visibility.Visible
    End Sub

    ''' <summary>
    ''' The thumbs stay put while dragging, so each change counts from where the drag began. The
    ''' right thumb sets the width only, the bottom one the height only; sizes are whole pixels,
    ''' at least 1.
    ''' </summary>
    Private Sub HandleDragDelta(ByVal sender As Object, ByVal e As DragDeltaEventArgs)
        ' Example: start 400x300 and drag the right thumb by +25.6, +10 gives width Round(425.6) =
        ' 426, while the height stays 300; dragging it by -500 gives Max(1, -100) = 1.
        Dim width As Double = If(sender Is mBottomThumb, mStartSize.Width, Math.Max(1, Math.Round(mStartSize.Width + e.HorizontalChange)))
        Dim height As Double = If(sender Is mRightThumb, mStartSize.Height, Math.Max(1, Math.Round(mStartSize.Height + e.VerticalChange)))
        SetPreview(New Size(width, height))
    End Sub

    Private Sub SetPreview(ByVal size As Size)
        ' Keeps CroppedSize and the rectangle in step, so ArrangeOverride and listeners see the
        ' same size.
        CroppedSize = size
        mPreview.Width = size.Width
        mPreview.Height = size.Height
    End Sub

    ' Layout the corner thumb when the object is arranged.
    Protected Overrides Function ArrangeOverride(ByVal finalSize As System.Windows.Size) As System.Windows.Size
        Dim adornedWidth As Double = Me.AdornedElement.DesiredSize.Width
        Dim adornedHeight As Double = Me.AdornedElement.DesiredSize.Height

        ' Each thumb straddles the edge line, with its top-left at the edge's midpoint; for
        ' 400x300 with 6-unit thumbs the right thumb goes at (397, 150), the bottom one at (200,
        ' 297) and the corner one at (397, 297).
        Dim rightRect As Rect = New Rect(adornedWidth - mRightThumb.Width / 2, _
                                           adornedHeight / 2, _
                                           mRightThumb.Width, _
                                           mRightThumb.Height)
        Dim bottomRect As Rect = New Rect(adornedWidth / 2, _
                                         adornedHeight - mBottomThumb.Height / 2, _
                                         mBottomThumb.Width, _
                                         mBottomThumb.Height)
        Dim bottomRightRect As Rect = New Rect(adornedWidth - mRightThumb.Width / 2, _
                                           adornedHeight - mBottomThumb.Height / 2, _
                                           mBottomRightThumb.Width, _
                                           mBottomRightThumb.Height)

        mRightThumb.Arrange(rightRect)
        mBottomThumb.Arrange(bottomRect)
        mBottomRightThumb.Arrange(bottomRightRect)
        ' The preview is anchored at the origin, so it grows and shrinks from the top-left corner.
        mPreview.Arrange(New Rect(mCroppedSize))

        ' Return the final size.
        Return finalSize
    End Function

    Private Sub BuildAdornerCorner(ByRef cornerThumb As Thumb, ByVal customizedCursor As Cursor)
        ' The field is passed ByRef and only filled while still Nothing, so a repeated call leaves
        ' an existing thumb alone.
        If Not (cornerThumb Is Nothing) Then Return

        cornerThumb = New Thumb()

        ' Set some arbitrary visual characteristics.
        cornerThumb.Width = 6
        cornerThumb.Height = 6
        cornerThumb.Cursor = customizedCursor

        ' FindResource throws if CanvasThumbTemplate cannot be resolved from this adorner's
        ' resource lookup.
        cornerThumb.Template = CType(Me.FindResource("CanvasThumbTemplate"), ControlTemplate)
        mVisualChildren.Add(cornerThumb)
    End Sub

    Private Sub BuildPreview()
        If Not (mPreview Is Nothing) Then Return
        ' The element's Width and Height may be NaN here; the preview is resized from RenderSize
        ' when a drag starts anyway.
        Dim Element As FrameworkElement = TryCast(Me.AdornedElement, FrameworkElement)
        mPreview = New Rectangle()
        mPreview.Width = Element.Width
        mPreview.Height = Element.Height
        mPreview.Fill = New SolidColorBrush(Colors.PowderBlue)
        mPreview.Stroke = New SolidColorBrush(Colors.Black)
        mPreview.Opacity = 0.4
        mVisualChildren.Add(mPreview)
    End Sub

    ' Helper to force the element to a specific size.
    Private Sub EnforceSize(ByVal adornedElement As FrameworkElement)
        ' Equals is used because NaN = NaN is False, while Double.Equals treats two NaNs as equal;
        ' an unset Width reads as NaN.
        If adornedElement.Width.Equals(Double.NaN) Then
            adornedElement.Width = adornedElement.DesiredSize.Width
        End If
        If adornedElement.Height.Equals(Double.NaN) Then
            adornedElement.Height = adornedElement.DesiredSize.Height
        End If

        Dim parent As FrameworkElement = TryCast(adornedElement.Parent, FrameworkElement)
        If parent IsNot Nothing Then
            ' Caps the element at its parent's current actual size.
            adornedElement.MaxHeight = parent.ActualHeight
            adornedElement.MaxWidth = parent.ActualWidth
        End If
    End Sub

    Protected Overrides ReadOnly Property VisualChildrenCount() As Integer
        Get
            Return mVisualChildren.Count
        End Get
    End Property

    Protected Overrides Function GetVisualChild(ByVal index As Integer) As System.Windows.Media.Visual
        Return mVisualChildren(index)
    End Function

    ''' <summary>
    ''' The preview is built hidden and first, so the thumbs are drawn over it.
    ''' </summary>
    Public Sub New(ByVal adornedElement As UIElement)
        MyBase.New(adornedElement)
        mVisualChildren = New VisualCollection(Me)
        BuildPreview()
        mPreview.Visibility = Visibility.Hidden
        BuildAdornerCorner(mRightThumb, Cursors.SizeWE)
        BuildAdornerCorner(mBottomThumb, Cursors.SizeNS)
        BuildAdornerCorner(mBottomRightThumb, Cursors.SizeNWSE)
        ' All three thumbs share one set of handlers; HandleDragDelta tells them apart by sender.
        For Each thumb As Thumb In New Thumb() {mRightThumb, mBottomThumb, mBottomRightThumb}
            AddHandler thumb.DragStarted, AddressOf HandleDragStarted
            AddHandler thumb.DragDelta, AddressOf HandleDragDelta
            AddHandler thumb.DragCompleted, AddressOf HandleDragCompleted
        Next
    End Sub

    Public Overrides Function GetDesiredTransform(ByVal transform As GeneralTransform) As GeneralTransform
        ' DirectCast throws unless the incoming transform is a MatrixTransform.
        Dim matrixTransform As MatrixTransform = DirectCast(transform, MatrixTransform)
        ' Only M11 is read, so the horizontal scale is used for both sides; at scale 2 the thumbs
        ' become 3 units with a 0.5 border, which renders as 6 and 1 screen pixels.
        Dim scale As Double = matrixTransform.Matrix.M11
        mRightThumb.Width = 6 / scale
        mRightThumb.BorderThickness = New Thickness(1 / scale)
        mRightThumb.Height = 6 / scale
        mBottomThumb.Width = 6 / scale
        mBottomThumb.BorderThickness = New Thickness(1 / scale)
        mBottomThumb.Height = 6 / scale
        mBottomRightThumb.Width = 6 / scale
        mBottomRightThumb.BorderThickness = New Thickness(1 / scale)
        mBottomRightThumb.Height = 6 / scale
        Return MyBase.GetDesiredTransform(transform)
    End Function

End Class
