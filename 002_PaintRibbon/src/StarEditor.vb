' Draws a star polygon by press, drag and release. The press point becomes the centre, and a
' Polygon with 2 x mSides points, all at the centre, is added to Children. Each move recomputes
' every vertex from the pointer's distance and direction, and release passes the polygon to
' RenderToLayer and restores the paint cursor. mEditing gates moves and release, and CanRender
' gates all three.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Shapes
Imports System.Windows.Ink

Partial Public Class StarEditor
    Inherits EditorBase

#Region "Member variables"
    Private mEditing As Boolean
    'UI properties
    Private mSides As Integer = 5


    Private mShape As Polygon
    Private mCenter As Point
    ''' <summary>
    ''' Holds the pointer distance as an Integer, so assigning the square root rounds it to a whole
    ''' pixel.
    ''' </summary>
    Private mRadius As Integer
    Private mAlpha As Double
#End Region

#Region "Input notifications"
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
    Private Sub HandleMouseDown(ByVal e As System.Windows.Input.MouseEventArgs)
        If CanRender = False Then Exit Sub

        mEditing = True
        Me.Cursor = CType(Me.FindResource("CursorPaintMouseDown"), TextBlock).Cursor

        mCenter = e.GetPosition(Me)

        mShape = New Polygon()
        OnDecorateVisual(mShape, True)

        For i As Integer = 0 To (mSides * 2) - 1
            ' Seeding exactly 2 x mSides points lets HandleMouseMove replace them by index; both
            ' loops must use the same count.
            mShape.Points.Add(mCenter)
        Next

        Me.Children.Add(mShape)
    End Sub
    ''' <summary>
    ''' The first point lies toward the pointer at mRadius; the 2 x mSides points alternate between
    ''' the outer radius and an inner one of 0.4 of it, Pi / mSides apart.
    ''' </summary>
    Private Sub HandleMouseMove(ByVal e As System.Windows.Input.MouseEventArgs)
        If mEditing And CanRender Then
            Dim pt As Point = e.GetPosition(Me)
            mRadius = Math.Sqrt((pt.X - mCenter.X) ^ 2 + (pt.Y - mCenter.Y) ^ 2)
            mAlpha = Math.Atan2(pt.Y - mCenter.Y, pt.X - mCenter.X)
            For i As Integer = 0 To (mSides * 2) - 1
                Dim radius As Double = If(i Mod 2 = 0, mRadius, mRadius * 0.4)
                ' Example with mSides 5, centre (0, 0) and pointer (100, 0): alpha is 0, i = 0
                ' gives (100, 0), and i = 1 gives radius 40 at 36 degrees, about (32.4, 23.5).
                ' Screen Y grows downward, so the points run clockwise.
                Dim angle As Double = mAlpha + i * Math.PI / mSides
                mShape.Points(i) = New Point(mCenter.X + radius * Math.Cos(angle), mCenter.Y + radius * Math.Sin(angle))
            Next
        End If
    End Sub
    Private Sub HandleMouseUp(ByVal e As System.Windows.Input.MouseEventArgs)
        If mEditing And CanRender Then
            mEditing = False
            Me.Cursor = CType(Me.FindResource("CursorPaint"), TextBlock).Cursor

            ' Register the shape into layer
            RenderToLayer(mShape)
        End If
    End Sub
    ''' <summary>
    ''' Entering with both buttons up ends a drag whose button was released outside the editor.
    ''' </summary>
    Private Sub HandleMouseEnter(ByVal e As System.Windows.Input.MouseEventArgs)
        If e.LeftButton = Input.MouseButtonState.Released And e.RightButton = Input.MouseButtonState.Released Then
            HandleMouseUp(e)
        End If
    End Sub
#End Region

    Public Sub New()
        MyBase.New()
        Me.Cursor = CType(Me.FindResource("CursorPaint"), TextBlock).Cursor
    End Sub
End Class
