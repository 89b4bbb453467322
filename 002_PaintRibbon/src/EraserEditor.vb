' Erases by writing a transparent value into square blocks of the layer's pixel array along the
' mouse path. A press pushes an undo snapshot of the whole layer and plots the first point. Each
' move joins the previous point to the new one with PlotLine, which calls PlotPoint once per step.
' Releasing the button, or re-entering with both buttons up, ends the stroke.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Math

Public Class EraserEditor
    Inherits EditorBase

    Private mOrigin As Point
    Private mEditing As Boolean
    Private mLastPoint As Point

    ''' <summary>
    ''' Erasing overwrites pixels with this value rather than blending toward it.
    ''' </summary>
    Private mEraserColor As Integer = PaintUtilities.TransparentColorValue

    Public Overrides Sub NotifyMouseDown(ByVal e As System.Windows.Input.MouseEventArgs)
        mEditing = True
        Cursor = CType(FindResource("CursorEraserMouseDown"), TextBlock).Cursor

        Dim selectedLayer As Layer = UIModel.CurrentDocument.SelectedLayer
        Dim bounds As Int32Rect = New Int32Rect(0, 0, Me.Layer.Width, Me.Layer.Height)

        ' One full-layer snapshot per press covers the whole stroke.
        UndoService.PushUndo(selectedLayer, bounds)

        mOrigin = e.GetPosition(Me)
        PlotPoint(mOrigin)
        mLastPoint = mOrigin
    End Sub

    Public Overrides Sub NotifyMouseMove(ByVal e As System.Windows.Input.MouseEventArgs)
        If mEditing Then
            Dim position As Point = e.GetPosition(Me)

            PlotLine(mLastPoint, position)
            mLastPoint = position
        End If
    End Sub

    Public Overrides Sub NotifyMouseUp(ByVal e As System.Windows.Input.MouseEventArgs)
        If mEditing Then
            mEditing = False
            Cursor = CType(FindResource("CursorEraser"), TextBlock).Cursor
        End If
    End Sub

    Public Overrides Sub NotifyMouseEnter(ByVal e As System.Windows.Input.MouseEventArgs)
        ' Ends a stroke whose button was released outside the canvas, so re-entering does not keep
        ' erasing.
        If e.LeftButton = Input.MouseButtonState.Released And e.RightButton = Input.MouseButtonState.Released Then
            NotifyMouseUp(e)
        End If
    End Sub

    ''' <summary>
    ''' Walks the longer axis one pixel at a time and derives the other coordinate from the slope
    ''' and intercept, with Math.Round taking halves to even. For example, (0,0) to (4,2) plots
    ''' (1,0), (2,1), (3,2) and (4,2) after p1. When both deltas are zero, only p1 is plotted.
    ''' </summary>
    Public Sub PlotLine(ByVal p1 As Point, ByVal p2 As Point)
        Dim x1 As Integer = p1.X
        Dim y1 As Integer = p1.Y
        Dim x2 As Integer = p2.X
        Dim y2 As Integer = p2.Y
        Dim deltaX As Integer = x2 - x1
        Dim deltaY As Integer = y2 - y1

        PlotPoint(p1)

        If Abs(deltaX) > Abs(deltaY) Then
            Dim yratio As Single = CSng(deltaY) / CSng(deltaX)
            Dim yintercept As Single = y1 - yratio * x1

            deltaX = If(deltaX < 0, -1, 1)

            Do While x1 <> x2
                x1 += deltaX
                PlotPoint(New Point(x1, Round(yratio * x1 + yintercept)))
            Loop
        Else
            If deltaY <> 0 Then
                Dim xratio As Single = CSng(deltaX) / CSng(deltaY)
                Dim xintercept As Single = x1 - xratio * y1

                deltaY = If(deltaY < 0, -1, 1)

                Do While y1 <> y2
                    y1 = y1 + deltaY
                    PlotPoint(New Point(Round(xratio * y1 + xintercept), y1))
                Loop
            End If
        End If
    End Sub

    Public Sub PlotPoint(ByVal point As Point)
        ' A point exactly on the far edge, such as X equal to Width, still passes here and is
        ' clipped below.
        If (point.X < 0) Or (point.Y < 0) Or
           (point.X > Layer.Width) Or (point.Y > Layer.Height) Then
            Return
        End If

        Dim thickness As Double = UIModel.StrokeThickness
        Dim x1 As Integer
        Dim y1 As Integer
        Dim x2 As Integer
        Dim y2 As Integer

        x2 = Round(Floor(point.X))
        y2 = Round(Floor(point.Y))

        ' The block reaches thickness pixels to each side: thickness 2 at (5.7, 3.2) clears x 3..7
        ' and y 1..5, a 5 by 5 square.
        x1 = x2 - thickness
        y1 = y2 - thickness

        x1 = If(x1 < 0, 0, x1)
        y1 = If(y1 < 0, 0, y1)

        x2 = x2 + thickness
        y2 = y2 + thickness

        x2 = If(x2 > Layer.Width - 1, Layer.Width - 1, x2)
        y2 = If(y2 > Layer.Height - 1, Layer.Height - 1, y2)

        For x = x1 To x2
            For y = y1 To y2
                Layer.Data(y * Layer.Width + x) = mEraserColor
            Next
        Next

        Layer.Invalidate(x1, y1, x2, y2)
    End Sub

#Region " Constructors "

    Public Sub New()
        Cursor = CType(FindResource("CursorEraser"), TextBlock).Cursor
    End Sub

#End Region

End Class
