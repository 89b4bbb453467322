' Holds one swatch colour in the Color dependency property and changes the outline of colorRect as
' the mouse presses, moves, releases and leaves. OnColorChanged picks the outline brushes. A
' colour whose lightness is exactly 1 gets a white idle outline and a black hover outline. Until
' such a colour is set, the hover outline is white and there is no idle brush, and once set the
' brushes stay that way for later colours.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Partial Public Class ColorPaletteItem
    Inherits UserControl

    ''' <summary>
    ''' The default is black and the callback fires only on a change, so an item that stays black
    ''' never runs OnColorChanged.
    ''' </summary>
    Public Shared ReadOnly ColorProperty As DependencyProperty = DependencyProperty.Register("Color", GetType(Color), GetType(ColorPaletteItem), New PropertyMetadata(Colors.Black, New PropertyChangedCallback(AddressOf ColorPropertyChanged)))

    Public Property Color() As Color
        Get
            Return GetValue(ColorProperty)
        End Get
        Set(ByVal value As Color)
            SetValue(ColorProperty, value)
        End Set
    End Property

    Protected Overridable Sub OnColorChanged(ByVal e As DependencyPropertyChangedEventArgs)
        Dim hsl As HslColor = HslColor.FromColor(e.NewValue)

        ' Exact comparison, so only a lightness of exactly 1 takes this branch.
        If hsl.L = 1 Then
            mIdleBorderBrush = New SolidColorBrush(Colors.White)
            mHoverBorderBrush = New SolidColorBrush(Colors.Black)
        End If
    End Sub

    Private Shared Sub ColorPropertyChanged(ByVal target As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim item As ColorPaletteItem = DirectCast(target, ColorPaletteItem)
        item.OnColorChanged(e)
    End Sub

    Private mHoverBorderBrush As SolidColorBrush = New SolidColorBrush(Colors.White)

    Private mIdleBorderBrush As SolidColorBrush

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' While mIdleBorderBrush is Nothing, pressing or leaving removes the outline instead of
        ' drawing one.
        colorRect.Stroke = mIdleBorderBrush
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Input.MouseButtonEventArgs)
        colorRect.Stroke = mHoverBorderBrush
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Input.MouseEventArgs)
        ' Each move over the item reapplies the hover brush, so after a press the hover outline
        ' returns as soon as the pointer moves.
        colorRect.Stroke = mHoverBorderBrush
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As System.Windows.Input.MouseEventArgs)
        colorRect.Stroke = mIdleBorderBrush
    End Sub
End Class
