' Lifts the selected pixels off the layer into a movable Image and later stamps them back.
' OnCreateSelection snapshots the area for undo, copies the masked pixels out, clears them to
' transparent on the layer and wraps the copy in a BitmapSource at the selection's origin. On
' Escape or an editor change, RenderToLayer draws the image back, and OnGetBounds reports its
' current canvas position and size.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Controls
Imports System.Windows.Shapes
Imports System.Math

Public Class BlackCursorEditor
    Inherits CursorEditorBase

    Protected Overrides Function OnGetBounds(ByVal shape As Visual) As Int32Rect
        Dim element As Image = shape
        Dim x As Double = element.GetValue(Canvas.LeftProperty)
        Dim y As Double = element.GetValue(Canvas.TopProperty)
        Dim rect As Rect = New Rect(x, y, element.Width, element.Height)
        Dim bounds As Int32Rect = UIModel.NormalizeBounds(rect)
        Return bounds
    End Function

    ''' <summary>
    ''' Left empty because the undo snapshot is already taken in OnCreateSelection, before the
    ''' pixels are cleared.
    ''' </summary>
    Protected Overrides Sub OnPrepareUndo(ByVal bounds As Int32Rect)
    End Sub

    Protected Overrides Function OnCreateSelection(ByVal selection As SelectionBase) As FrameworkElement
        Dim x As Integer = selection.X
        Dim y As Integer = selection.Y
        Dim w As Integer = selection.Width
        Dim h As Integer = selection.Height
        Dim mask As Integer() = selection.GetSelectionMask
        Dim bounds As Int32Rect = New Int32Rect(x, y, w, h)
        Dim img As Image = New Image

        img.Stretch = Stretch.Fill

        Canvas.SetLeft(img, x)
        Canvas.SetTop(img, y)

        img.Width = w
        img.Height = h

        ' Must come before SetSelection so that the snapshot still holds the original pixels.
        UndoService.PushUndo(Layer, bounds)

        Dim data As Integer() = Layer.GetSelection(bounds, mask)

        Layer.SetSelection(bounds, PaintUtilities.TransparentColorValue, mask)

        ' The stride is one row of the selection: a width of 40 at 4 bytes per pixel gives 160.
        Dim source As BitmapSource = BitmapSource.Create(w, h, 96, 96, Layer.Format, Nothing, data, w * Layer.BytesPerPixel)

        img.Source = source
        Return img
    End Function

    Protected Overrides Sub OnHandleEscape()
        RenderToLayer(mShape)
        MyBase.OnHandleEscape()
    End Sub

    Public Overrides Function NotifyEditorChanging(ByVal nextEditor As EditorBase) As Boolean
        RenderToLayer(mShape)
        Return True
    End Function

#Region " Constructors "

    Public Sub New()
        Cursor = CType(FindResource("CursorBlack"), TextBlock).Cursor
    End Sub

#End Region

End Class
