' Straight-line tool: a press starts a Line at the cursor, dragging moves its far end, and release
' renders it into the layer. Every step is skipped while CanRender is False. A press is also
' abandoned when decoration leaves the line without a stroke.
Imports System.Windows
Imports System.Windows.Shapes
Imports System.Windows.Controls

Public Class LineEditor
    Inherits LineEditorBase

    Private mEditing As Boolean
    Private mOrigin As Point
    Private mShape As Line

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
        ' Finishes a drag whose buttons were released outside the canvas.
        If e.LeftButton = Input.MouseButtonState.Released And e.RightButton = Input.MouseButtonState.Released Then
            HandleMouseUp(e)
        End If
    End Sub

    Private Sub HandleMouseDown(ByVal e As System.Windows.Input.MouseEventArgs)
        If CanRender = False Then
            Return
        End If

        mEditing = True

        Cursor = CType(FindResource("CursorLine"), TextBlock).Cursor

        mOrigin = e.GetPosition(Me)
        mShape = New Line

        ' The left button wins when both buttons are pressed; with neither pressed, the flag stays
        ' False.
        Dim usePrimaryColor As Boolean

        If e.LeftButton = Input.MouseButtonState.Pressed Then
            usePrimaryColor = True
        ElseIf e.RightButton = Input.MouseButtonState.Pressed Then
            usePrimaryColor = False
        End If

        OnDecorateVisual(mShape, usePrimaryColor)

        ' Without a stroke there is nothing to draw, so the line is never added or rendered.
        If mShape.Stroke Is Nothing Then
            mEditing = False
            Return
        End If

        ' Both ends start at the origin, so the line grows from a single point as the mouse moves.
        mShape.X1 = mOrigin.X
        mShape.Y1 = mOrigin.Y
        mShape.X2 = mOrigin.X
        mShape.Y2 = mOrigin.Y

        Children.Add(mShape)
    End Sub

    Private Sub HandleMouseMove(ByVal e As System.Windows.Input.MouseEventArgs)
        If mEditing And CanRender Then
            Dim position As Point = e.GetPosition(Me)

            mShape.X2 = position.X
            mShape.Y2 = position.Y
        End If
    End Sub

    Private Sub HandleMouseUp(ByVal e As System.Windows.Input.MouseEventArgs)
        If mEditing And CanRender Then
            mEditing = False
            Cursor = CType(FindResource("CursorLine"), TextBlock).Cursor
            RenderToLayer(mShape)
        End If
    End Sub

#Region " Constructors "

    Public Sub New()
        Cursor = CType(FindResource("CursorLine"), TextBlock).Cursor
    End Sub

#End Region

End Class
