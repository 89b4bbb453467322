' Supplies a rectangle and its own cursor to the drag-to-draw logic in SimpleShapeEditorBase.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Shapes
Imports System.Windows.Controls

Public Class RectangleEditor
    Inherits SimpleShapeEditorBase

    Protected Overrides Function OnCreateShape() As System.Windows.Shapes.Shape
        Return New System.Windows.Shapes.Rectangle()
    End Function

    Protected Overrides Function OnCreateCursor() As System.Windows.Input.Cursor
        ' The resource is a TextBlock whose Cursor property holds the pointer image.
        Return CType(Me.FindResource("CursorRectangle"), TextBlock).Cursor
    End Function
End Class
