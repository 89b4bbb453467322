' Rectangle marquee: the press point and every dragged point are clamped to the layer, from 0 to
' its width and height, so the marquee cannot extend past it. On release, the marquee becomes a
' RectangleSelection.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Shapes
Imports System.Windows.Controls
Imports System.Math

Public Class RectangleSelectionEditor
    Inherits SelectionEditorBase

    Public Sub New()
    End Sub

    Protected Overrides Function OnCreateShape() As Shape
        Return New Rectangle
    End Function

    Protected Overrides Function OnCreateCursor() As Cursor
        Return CType(FindResource("CursorRectangleSelect"), TextBlock).Cursor
    End Function

    Protected Overrides Function OnCreateSelection(ByVal shape As Shapes.Shape) As SelectionBase
        Dim selection As RectangleSelection = New RectangleSelection()

        ' Position and size are floored separately: left 10.7 and width 20.9 give X 10 and Width
        ' 20.
        selection.X = Floor(Canvas.GetLeft(shape))
        selection.Y = Floor(Canvas.GetTop(shape))
        selection.Width = Floor(shape.Width)
        selection.Height = Floor(shape.Height)

        Return selection
    End Function

    Protected Overrides Sub OnHandleMouseDown(ByVal e As MouseEventArgs)
        ' Replaces the base behaviour, which takes the press point unclamped.
        mOrigin = e.GetPosition(Me)
        mOrigin.X = If(mOrigin.X < 0, 0, mOrigin.X)
        mOrigin.X = If(mOrigin.X > Layer.Width, Layer.Width, mOrigin.X)
        mOrigin.Y = If(mOrigin.Y < 0, 0, mOrigin.Y)
        mOrigin.Y = If(mOrigin.Y > Layer.Height, Layer.Height, mOrigin.Y)
    End Sub

    Public Overrides Sub NotifyMouseMove(ByVal e As System.Windows.Input.MouseEventArgs)
        If mEditing And CanRender Then
            ' The clamped point is stored in mLastPoint for the shared drag handler called below.
            mLastPoint = e.GetPosition(Me)
            mLastPoint.X = If(mLastPoint.X < 0, 0, mLastPoint.X)
            mLastPoint.X = If(mLastPoint.X > Layer.Width, Layer.Width, mLastPoint.X)
            mLastPoint.Y = If(mLastPoint.Y < 0, 0, mLastPoint.Y)
            mLastPoint.Y = If(mLastPoint.Y > Layer.Height, Layer.Height, mLastPoint.Y)
            HandleMouseMoveWithPosition()
        End If
    End Sub

End Class
