Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class MoveThumb
    Inherits Thumb

    ''' <summary>
    ''' DataContext must be the moved Control or Nothing; any other type makes DirectCast throw.
    ''' </summary>
    Private Sub MoveThumb_DragDelta(ByVal sender As Object, ByVal e As DragDeltaEventArgs) Handles MyBase.DragDelta
        ' Get the control that is being moved.
        Dim designerItem As Control = DirectCast(DataContext, Control)

        If designerItem Is Nothing Then Return

        ' Get the canvas Left and Top properties, and modify them by the drag change.
        Dim left As Double = Canvas.GetLeft(designerItem)
        Dim top As Double = Canvas.GetTop(designerItem)
        Canvas.SetLeft(designerItem, left + e.HorizontalChange)
        Canvas.SetTop(designerItem, top + e.VerticalChange)
    End Sub

    Public Sub New()
        Me.Cursor = Cursors.Arrow
    End Sub
End Class
