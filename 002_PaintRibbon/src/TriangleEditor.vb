Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes

''' <summary>
''' Draws a triangle, apex at the top centre, stretched over the dragged box. Holding Shift gives
''' equal width and height.
''' </summary>
Public Class TriangleEditor
    Inherits SimpleShapeEditorBase

    Protected Overrides Function OnCreateShape() As Shape
        Dim triangle As New Polygon()
        triangle.Points = New PointCollection From {New Point(0.5, 0), New Point(1, 1), New Point(0, 1)}
        triangle.Stretch = Stretch.Fill
        Return triangle
    End Function

    Protected Overrides Function OnCreateCursor() As System.Windows.Input.Cursor
        Return CType(Me.FindResource("CursorPaint"), TextBlock).Cursor
    End Function
End Class
