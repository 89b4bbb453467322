' Zoom tool: a box that follows the mouse marks the area in view. A left click doubles the drawing
' board's scale up to 32, a right click halves it down to 0.125, and then the board scrolls to the
' clicked point.
Imports System.Windows
Imports System.Windows.Shapes
Imports System.Windows.Media
Imports System.Windows.Input
Imports System.Windows.Controls

Public Class MagnifierEditor
    Inherits EditorBase

    Private mOrigin As Point
    Private mShape As Rectangle
    Private mDrawingBoard As DrawingBoard

    Public Sub New()
        mDrawingBoard = DirectCast(LogicalTreeHelper.FindLogicalNode(Application.Current.MainWindow, "drawingBoard"), DrawingBoard)

        Cursor = CType(FindResource("CursorZoom"), TextBlock).Cursor

        mShape = New Rectangle
        mShape.Stroke = New SolidColorBrush(Colors.Black)
        mShape.Fill = New SolidColorBrush(Colors.Transparent)

        SetZoomBoxValues()
        Children.Add(mShape)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Input.MouseEventArgs)
        Dim pos As Point = e.GetPosition(Me)

        Canvas.SetLeft(mShape, pos.X - mShape.Width / 2)
        Canvas.SetTop(mShape, pos.Y - mShape.Height / 2)
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Input.MouseButtonEventArgs)
        mOrigin = e.GetPosition(Me)

        ' The click is passed as a percentage of the layer: x 300 on a 600-wide layer gives 50.
        Dim x As Double = mOrigin.X / Layer.Width * 100
        Dim y As Double = mOrigin.Y / Layer.Height * 100

        ' Doubling from 16 reaches 32; at 32, a further click leaves the scale unchanged.
        If (e.LeftButton <> MouseButtonState.Released) And (mDrawingBoard.Scale < 32) Then
            mDrawingBoard.Scale *= 2
        End If

        If (e.RightButton <> MouseButtonState.Released) And (mDrawingBoard.Scale > 0.125) Then
            mDrawingBoard.Scale /= 2
        End If

        mDrawingBoard.ScrollToPercentage(x, y)

        SetZoomBoxValues()
    End Sub

    Private Sub SetZoomBoxValues()
        ' Dividing by the scale keeps the box at 200 by 100 screen pixels with a one-pixel
        ' outline; at scale 4 it measures 50 by 25 layer units.
        mShape.Width = 200 / mDrawingBoard.Scale
        mShape.Height = 100 / mDrawingBoard.Scale
        mShape.StrokeThickness = 1 / mDrawingBoard.Scale
    End Sub

End Class
