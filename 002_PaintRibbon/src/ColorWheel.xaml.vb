' Shows an HSL colour wheel as a bitmap and lets the user pick from it. Loaded records the centre
' and paints the wheel pixel by pixel into mLayer. A press starts editing, and each move passed in
' through NotifyMouseMove samples the pixel under the pointer in GrabColor until NotifyMouseUp
' ends editing. GrabColor stores the sample in HslColor, moves the mTarget marker and raises
' ColorChanged. Setting HslColor from outside moves the marker through OnHslColorChanged without
' raising ColorChanged.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports System.Windows.Media
Partial Public Class ColorWheel
    Inherits UserControl

    Private Shared mDefaultHslColor As HslColor = New HslColor

    Public Shared ReadOnly HslColorProperty As DependencyProperty = DependencyProperty.Register("HslColor", GetType(HslColor), GetType(ColorWheel), New PropertyMetadata(mDefaultHslColor, New PropertyChangedCallback(AddressOf HslColorPropertyChanged)))

    Public Property HslColor() As HslColor
        Get
            Return GetValue(HslColorProperty)
        End Get
        Set(ByVal value As HslColor)
            SetValue(HslColorProperty, value)
        End Set
    End Property

    Protected Overridable Sub OnHslColorChanged(ByVal e As DependencyPropertyChangedEventArgs)
        Dim hsl As HslColor = DirectCast(e.NewValue, HslColor)

        ' Hue in degrees becomes an angle from the positive x axis, and saturation becomes a
        ' fraction of half the width; since screen y grows downward, hue runs clockwise. Example:
        ' H 90 and S 1 on a 100 wide wheel give radius 50, which puts the marker 50 below the
        ' centre.
        Dim radians As Double = hsl.H / 180 * Math.PI
        Dim radius As Double = (hsl.S * Width / 2)

        Dim cosHue As Double = Math.Cos(radians)
        Dim sinHue As Double = Math.Sin(radians)

        Dim x As Double = (Me.ActualWidth / 2) + radius * cosHue
        Dim y As Double = (Me.ActualHeight / 2) + radius * sinHue

        mTarget.SetValue(Canvas.LeftProperty, x - 1.5)
        mTarget.SetValue(Canvas.TopProperty, y - 1.5)
    End Sub

    Private Shared Sub HslColorPropertyChanged(ByVal target As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim wheel As ColorWheel = DirectCast(target, ColorWheel)
        wheel.OnHslColorChanged(e)
    End Sub

    Public Event ColorChanged As EventHandler

    Private Const TARGET_WIDTH As Double = 5

    Private mLayer As Layer

    Private mCenter As Point

    ''' <summary>
    ''' True only between a press on the wheel and the next NotifyMouseUp; moves outside that span
    ''' are ignored.
    ''' </summary>
    Private mEditing As Boolean

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Input.MouseButtonEventArgs)
        HandleMouseDown(e)
    End Sub

    ''' <summary>
    ''' OnMouseMove and OnMouseUp are not overridden, so drags are followed only through this method
    ''' and NotifyMouseUp.
    ''' </summary>
    Public Sub NotifyMouseMove(ByVal e As System.Windows.Input.MouseEventArgs)
        HandleMouseMove(e)
    End Sub

    Public Sub NotifyMouseUp(ByVal e As System.Windows.Input.MouseEventArgs)
        HandleMouseUp(e)
    End Sub

    Private Sub HandleMouseDown(ByVal e As MouseEventArgs)
        mEditing = True

        GrabColor(e.GetPosition(Me))
    End Sub

    Private Sub HandleMouseMove(ByVal e As MouseEventArgs)

        If mEditing = True Then
            GrabColor(e.GetPosition(Me))
        End If

    End Sub

    Private Sub HandleMouseUp(ByVal e As MouseEventArgs)
        If mEditing = True Then
            mEditing = False
        End If
    End Sub

    Private Sub DrawColorWheelBitmap()
        Dim wheelWidth As Integer = ActualWidth
        Dim wheelHeight As Integer = ActualHeight

        Dim centerX As Integer = wheelWidth / 2
        Dim centerY As Integer = wheelHeight / 2

        Dim rx As Double = wheelWidth / 2

        Dim x As Double = 0
        Dim y As Double = 0

        mLayer = New Layer(wheelWidth, wheelHeight)

        Dim hsl As HslColor = New HslColor
        Dim hue As Double = 0
        ' A 0.1 degree step gives 3600 angles, each drawn at 100 saturations, for 360,000 pixel
        ' writes.
        Dim hueStep As Double = 0.1
        Dim radians As Double = 0

        While (hue < 360)
            hsl.H = hue
            radians = hue / 180 * Math.PI

            For saturation As Double = 0 To 99 Step 1
                rx = (saturation / 100) * wheelWidth / 2

                x = (centerX + (rx * Math.Cos(radians)))
                y = (centerY + (rx * Math.Sin(radians)))

                hsl.S = saturation / 100
                ' Lightness falls from 1 at the centre to 0.505 at saturation 99, so the middle is
                ' white and the rim shows each hue near half lightness.
                hsl.L = 1 - (saturation / 100 * 0.5)
                ' Data is a flat row-major array: column x of row y is at y * Width + x, the same
                ' indexing GrabColor reads back.
                mLayer.Data(CInt(y) * mLayer.Width + CInt(x)) = PaintUtilities.ConvertFromRGBToPixel(PaintRibbon.HslColor.ToColor(hsl))
            Next
            hue += hueStep
        End While
        mLayer.Invalidate(0, 0, wheelWidth, wheelHeight)
        imgWheel.Source = mLayer.Image
    End Sub

    Public Sub GrabColor(ByVal point As Point)
        ' Atan2 gives the angle from the centre in radians between -π and π, matching the angles
        ' used when drawing.
        Dim radians As Double = Math.Atan2(point.Y - mCenter.Y, point.X - mCenter.X)

        Dim radius As Double = Math.Sqrt((point.X - mCenter.X) ^ 2 + (point.Y - mCenter.Y) ^ 2)
        ' A point beyond the rim is pulled along its own angle to one pixel inside the rim before
        ' sampling. Example: width 100, centre 50,50, a press at 120,50 gives radius 70, which is
        ' clamped to 49, so the sample is taken at 99,50.
        If radius > (Me.Width / 2) Then
            radius = (Me.Width / 2) - 1

            Dim x As Double = mCenter.X + (radius * (Math.Cos(radians)))
            Dim y As Double = mCenter.Y + (radius * (Math.Sin(radians)))
            point.X = x
            point.Y = y
        End If

        Dim pixelColor As Integer = mLayer.Data(CInt(point.Y) * mLayer.Width + CInt(point.X))

        Dim pixelRgb As Color = UIModel.ConvertLongToRGB(pixelColor)

        ' Setting HslColor runs OnHslColorChanged, which places the marker from the HSL values;
        ' the next two lines then put it back on the sampled point.
        Me.HslColor = PaintRibbon.HslColor.FromColor(pixelRgb)

        mTarget.SetValue(Canvas.LeftProperty, point.X - 1.5)
        mTarget.SetValue(Canvas.TopProperty, point.Y - 1.5)

        ' Raised on every grab, even when the sampled colour is unchanged.
        RaiseEvent ColorChanged(Me, EventArgs.Empty)
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub ColorWheel_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' mCenter and mLayer are set only here, so GrabColor needs Loaded to have run first. Each
        ' Loaded redraws the wheel into a new layer.
        mCenter = New Point(Me.Width / 2, Me.Height / 2)
        DrawColorWheelBitmap()
    End Sub
End Class
