' Supplies an ellipse and its own cursor to the drag-to-draw logic in SimpleShapeEditorBase.
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class EllipseEditor
    Inherits SimpleShapeEditorBase

    Protected Overrides Function OnCreateShape() As System.Windows.Shapes.Shape
        Return New System.Windows.Shapes.Ellipse()
    End Function

    Protected Overrides Function OnCreateCursor() As System.Windows.Input.Cursor
        ' The cursor is read from a TextBlock resource rather than stored directly.
        Return CType(Me.FindResource("CursorEllipse"), TextBlock).Cursor
    End Function
End Class
