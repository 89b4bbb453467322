' Draws a box-shaped WPF shape by press, drag and release. A press creates the subclass's shape,
' places it at the floored press point at 1 by 1 and adds it to Children. Each move stores the
' pointer in mLastPoint, and HandleMouseMoveWithPosition refits Left, Top, Width and Height from
' the origin. Release passes the shape to RenderToLayer and restores the subclass cursor. Holding
' Shift makes the width follow the vertical distance, and a Shift change in mid-drag refits at
' once; mEditing gates moves and release, and CanRender gates all three.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes

Public MustInherit Class SimpleShapeEditorBase
    Inherits EditorBase

#Region "Member variables"
    ''' <summary>
    ''' True while either Shift key is held, making the width copy the vertical drag distance.
    ''' </summary>
    Protected mDrawDefaultShape As Boolean
    Protected mEditing As Boolean
    Protected mOrigin As Point
    Protected mLastPoint As Point
    Protected mShape As Shape
#End Region

    Protected MustOverride Function OnCreateShape() As Shape
    Protected MustOverride Function OnCreateCursor() As System.Windows.Input.Cursor

    ''' <summary>
    ''' Left and Top come from floored points, and sizes come from differences of floored points, so
    ''' converting them into the Int32Rect drops no fraction in a normal drag.
    ''' </summary>
    Protected Overrides Function OnGetBounds(ByVal shape As System.Windows.Media.Visual) As System.Windows.Int32Rect
        Dim sh As System.Windows.Shapes.Shape = shape
        Dim x As Double = sh.GetValue(Controls.Canvas.LeftProperty)

        Dim y As Double = sh.GetValue(Controls.Canvas.TopProperty)

        Dim rect As Rect = New Rect(x, y, sh.Width, sh.Height)

        Dim result As New Int32Rect(rect.X, rect.Y, rect.Width, rect.Height)

        Return result
    End Function

#Region "Input notifications"
    Public Overrides Sub NotifyKeyDown(ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = Key.LeftShift Or e.Key = Key.RightShift Then
            mDrawDefaultShape = True
            ' Refitting from mLastPoint lets the shape switch to or from equal sides without
            ' waiting for a mouse move.
            If mEditing Then
                HandleMouseMoveWithPosition()
            End If
        End If
    End Sub

    Public Overrides Sub NotifyKeyUp(ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = Key.LeftShift Or e.Key = Key.RightShift Then
            mDrawDefaultShape = False
            If mEditing Then
                HandleMouseMoveWithPosition()
            End If
        End If
    End Sub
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
        HandleMouseEnter(e)
    End Sub
#End Region

#Region "Implementation"
    Private mDeltaX As Double
    Private mDeltaY As Double
    Private mWidth As Double
    Private mHeight As Double
    Private Sub HandleMouseDown(ByVal e As System.Windows.Input.MouseEventArgs)
        ' A press while CanRender is False starts no drag.
        If CanRender = False Then Exit Sub

        mEditing = True
        Me.Cursor = CType(Me.FindResource("CursorPaintMouseDown"), TextBlock).Cursor

        mOrigin = e.GetPosition(Me)
        ' Shift before the first move redraws at the press point, not at the last drag's end.
        mLastPoint = mOrigin

        mShape = OnCreateShape()

        Me.OnDecorateVisual(mShape, True)

        mShape.SetValue(Canvas.LeftProperty, Math.Floor(mOrigin.X))
        mShape.SetValue(Canvas.TopProperty, Math.Floor(mOrigin.Y))
        mShape.Width = 1
        mShape.Height = 1

        Me.Children.Add(mShape)
    End Sub
    Private Sub HandleMouseMove(ByVal e As System.Windows.Input.MouseEventArgs)
        If mEditing And CanRender Then
            mLastPoint = e.GetPosition(Me)
            HandleMouseMoveWithPosition()
        End If
    End Sub
    Private Sub HandleMouseUp(ByVal e As System.Windows.Input.MouseEventArgs)
        If mEditing And CanRender Then
            mEditing = False
            Me.Cursor = OnCreateCursor()

            ' Register the shape into layer
            RenderToLayer(mShape)
        End If
    End Sub
    ''' <summary>
    ''' Entering with both buttons up finishes a drag whose button was released outside the editor;
    ''' HandleMouseUp does nothing when no drag is active.
    ''' </summary>
    Private Sub HandleMouseEnter(ByVal e As System.Windows.Input.MouseEventArgs)
        If e.LeftButton = Input.MouseButtonState.Released And e.RightButton = Input.MouseButtonState.Released Then
            HandleMouseUp(e)
        End If
    End Sub
    ''' <summary>
    ''' Example: origin (10.6, 20.2) and last point (40.9, 5.0) floor to deltas 30 and -15, giving
    ''' Left 10, Width 30, Top 20 - 15 = 5 and Height 15. With Shift the width becomes |-15| = 15,
    ''' while the shape still extends right because the side follows the sign of mDeltaX. An axis
    ''' whose delta is exactly zero keeps its previous position and size.
    ''' </summary>
    Protected Sub HandleMouseMoveWithPosition()
        mDeltaX = (Math.Floor(mLastPoint.X) - Math.Floor(mOrigin.X))
        mDeltaY = (Math.Floor(mLastPoint.Y) - Math.Floor(mOrigin.Y))

        mWidth = IIf(mDrawDefaultShape, mDeltaY, mDeltaX)
        mHeight = mDeltaY

        If mDeltaX > 0.0 Then
            mShape.SetValue(Canvas.LeftProperty, Math.Floor(mOrigin.X))
            mShape.Width = Math.Abs(mWidth)
        ElseIf mDeltaX < 0.0 Then
            mShape.SetValue(Canvas.LeftProperty, Math.Floor(mOrigin.X) - Math.Abs(mWidth))
            mShape.Width = Math.Abs(mWidth)
        End If

        If mDeltaY > 0.0 Then
            mShape.SetValue(Canvas.TopProperty, Math.Floor(mOrigin.Y))
            mShape.Height = Math.Abs(mHeight)
        ElseIf mDeltaY < 0.0 Then
            mShape.SetValue(Canvas.TopProperty, Math.Floor(mOrigin.Y) - Math.Abs(mHeight))
            mShape.Height = Math.Abs(mHeight)
        End If
    End Sub
#End Region

    Public Sub New()
        MyBase.New()
        ' OnCreateCursor is called from this base constructor before any subclass constructor body
        ' runs, so overrides must not depend on subclass state.
        Me.Cursor = OnCreateCursor()
    End Sub
End Class
