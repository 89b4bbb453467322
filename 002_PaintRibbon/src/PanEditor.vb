Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls

''' <summary>
''' Scrolls the drawing board by dragging.
''' </summary>
Public Class PanEditor
    Inherits EditorBase

    ''' <summary>
    ''' True only between a press and the following release; OnMouseMove scrolls only while it is
    ''' set.
    ''' </summary>
    Private mEditing As Boolean
    ''' <summary>
    ''' Press position relative to this editor, the point each move measures its drag from.
    ''' </summary>
    Private mOrigin As Point
    Private mDrawingBoard As DrawingBoard

    Public Sub New()
        ' Finds the element named drawingBoard in the main window's logical tree, so that window
        ' must already hold it when this editor is built.
        mDrawingBoard = DirectCast(LogicalTreeHelper.FindLogicalNode(Application.Current.MainWindow, "drawingBoard"), DrawingBoard)

        Cursor = CType(FindResource("CursorPan"), TextBlock).Cursor
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Input.MouseButtonEventArgs)
        mEditing = True
        mOrigin = e.GetPosition(Me)
        Cursor = CType(FindResource("CursorPanMouseDown"), TextBlock).Cursor
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Input.MouseEventArgs)
        If mEditing Then
            Dim position As Point = e.GetPosition(Me)
            ' The distance dragged from the press point is passed as the scroll offset.
            Dim x As Double = position.X - mOrigin.X
            Dim y As Double = position.Y - mOrigin.Y

            ' Offsets are absolute rather than added to the earlier scroll: a drag 40 right and 10
            ' down scrolls to (40, 10).
            mDrawingBoard.ScrollToHorizontalOffset(x)
            mDrawingBoard.ScrollToVerticalOffset(y)
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Input.MouseButtonEventArgs)
        If mEditing Then
            mEditing = False
            ' Restores the cursor the constructor set.
            Cursor = CType(FindResource("CursorPan"), TextBlock).Cursor
        End If
    End Sub

End Class
