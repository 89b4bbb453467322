' Flood-fills from the clicked pixel with the foreground colour, after taking an undo snapshot of
' the whole layer, and then repaints the whole layer.
Imports System.Windows.Input
Imports System.Windows
Imports System.Windows.Controls
Imports System.Math

Public Class FillBucketEditor
    Inherits EditorBase

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim bounds As Int32Rect = New Int32Rect(0, 0, Me.Layer.Width, Me.Layer.Height)

        UndoService.PushUndo(UIModel.CurrentDocument.SelectedLayer, bounds)

        Dim a As Integer = UIModel.ForeColor.A
        ' Channels are premultiplied by alpha using integer division, so A 128 with R 255 gives R
        ' 128.
        Dim r As Integer = UIModel.ForeColor.R * a \ 255
        Dim g As Integer = UIModel.ForeColor.G * a \ 255
        Dim b As Integer = UIModel.ForeColor.B * a \ 255
        ' Packs premultiplied ARGB, as the layer holds: A 255, R 16, G 32, B 48 gives &HFF102030.
        Dim replacement As Integer = (a << 24) Or (r << 16) Or (g << 8) Or b
        Dim pos As Point = e.GetPosition(Me)
        Dim target As Integer
        Dim x As Integer = Round(Floor(pos.X))
        Dim y As Integer = Round(Floor(pos.Y))

        ' The clicked pixel's stored value is the colour the filler matches against.
        target = Layer.Data(y * Layer.Width + x)

        Dim filler As FloodFillerBase

        filler = New QueueLinearFloodFiller(Layer, target, replacement)
        filler.FloodFill(x, y)

        Layer.Invalidate(0, 0, Layer.Width, Layer.Height)
    End Sub

#Region " Constructors "

    Public Sub New()
        Cursor = CType(FindResource("CursorPaintBucket"), TextBlock).Cursor
    End Sub

#End Region

End Class
