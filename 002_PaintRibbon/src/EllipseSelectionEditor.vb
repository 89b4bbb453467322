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

    ''' <summary>
    ''' The mask is the part of the ellipse inscribed in the marquee that lies on the layer, so the
    ''' selection's source is the clipped box itself; Nothing when no part of it lies on the layer.
    ''' </summary>
    Protected Overrides Function OnCreateSelection(ByVal shape As Shape) As SelectionBase
        Dim box As Int32Rect = UIModel.NormalizeBounds(Canvas.GetLeft(shape), Canvas.GetTop(shape), shape.Width, shape.Height)
        Dim clip As Int32Rect = OnNormalizeBounds(box)
        If clip.Width <= 0 OrElse clip.Height <= 0 Then Return Nothing

        Dim mask(clip.Width * clip.Height - 1) As Integer
        For y As Integer = 0 To clip.Height - 1
            For x As Integer = 0 To clip.Width - 1
                Dim dx As Double = (x + clip.X - box.X + 0.5) / box.Width - 0.5
                Dim dy As Double = (y + clip.Y - box.Y + 0.5) / box.Height - 0.5
                If dx * dx + dy * dy <= 0.25 Then mask(y * clip.Width + x) = &HFF000000
            Next
        Next

        Return New AreaSelection(clip.X, clip.Y, clip.Width, clip.Height, mask)
    End Function

End Class
