' Base for selection tools that show a movable shape over the layer and keep
' UIModel.CurrentSelector in step with it. SetSelection builds the shape, through the subclass's
' OnCreateSelection or from a given image, then attaches a SelectionAdorner and wires the drag
' handlers. A drag starts in shape_MouseDown, which records the start. OnMouseMove then offsets
' the shape by the pointer's travel, and shape_MouseUp ends the drag and copies the shape's
' rectangle into the selector, clipped to the layer. Arrow keys nudge the shape one unit, and
' Escape drops the selector.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input

Partial Public MustInherit Class CursorEditorBase
    Inherits EditorBase
    Implements ISelectionEditor
    Implements ICursorEditor
    ''' <summary>
    ''' True between shape_MouseDown and a mouse up; while it is set, OnMouseMove drags mShape.
    ''' </summary>
    Protected mEditing As Boolean
    Protected mOrigin As Point
    ''' <summary>
    ''' The shape's Canvas.Left/Top when the drag began; the new position is this value plus the
    ''' pointer's travel from mOrigin.
    ''' </summary>
    Protected mOld As Point
    Protected mShape As FrameworkElement
#Region " Constructors "
    Protected Sub New()
    End Sub
#End Region
#Region " ICursorEditor "
    ''' <summary>
    ''' Subclasses turn a selection's geometry into the shape placed on the canvas; UpdateSelection
    ''' later reads that shape's Canvas.Left/Top and Width/Height.
    ''' </summary>
    Protected MustOverride Function OnCreateSelection(ByVal selection As SelectionBase) As FrameworkElement
    Public Sub ClearSelection() Implements ISelectionEditor.ClearSelection
        MyBase.Children.Clear()
    End Sub
    ''' <summary>
    ''' Nudges move only the shape on the canvas; the selector is synced later, by a mouse up or an
    ''' adorner drag. Every key is marked handled, including keys that are not acted on.
    ''' </summary>
    Public Overrides Sub NotifyKeyDown(ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = Key.Left Then
            Canvas.SetLeft(mShape, Canvas.GetLeft(mShape) - 1)
        ElseIf e.Key = Key.Right Then
            Canvas.SetLeft(mShape, Canvas.GetLeft(mShape) + 1)
        ElseIf e.Key = Key.Up Then
            Canvas.SetTop(mShape, Canvas.GetTop(mShape) - 1)
        ElseIf e.Key = Key.Down Then
            Canvas.SetTop(mShape, Canvas.GetTop(mShape) + 1)
        ElseIf e.Key = Key.Escape Then
            OnHandleEscape()
        End If
        e.Handled = True
    End Sub
    Protected Overridable Sub OnHandleEscape()
        UIModel.CurrentSelector = Nothing
    End Sub
    Public Sub SetSelection(ByVal selection As SelectionBase) Implements ICursorEditor.SetSelection
        MyBase.Children.Clear()
        If selection Is Nothing Then
            ' A missing selection means the whole layer: a rectangle at 0,0 sized to the layer.
            selection = New RectangleSelection()
            selection.X = 0
            selection.Y = 0
            selection.Width = Me.Layer.Width
            selection.Height = Me.Layer.Height
        End If
        ' Published before the shape is built, so UpdateSelection, which returns early when there
        ' is no selector, can write back to it.
        UIModel.CurrentSelector = selection
        mShape = OnCreateSelection(selection)
        MyBase.Children.Add(mShape)
        ' Looked up only after the shape joins the canvas, because GetAdornerLayer searches the
        ' shape's visual ancestors.
        Dim adornerLayer As AdornerLayer = System.Windows.Documents.AdornerLayer.GetAdornerLayer(mShape)
        Dim adorner As New SelectionAdorner(mShape)
        adornerLayer.Add(adorner)
        ' Resizing through the adorner ends in DragCompleted, which resyncs the selector.
        AddHandler adorner.DragCompleted, AddressOf Me.adorner_DragCompleted

        AddHandler mShape.MouseDown, AddressOf Me.shape_MouseDown
        AddHandler mShape.MouseUp, AddressOf Me.shape_MouseUp
        UpdateSelection()
    End Sub
    ''' <summary>
    ''' Shows an image as the selection at the canvas origin; unlike the other overload, it neither
    ''' sets the current selector nor calls UpdateSelection.
    ''' </summary>
    Public Sub SetSelection(ByVal image As Image) Implements ICursorEditor.SetSelection
        MyBase.Children.Clear()
        mShape = image
        Canvas.SetLeft(mShape, 0)
        Canvas.SetTop(mShape, 0)
        MyBase.Children.Add(mShape)

        Dim adornerLayer As AdornerLayer = System.Windows.Documents.AdornerLayer.GetAdornerLayer(mShape)
        Dim adorner As New SelectionAdorner(mShape)
        adornerLayer.Add(adorner)
        AddHandler adorner.DragCompleted, AddressOf Me.adorner_DragCompleted

        AddHandler mShape.MouseDown, AddressOf Me.shape_MouseDown
        AddHandler mShape.MouseUp, AddressOf Me.shape_MouseUp
    End Sub
    ''' <summary>
    ''' Copies the shape's canvas rectangle into the selector and clips it to the layer. Example:
    ''' with left -10, width 120 and a layer 100 wide, the selector first gets X 0 and width 110.
    ''' The right-edge check (-10 + 120 &gt; 100) then cuts the width to 100 - 0 = 100.
    ''' </summary>
    Private Sub UpdateSelection()
        If UIModel.CurrentSelector Is Nothing Then Return
        Dim newX As Double = Canvas.GetLeft(mShape)
        Dim newY As Double = Canvas.GetTop(mShape)
        Dim newWidth As Double = mShape.Width
        Dim newHeight As Double = mShape.Height
        UIModel.CurrentSelector.X = newX
        UIModel.CurrentSelector.Y = newY
        UIModel.CurrentSelector.Width = newWidth
        UIModel.CurrentSelector.Height = newHeight
        If newX < 0 Then
            UIModel.CurrentSelector.Width = mShape.Width + newX
            UIModel.CurrentSelector.X = 0
        End If
        ' Uses the already clamped X, so a shape hanging off both edges is cut on both sides.
        If newX + newWidth > Me.Layer.Width Then
            UIModel.CurrentSelector.Width = Me.Layer.Width - UIModel.CurrentSelector.X
        End If
        If newY < 0 Then

            UIModel.CurrentSelector.Height = mShape.Height + newY
            UIModel.CurrentSelector.Y = 0
        End If
        If newY + newHeight > Me.Layer.Height Then
            UIModel.CurrentSelector.Height = Me.Layer.Height - UIModel.CurrentSelector.Y
        End If

        ' The mask receives the unclipped shape rectangle, not the clipped selector values.
        UIModel.CurrentSelector.SetSelectionMask(newX, newY, newWidth, newHeight)
    End Sub
#End Region
#Region " Event handlers "
    ''' <summary>
    ''' Example: a drag starting with the pointer at (50,50) and the shape at (10,10) moves the
    ''' shape to (18,7) when the pointer reaches (58,47).
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Input.MouseEventArgs)
        If mEditing Then
            Dim pt As Point = e.GetPosition(Me)
            Dim deltaX As Double = pt.X - mOrigin.X
            Dim deltaY As Double = pt.Y - mOrigin.Y
            Dim newX As Double = mOld.X + deltaX
            Dim newY As Double = mOld.Y + deltaY
            mShape.SetValue(Canvas.LeftProperty, newX)
            mShape.SetValue(Canvas.TopProperty, newY)
        End If
    End Sub
    ''' <summary>
    ''' Ends a drag without updating the selector; shape_MouseUp does both.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Input.MouseButtonEventArgs)
        mEditing = False
    End Sub
    ''' <summary>
    ''' Starts a drag of the shape from the pointer's position.
    ''' </summary>
    Public Sub shape_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        mEditing = True
        mOrigin = e.GetPosition(Me)
        mOld = New Point(Canvas.GetLeft(mShape), Canvas.GetTop(mShape))
    End Sub
    Public Sub shape_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        mEditing = False
        UpdateSelection()
    End Sub
    Private Sub adorner_DragCompleted(ByVal sender As Object, ByVal e As EventArgs)
        If UIModel.CurrentSelector Is Nothing Then Return
        UpdateSelection()
    End Sub
#End Region
    End Class
