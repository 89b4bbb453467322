' Freehand pencil: a press starts a Polyline at the cursor, each move appends the cursor position,
' and release renders the whole polyline into the layer. Nothing happens while CanRender is False.
Imports System.Windows
Imports System.Windows.Shapes
Imports System.Windows.Controls

Public Class ScribbleEditor
    Inherits LineEditorBase

    Private mEditing As Boolean
    Private mShape As Polyline

    Public Overrides Sub NotifyMouseDown(ByVal e As System.Windows.Input.MouseEventArgs)
        HandleMouseDown(e)
    End Sub

    Public Overrides Sub NotifyMouseMove(ByVal e As System.Windows.Input.MouseEventArgs)
        HandleMouseMove(e)
    End Sub

    Public Overrides Sub NotifyMouseUp(ByVal e As System.Windows.Input.MouseEventArgs)
        HandleMouseUp(e)
    End Sub

    Public Overrides Sub NotifyMouseEnter(ByVal e As System.Windows.Input.MouseEventArgs)
        ' Only a stroke in progress is ended when the cursor returns with both buttons up.
        If mEditing And e.LeftButton = Input.MouseButtonState.Released And e.RightButton = Input.MouseButtonState.Released Then
            HandleMouseUp(e)
        End If
    End Sub

    Private Sub HandleMouseDown(ByVal e As System.Windows.Input.MouseEventArgs)
        If CanRender = False Then
            Return
        End If

        mEditing = True

        Dim usePrimaryColor As Boolean
        Dim position As Point = e.GetPosition(Me)

        mShape = New Polyline
        mShape.Points.Add(position)

        ' The left button wins when both buttons are pressed; with neither pressed,
        ' usePrimaryColor stays False.
        If e.LeftButton = Input.MouseButtonState.Pressed Then
            usePrimaryColor = True
        ElseIf e.RightButton = Input.MouseButtonState.Pressed Then
            usePrimaryColor = False
        End If

        OnDecorateVisual(mShape, usePrimaryColor)

        ' Cleared after decoration so the open path is drawn as a stroke only and the area it
        ' encloses is not filled.
        mShape.Fill = Nothing
        Children.Add(mShape)
    End Sub

    Private Sub HandleMouseMove(ByVal e As System.Windows.Input.MouseEventArgs)
        If mEditing And CanRender Then
            Dim p As Point = e.GetPosition(Me)

            ' Every mouse move adds a vertex, so the point count grows with the drag length and
            ' the event rate.
            mShape.Points.Add(p)
        End If
    End Sub

    Private Sub HandleMouseUp(ByVal e As System.Windows.Input.MouseEventArgs)
        If mEditing And CanRender Then
            mEditing = False
            RenderToLayer(mShape)
        End If
    End Sub

#Region " Constructors "

    Public Sub New()
        Cursor = CType(FindResource("CursorPencil"), TextBlock).Cursor
    End Sub

#End Region

End Class
