' An eyedropper tool: a press, or a move with a button held, reads the layer pixel under the
' pointer. The left button sets that colour as the foreground colour and the right button sets it
' as the background colour.
Imports System.Windows
Imports System.Windows.Controls

Public Class ColourPickerEditor
    Inherits EditorBase
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Input.MouseButtonEventArgs)
        GetPixelColor(e)
    End Sub
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Input.MouseEventArgs)
        If e.LeftButton = Input.MouseButtonState.Pressed Or e.RightButton = Input.MouseButtonState.Pressed Then
            GetPixelColor(e)
        End If
    End Sub

    Public Sub GetPixelColor(ByVal e As System.Windows.Input.MouseEventArgs)
        Dim x As Integer = Math.Floor(e.GetPosition(Me).X)
        Dim y As Integer = Math.Floor(e.GetPosition(Me).Y)
        ' Layer data holds one Integer per pixel in row-major order; for example, x 3, y 2 on a
        ' 10-pixel-wide layer reads index 23.
        Dim color As Integer = MyBase.Layer.Data(y * MyBase.Layer.Width + x)
        If e.LeftButton = Input.MouseButtonState.Pressed Then
            UIModel.ForeColor = UIModel.ConvertLongToRGB(color)
        ElseIf e.RightButton = Input.MouseButtonState.Pressed Then
            UIModel.BackColor = UIModel.ConvertLongToRGB(color)
        End If
    End Sub
    Public Sub New()
        MyBase.Cursor = CType(FindResource("CursorColorPicker"), TextBlock).Cursor
    End Sub
End Class
