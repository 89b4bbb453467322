' The status bar control exposes mouse position, selection size, canvas size, status message and
' zoom factor as dependency properties, so the hosting window can bind or set them. Its zoom-out
' and zoom-in glyphs move a slider by one unit and stop at the slider's range. The converters
' below turn points, sizes, documents and selections into "X,Y" or "W x Hpx" text and zoom doubles
' into percent text. They also map a zoom percentage to and from a slider position over a fixed
' ladder of nine zoom levels.
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows

''' <summary>
''' Interaction logic for PaintStatusBar.xaml
''' </summary>
Partial Public Class PaintStatusBar
    Inherits UserControl

    ''' <summary>
    ''' InitializeComponent loads the XAML and sets up the zoomSlider, ZoomOutStatus and
    ''' ZoomInStatus fields, so the MouseDown handlers below depend on it having run.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The property system holds the value and the CLR wrapper only forwards to GetValue/SetValue.
    ''' Bindings and styles set the dependency property directly and never pass through the wrapper,
    ''' so logic added to the setter would not run for them.
    ''' </summary>
    Public Shared ReadOnly MousePositionProperty As DependencyProperty = _
        DependencyProperty.Register("MousePosition", _
        GetType(String), _
        GetType(PaintStatusBar), _
        New PropertyMetadata(String.Empty))

    ''' <summary>
    ''' DefaultValue is only metadata for designers and serializers. The runtime default is the one
    ''' given in PropertyMetadata at registration.
    ''' </summary>
    <System.ComponentModel.DefaultValue("0,0")> _
    Public Property MousePosition() As String
        Get
            Return GetValue(MousePositionProperty)
        End Get
        Set(ByVal value As String)
            SetValue(MousePositionProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' "0 x 0px" is the same text that the size converters below return for a missing selection or
    ''' document.
    ''' </summary>
    Public Shared ReadOnly SelectionSizeProperty As DependencyProperty = _
    DependencyProperty.Register("SelectionSize", _
        GetType(String), _
        GetType(PaintStatusBar), _
        New PropertyMetadata("0 x 0px"))

    <System.ComponentModel.DefaultValue("0 x 0px")> _
    Public Property SelectionSize() As String
        Get
            Return GetValue(SelectionSizeProperty)
        End Get
        Set(ByVal value As String)
            SetValue(SelectionSizeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CanvasSizeProperty As DependencyProperty = _
    DependencyProperty.Register("CanvasSize", _
        GetType(String), _
        GetType(PaintStatusBar), _
        New PropertyMetadata("0 x 0px"))

    <System.ComponentModel.DefaultValue("0 x 0px")> _
    Public Property CanvasSize() As String
        Get
            Return GetValue(CanvasSizeProperty)
        End Get
        Set(ByVal value As String)
            SetValue(CanvasSizeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly StatusMessageProperty As DependencyProperty = _
    DependencyProperty.Register("StatusMessage", _
        GetType(String), _
        GetType(PaintStatusBar), _
        New PropertyMetadata(String.Empty))

    Public Property StatusMessage() As String
        Get
            Return GetValue(StatusMessageProperty)
        End Get
        Set(ByVal value As String)
            SetValue(StatusMessageProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The zoom is a percentage, so the default 100.0 shows as "100%" through
    ''' ZoomPercentageConverter and maps to slider position 4 through ZoomPercentageValueConverter.
    ''' </summary>
    Public Shared ReadOnly ZoomFactorProperty As DependencyProperty = _
        DependencyProperty.Register("ZoomFactor", _
        GetType(Double), _
        GetType(PaintStatusBar), _
        New PropertyMetadata(100.0))

    <System.ComponentModel.DefaultValue(100.0)> _
    Public Property ZoomFactor() As Double
        Get
            Return GetValue(ZoomFactorProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(ZoomFactorProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' A click at or below Minimum pins the slider to Minimum. Otherwise the slider drops by
    ''' exactly one unit, for example from 4 to 3.
    ''' </summary>
    Private Sub ZoomOutStatus_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles ZoomOutStatus.MouseDown
        If zoomSlider.Value <= zoomSlider.Minimum Then
            zoomSlider.Value = zoomSlider.Minimum
        Else
            zoomSlider.Value -= 1
        End If
    End Sub

    ''' <summary>
    ''' This mirrors zoom-out: at or above Maximum the slider is pinned to Maximum, otherwise it
    ''' rises by one unit.
    ''' </summary>
    Private Sub ZoomInStatus_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles ZoomInStatus.MouseDown
        If zoomSlider.Value >= zoomSlider.Maximum Then
            zoomSlider.Value = zoomSlider.Maximum
        Else
            zoomSlider.Value += 1

        End If
    End Sub


End Class

''' <summary>
''' The converter is one-way, because ConvertBack returns Nothing. String.Format uses the current
''' culture with no format string, so Point(12, 34) becomes "12,34" and fractional coordinates keep
''' their decimals.
''' </summary>
<ValueConversion(GetType(Point), GetType(String))> _
Public Class MousePositionConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim p As Point = CType(value, Point)

        Return String.Format("{0},{1}", p.X, p.Y)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class


<ValueConversion(GetType(Size), GetType(String))> _
Public Class SizeConverter
    Implements IValueConverter

    ''' <summary>
    ''' For example, Size(800, 600) becomes "800 x 600px".
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim s As Size = CType(value, Size)

        Return String.Format("{0} x {1}px", s.Width, s.Height)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class

<ValueConversion(GetType(Double), GetType(String))> _
Public Class ZoomPercentageConverter
    Implements IValueConverter

    ''' <summary>
    ''' The percentage is printed with default formatting, so 100.0 gives "100%" and 12.5 gives
    ''' "12.5%".
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim zoom As Double = CDbl(value)
        Return String.Format("{0}%", zoom)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class

<ValueConversion(GetType(Double), GetType(Integer))> _
Public Class ZoomPercentageValueConverter
    Implements IValueConverter

    ''' List of exponentially increasing zoom values.
    Private mZoomValues As New List(Of Double)()

    ''' <summary>
    ''' The nine levels are added in ascending order and each doubles the last, so index i holds
    ''' 12.5 × 2^i. The order matters because a slider position is the list index plus one.
    ''' </summary>
    Public Sub New()
        mZoomValues.Add(12.5)
        mZoomValues.Add(25)
        mZoomValues.Add(50)
        mZoomValues.Add(100)
        mZoomValues.Add(200)
        mZoomValues.Add(400)
        mZoomValues.Add(800)
        mZoomValues.Add(1600)
        mZoomValues.Add(3200)
    End Sub

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim zoom As Double = CDbl(value)
        ' IndexOf compares Doubles exactly. 100 is found at index 3 and returns position 4, while
        ' a zoom not in the list, such as 150, gives -1 and so returns 0.
        Dim index As Integer = mZoomValues.IndexOf(zoom)
        Return index + 1
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' value arrives as Object, so the subtraction is late-bound and the Integer assignment
        ' rounds it. A slider value of 4.6 becomes 3.6 and then index 4, which is 400.
        Dim index As Integer = value - 1
        ' Clamping to 0..Count-1 keeps the lookup in range. Position 0 or below gives 12.5, and
        ' position 12 gives 3200.
        index = If(index < 0, 0, index)
        index = If(index > mZoomValues.Count() - 1, mZoomValues.Count() - 1, index)
        Return mZoomValues(index)
    End Function
End Class

<ValueConversion(GetType(Double), GetType(Double))> _
Public Class ZoomToScaleConverter
    Implements IValueConverter

    ''' <summary>
    ''' Convert multiplies by 100 and ConvertBack divides by 100, so 1.5 and 150 round-trip into
    ''' each other.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim z As Double = CDbl(value)
        Return (z * 100)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Dim z As Double = CDbl(value)
        Return (z / 100)
    End Function
End Class

<ValueConversion(GetType(Document), GetType(String))> _
Public Class DocumentSizeToCanvasSizeConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim doc As Document = CType(value, Document)
        ' A null document gives the same "0 x 0px" text as the CanvasSize default. Otherwise the
        ' document's Width and Height fill the "W x Hpx" pattern.
        If doc Is Nothing Then
            Return "0 x 0px"
        Else
            Return String.Format("{0} x {1}px", doc.Width, doc.Height)
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class

Public Class SelectorToSizeConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim sel As SelectionBase = CType(value, SelectionBase)
        ' With no active selection the text falls back to "0 x 0px". Otherwise the selection's
        ' Width and Height are formatted as "W x Hpx".
        If sel Is Nothing Then
            Return "0 x 0px"
        Else
            Return String.Format("{0} x {1}px", sel.Width, sel.Height)
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
