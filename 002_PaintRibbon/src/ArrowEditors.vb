' Two drawing tools draw arrows on the selected layer: a line arrow stretched from the press point
' to the pointer, and a filled seven-point block arrow whose length and angle follow the pointer.
' Both run the same cycle. Mouse down builds a shape styled by OnDecorateVisual and adds it to the
' canvas as a live preview. Mouse move reshapes it while the editing flag is set, and mouse up
' restores the idle cursor and bakes the shape into the layer through RenderToLayer. Both report
' the whole layer as their bounds, so the undo record and the invalidated area cover the full
' layer.
Imports System.Windows, System.Windows.Controls, System.Windows.Shapes, System.Windows.Input, System.Windows.Media

Public Class LineArrowEditor
    Inherits LineEditorBase
    Private mEditing As Boolean
    Private mShape As LineArrowShape
    Private mOrigin As Point
    ''' <summary>
    ''' Full-layer bounds mean the arrow's content is never measured; RenderToLayer then normalizes
    ''' and invalidates the entire layer rectangle.
    ''' </summary>
    Protected Overrides Function OnGetBounds(ByVal shape As System.Windows.Media.Visual) As System.Windows.Int32Rect
        Return New Int32Rect(0, 0, MyBase.Layer.Width, MyBase.Layer.Height)
    End Function
    Public Overrides Sub NotifyMouseDown(ByVal e As System.Windows.Input.MouseEventArgs)
        If Not CanRender Then Return
        mEditing = True
        MyBase.Cursor = CType(FindResource("CursorPaintMouseDown"), TextBlock).Cursor
        mOrigin = e.GetPosition(Me)
        mShape = New LineArrowShape()
        OnDecorateVisual(mShape, (e.LeftButton = MouseButtonState.Pressed))

        ' The line arrow is left unfilled whatever the brush mode, so only its stroke draws it.
        mShape.Fill = Nothing

        ' With no stroke (NoLine mode) nothing would be visible, so the shape is not added to the
        ' canvas.
        If mShape.Stroke Is Nothing Then
            Return
        End If


        ' Both ends start at the press point, giving a zero-length line that NotifyMouseMove
        ' stretches.
        mShape.X1 = mOrigin.X
        mShape.Y1 = mOrigin.Y
        mShape.X2 = mOrigin.X
        mShape.Y2 = mOrigin.Y

        Children.Add(mShape)
    End Sub
    Public Overrides Sub NotifyMouseMove(ByVal e As System.Windows.Input.MouseEventArgs)
        If mEditing And CanRender Then
            Dim pt As Point = e.GetPosition(Me)
            ' Only the right and bottom edges are clamped to the canvas size; negative coordinates
            ' pass through unchanged.
            If pt.X > Width Then
                pt.X = Width
            End If
            If pt.Y > Height Then
                pt.Y = Height
            End If
            mShape.X2 = pt.X
            mShape.Y2 = pt.Y
        End If
    End Sub
    Public Overrides Sub NotifyMouseUp(ByVal e As System.Windows.Input.MouseEventArgs)
        If mEditing And CanRender Then
            mEditing = False
            MyBase.Cursor = CType(FindResource("CursorPaint"), TextBlock).Cursor
            RenderToLayer(mShape)
        End If
    End Sub

    Public Overrides Sub NotifyMouseEnter(ByVal e As System.Windows.Input.MouseEventArgs)
        ' If the pointer returns with both buttons up, the release happened elsewhere, so any
        ' pending drag is finished as if released here; NotifyMouseUp does nothing when no drag is
        ' active.
        If e.LeftButton = MouseButtonState.Released And e.RightButton = MouseButtonState.Released Then
            NotifyMouseUp(e)
            Return
        End If
    End Sub
    ''' <summary>
    ''' The idle paint cursor is taken from a TextBlock resource that carries it.
    ''' </summary>
    Public Sub New()
        MyBase.Cursor = CType(FindResource("CursorPaint"), TextBlock).Cursor
    End Sub
End Class
Public Class BlockArrowEditor
    Inherits EditorBase
    Private mEditing As Boolean
    ''' <summary>
    ''' Pointer angle around mCenter in degrees, used as the rotation of the polygon.
    ''' </summary>
    Private mAlpha As Double
    Private mShape As Polygon
    Private mCenter As Point
    ''' <summary>
    ''' Half the shaft height in pixels; the head reaches three times this on each side of the axis.
    ''' </summary>
    Private mThickness As Double = 6
    Protected Overrides Function OnGetBounds(ByVal shape As System.Windows.Media.Visual) As System.Windows.Int32Rect
        Return New Int32Rect(0, 0, MyBase.Layer.Width, MyBase.Layer.Height)
    End Function
    Public Overrides Sub NotifyMouseDown(ByVal e As System.Windows.Input.MouseEventArgs)
        If Not CanRender Then Return
        mEditing = True
        MyBase.Cursor = CType(FindResource("CursorPaintMouseDown"), TextBlock).Cursor
        mCenter = e.GetPosition(Me)
        mShape = New Polygon()
        OnDecorateVisual(mShape, (e.LeftButton = MouseButtonState.Pressed))
        ' Seven copies of the press point give NotifyMouseMove fixed indices 0 to 6 to overwrite,
        ' so the polygon starts collapsed to a point.
        mShape.Points.Add(mCenter)
        mShape.Points.Add(mCenter)
        mShape.Points.Add(mCenter)
        mShape.Points.Add(mCenter)
        mShape.Points.Add(mCenter)
        mShape.Points.Add(mCenter)
        mShape.Points.Add(mCenter)
        Children.Add(mShape)
    End Sub

    Public Overrides Sub NotifyMouseMove(ByVal e As System.Windows.Input.MouseEventArgs)
        If mEditing And CanRender Then
            Dim pt As Point = e.GetPosition(Me)
            Dim ptX As Double = pt.X
            Dim ptY As Double = pt.Y
            Dim cX As Double = mCenter.X
            Dim cY As Double = mCenter.Y
            Dim shaftRatio As Double
            ' The arrow is laid out pointing right along a horizontal axis of length dist and then
            ' rotated toward the pointer, so only distance and angle matter.
            Dim dist As Double = Math.Sqrt((ptX - cX) * (ptX - cX) + (ptY - cY) * (ptY - cY))
            Dim startX As Double = cX
            Dim startY As Double = cY
            Dim endX As Double = ptX
            Dim endY As Double = ptY
            shaftRatio = 0.8
            mAlpha = Math.Atan2((ptY - cY), (ptX - cX))

            ' Atan2 returns radians from -π to π, and RotateTransform takes degrees. For a pointer
            ' straight below the centre, Atan2(50, 0) = π/2, which becomes 90 degrees.
            mAlpha = (mAlpha / (Math.PI)) * 180
            endY = startY
            endX = startX + dist
            ' Example with centre (100,100), dist 50 and thickness 6: the points are (100,94),
            ' (140,94), (140,82), (150,100), (140,118), (140,106) and (100,106). The shaft is 80%
            ' of the length, and the head spans y 82 to 118.
            mShape.Points(0) = New Point(startX, startY - mThickness)
            mShape.Points(1) = New Point(startX + (dist * shaftRatio), startY - mThickness)
            mShape.Points(2) = New Point(mShape.Points(1).X, mShape.Points(1).Y - (mThickness * 2))
            mShape.Points(3) = New Point(endX, endY)
            ' The offset is taken from point 1, which sits one thickness above the axis, so +4
            ' thicknesses lands three below it and mirrors point 2.
            mShape.Points(4) = New Point(mShape.Points(1).X, mShape.Points(1).Y + (mThickness * 4))
            mShape.Points(5) = New Point(mShape.Points(4).X, startY + mThickness)
            mShape.Points(6) = New Point(mShape.Points(0).X, startY + mThickness)

            ' Rotating about the press point keeps the tail fixed. RenderToLayer renders the
            ' canvas with this transform applied, which bakes the rotation into the layer pixels.
            Dim trans As New RotateTransform(mAlpha, cX, cY)

            mShape.RenderTransform = trans
        End If
    End Sub

    Public Overrides Sub NotifyMouseUp(ByVal e As System.Windows.Input.MouseEventArgs)
        If mEditing And CanRender Then
            mEditing = False
            MyBase.Cursor = CType(FindResource("CursorPaint"), TextBlock).Cursor
            RenderToLayer(mShape)
        End If
    End Sub

    Public Overrides Sub NotifyMouseEnter(ByVal e As System.Windows.Input.MouseEventArgs)
        If e.LeftButton = MouseButtonState.Released And e.RightButton = MouseButtonState.Released Then
            NotifyMouseUp(e)
            Return
        End If
    End Sub

    Public Sub New()
        MyBase.Cursor = CType(FindResource("CursorPaint"), TextBlock).Cursor
    End Sub
End Class
