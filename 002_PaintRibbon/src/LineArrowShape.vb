Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Shapes

''' <summary>
''' A line from (X1, Y1) to (X2, Y2) with an open arrowhead, two strokes, at each end that Ends
''' names. Only the stroke draws it; a zero-length line has no direction and shows no head.
''' </summary>
Public Class LineArrowShape
    Inherits Shape

    ''' <summary>
    ''' Changing any coordinate re-measures and redraws the shape, and DefiningGeometry is rebuilt
    ''' each time it is read.
    ''' </summary>
    Public Shared ReadOnly X1Property As DependencyProperty = RegisterCoordinate("X1")
    Public Shared ReadOnly Y1Property As DependencyProperty = RegisterCoordinate("Y1")
    Public Shared ReadOnly X2Property As DependencyProperty = RegisterCoordinate("X2")
    Public Shared ReadOnly Y2Property As DependencyProperty = RegisterCoordinate("Y2")

    ''' <summary>
    ''' Ends is a plain property with no metadata, so setting it does not by itself invalidate the
    ''' drawn shape.
    ''' </summary>
    Public Property Ends As ArrowEnds = ArrowEnds.End

    Private Shared Function RegisterCoordinate(ByVal name As String) As DependencyProperty
        ' The default value must be the Double 0.0, because Register rejects a default whose type
        ' differs from the property type.
        Return DependencyProperty.Register(name, GetType(Double), GetType(LineArrowShape), New FrameworkPropertyMetadata(0.0, FrameworkPropertyMetadataOptions.AffectsMeasure Or FrameworkPropertyMetadataOptions.AffectsRender))
    End Function

    Public Property X1 As Double
        Get
            Return CDbl(GetValue(X1Property))
        End Get
        Set(ByVal value As Double)
            SetValue(X1Property, value)
        End Set
    End Property

    Public Property Y1 As Double
        Get
            Return CDbl(GetValue(Y1Property))
        End Get
        Set(ByVal value As Double)
            SetValue(Y1Property, value)
        End Set
    End Property

    Public Property X2 As Double
        Get
            Return CDbl(GetValue(X2Property))
        End Get
        Set(ByVal value As Double)
            SetValue(X2Property, value)
        End Set
    End Property

    Public Property Y2 As Double
        Get
            Return CDbl(GetValue(Y2Property))
        End Get
        Set(ByVal value As Double)
            SetValue(Y2Property, value)
        End Set
    End Property

    Protected Overrides ReadOnly Property DefiningGeometry As Geometry
        Get
            Dim geometry As New StreamGeometry()
            Dim start As New Point(X1, Y1)
            Dim [end] As New Point(X2, Y2)
            Using context As StreamGeometryContext = geometry.Open()
                ' The figure is neither filled nor closed, so only the Stroke shows; a Fill brush
                ' has no effect.
                context.BeginFigure(start, False, False)
                context.LineTo([end], True, True)
                ' Each head is drawn pointing at its own end. The End head sits at (X2,Y2), and
                ' the Start head sits at (X1,Y1) by passing the ends swapped.
                If (Ends And ArrowEnds.End) = ArrowEnds.End Then AddHead(context, start, [end])
                If (Ends And ArrowEnds.Start) = ArrowEnds.Start Then AddHead(context, [end], start)
            End Using
            geometry.Freeze()
            Return geometry
        End Get
    End Property

    ''' <summary>
    ''' Two strokes back from the tip at 30 degrees either side of the line, four stroke widths
    ''' long (at least 10).
    ''' </summary>
    Private Sub AddHead(ByVal context As StreamGeometryContext, ByVal from As Point, ByVal tip As Point)
        Dim back As Vector = from - tip
        If back.Length = 0 Then Return
        back.Normalize()
        ' The head length is 10 for any stroke thickness up to 2.5 and grows beyond that, for
        ' example 20 at thickness 5.
        back *= Math.Max(10, StrokeThickness * 4)
        Dim turn As Matrix = Matrix.Identity
        ' Rotating by 30 and then by -60 gives barbs at +30 and -30 degrees. For a line from (0,0)
        ' to (100,0) at thickness 1, back is (-10,0), and the head runs from about (91.34,-5)
        ' through (100,0) to (91.34,5).
        turn.Rotate(30)
        ' Each head is its own open figure, from one barb end through the tip to the other.
        context.BeginFigure(tip + turn.Transform(back), False, False)
        context.LineTo(tip, True, True)
        turn.Rotate(-60)
        context.LineTo(tip + turn.Transform(back), True, True)
    End Sub
End Class
