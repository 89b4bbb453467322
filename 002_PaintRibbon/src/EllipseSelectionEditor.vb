Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Shapes
Imports System.Windows.Controls

''' <summary>
''' Supplies an ellipse marquee; dragging and selecting come from SelectionEditorBase.
''' </summary>
Public Class EllipseSelectionEditor
    Inherits SelectionEditorBase

    Public Sub New()
    End Sub

    Protected Overrides Function OnCreateShape() As Shape
        Return New Ellipse
    End Function

    Protected Overrides Function OnCreateCursor() As Cursor
        Return CType(FindResource("CursorEllipseSelect"), TextBlock).Cursor
    End Function

End Class
