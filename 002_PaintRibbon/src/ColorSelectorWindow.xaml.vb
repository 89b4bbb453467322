' Runs a tool window that edits the foreground and background color pair held by UIModel. The
' CurrentColor dependency property is the hub: the palette, the color wheel, the fore/back radio
' buttons and UIModel's own change notifications all set it. Its change callback writes the color
' into whichever UIModel slot is selected and redraws the wheel, slider gradients and saturation
' brush. Mouse input goes to the color wheel while a press started here is active; otherwise it is
' forwarded to the main window, as are all key presses. Closing only hides the window, so one
' instance keeps its state.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Ink
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Effects
Imports System.Windows.Markup

Public Class ColorSelectorWindow

    ''' <summary>
    ''' True from a mouse press in this window until release, or until the mouse re-enters with the
    ''' left button up; it picks whether moves and releases go to colorWheel or to the main window.
    ''' </summary>
    Private mEditing As Boolean
    Private mIsRgbHidden As Boolean = False
    ''' <summary>
    ''' Stays False until Loaded, so colorsSelector_Checked ignores Checked events raised while the
    ''' XAML is being built.
    ''' </summary>
    Private mInitialized As Boolean = False
    ''' <summary>
    ''' Shared because the static PropertyMetadata below reads it as the default: opaque black.
    ''' </summary>
    Private Shared mDefaultColor As System.Windows.Media.Color = System.Windows.Media.Color.FromArgb(255, 0, 0, 0)

    ''' <summary>
    ''' WPF calls the callback only when the stored value actually changes, so setting the same
    ''' color again does not redraw or write back to UIModel.
    ''' </summary>
    Public Shared ReadOnly CurrentColorProperty As DependencyProperty = DependencyProperty.Register _
    ("CurrentColor", GetType(System.Windows.Media.Color),
    GetType(ColorSelectorWindow), New PropertyMetadata(mDefaultColor, AddressOf CurrentColorPropertyChanged))


    Public Property CurrentColor As System.Windows.Media.Color
        Get
            Dim c = Me.GetValue(CurrentColorProperty)
            If c Is Nothing Then
                Return Nothing
            Else
                Return DirectCast(c, System.Windows.Media.Color)
            End If
        End Get
        Set
            Me.SetValue(CurrentColorProperty, Value)
        End Set
    End Property

    ''' <summary>
    ''' Writing back to UIModel can make UIModel_PropertyChanged set CurrentColor again to the same
    ''' value, and because the value is unchanged the callback does not run a second time.
    ''' </summary>
    Protected Overridable Sub OnCurrentColorChanged(e As DependencyPropertyChangedEventArgs)
        If chkForeColor.IsChecked Then
            UIModel.ForeColor = DirectCast(e.NewValue, System.Windows.Media.Color)
        Else
            UIModel.BackColor = DirectCast(e.NewValue, System.Windows.Media.Color)
        End If

        Dim c As System.Windows.Media.Color = DirectCast(e.NewValue, System.Windows.Media.Color)
        Dim hsl As HslColor = HslColor.FromColor(c)
        colorWheel.HslColor = hsl

        ' Each channel track sweeps its own channel from 0 to 255 and holds the other two, e.g.
        ' color (10,20,30) gives a red track from (0,20,30) to (255,20,30).
        redSliderStart.Color = Color.FromArgb(255, 0, c.G, c.B)
        redSliderEnd.Color = Color.FromArgb(255, 255, c.G, c.B)

        greenSliderStart.Color = Color.FromArgb(255, c.R, 0, c.B)
        greenSliderEnd.Color = Color.FromArgb(255, c.R, 255, c.B)

        blueSliderStart.Color = Color.FromArgb(255, c.R, c.G, 0)
        blueSliderEnd.Color = Color.FromArgb(255, c.R, c.G, 255)

        ' The alpha track gets the current color forced opaque.
        alphaSliderValue.Color = Color.FromArgb(255, c.R, c.G, c.B)

        Dim stopHsl As HslColor
        Dim stopSaturation As Double

        ' The 11 stops in saturationBrush get the saturation 0, 0.1 … 1.0 (stop i gets i * 10
        ' / 100) at the current hue and L. Adding stops to the XAML would push it past 1.0.
        For i = 0 To saturationBrush.GradientStops.Count - 1
            stopSaturation = (i * 10) / 100
            ' Hue and luminance are kept and only saturation varies, so the brush shows the whole
            ' saturation range at the current hue.
            stopHsl = New HslColor(hsl.H, stopSaturation, hsl.L)
            saturationBrush.GradientStops(i).Color = HslColor.ToColor(stopHsl)
        Next
    End Sub

    ''' <summary>
    ''' Dependency property metadata needs a Shared callback; it forwards to the instance's
    ''' overridable handler.
    ''' </summary>
    Private Shared Sub CurrentColorPropertyChanged(ByVal target As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim selectorWindow As ColorSelectorWindow = DirectCast(target, ColorSelectorWindow)
        selectorWindow.OnCurrentColorChanged(e)
    End Sub

    Public Sub btnMoreOrLess_Click(sender As Object, e As RoutedEventArgs)
        ShowHideRgbPanel()
    End Sub

    Private Sub btnSwap_Click(sender As Object, e As RoutedEventArgs) Handles btnSwap.Click
        ' Swap through a temporary so neither color is lost.
        Dim c = UIModel.ForeColor
        UIModel.ForeColor = UIModel.BackColor
        UIModel.BackColor = c
    End Sub

    Private Sub btnDefault_Click(sender As Object, e As RoutedEventArgs)
        UIModel.ForeColor = Colors.Black
        UIModel.BackColor = Colors.White
    End Sub

    Private Sub colorPalette_ColorChanged(sender As Object, e As EventArgs) Handles colorPalette.ColorChanged
        Me.CurrentColor = colorPalette.SelectedColor
    End Sub

    Private Sub colorWheel_ColorChanged(sender As Object, e As EventArgs) Handles colorWheel.ColorChanged
        Me.CurrentColor = HslColor.ToColor(colorWheel.HslColor)
    End Sub

    ''' <summary>
    ''' Both radio buttons share this handler and OriginalSource tells them apart; the other button
    ''' is cleared by hand, and a Z-index of 99 brings the active swatch in front of the other.
    ''' </summary>
    Private Sub colorsSelector_Checked(sender As Object, e As RoutedEventArgs)
        If Not mInitialized Then
            Return
        End If

        Dim activator As RadioButton = TryCast(e.OriginalSource, RadioButton)

        If activator Is chkForeColor Then
            chkBackColor.IsChecked = False
            Me.CurrentColor = UIModel.ForeColor
            Canvas.SetZIndex(brdForeColor, 99)
            Canvas.SetZIndex(brdBackColor, 0)
        Else
            chkForeColor.IsChecked = False
            Me.CurrentColor = UIModel.BackColor
            Canvas.SetZIndex(brdForeColor, 0)
            Canvas.SetZIndex(brdBackColor, 99)
        End If
    End Sub

    Private Sub txtHue_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs)

        ' Empty text counts as 0; e.g. "400" is rewritten to 360 and "-5" to 0.
        Dim val = CInt(If(txtHue.Text = String.Empty, 0, txtHue.Text))
        txtHue.Text = If(val > 360, 360, txtHue.Text)
        txtHue.Text = If(val <= 0, 0, txtHue.Text)
    End Sub

    ''' <summary>
    ''' Shared by the saturation and luminance boxes and clamps either one to 0–100.
    ''' </summary>
    Private Sub txtSaturationOrLuminance_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs)
        Dim activator As TextBox = DirectCast(e.OriginalSource, TextBox)
        Dim val = CInt(If(activator.Text = String.Empty, 0, activator.Text))
        activator.Text = If(val > 100, 100, activator.Text)
        activator.Text = If(val <= 0, 0, activator.Text)

    End Sub

    ''' <summary>
    ''' Shared by the red, green and blue boxes and clamps each one to 0–255.
    ''' </summary>
    Private Sub txtRGB_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs)
        Dim activator As TextBox = DirectCast(e.OriginalSource, TextBox)
        Dim val = CInt(If(activator.Text = String.Empty, 0, activator.Text))
        activator.Text = If(val > 255, 255, activator.Text)
        activator.Text = If(val <= 0, 0, activator.Text)
    End Sub

    ''' <summary>
    ''' The button caption names what the next click will do.
    ''' </summary>
    Public Sub ShowHideRgbPanel()
        ' pnRGB is re-added as the last child, the place the XAML gives it.
        If mIsRgbHidden Then
            btnMoreOrLess.Content = "< Less"
            root.Children.Add(pnRGB)
        Else
            btnMoreOrLess.Content = "More >"
            root.Children.Remove(pnRGB)
        End If
        mIsRgbHidden = Not mIsRgbHidden
    End Sub

    ''' <summary>
    ''' Cancelling and collapsing keeps this instance, its colors and its UIModel subscription alive
    ''' for the next time it is shown.
    ''' </summary>
    Protected Overrides Sub OnClosing(e As CancelEventArgs)
        MyBase.Visibility = Visibility.Collapsed
        e.Cancel = True
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        AddHandler UIModel.Instance.PropertyChanged, AddressOf UIModel_PropertyChanged
    End Sub

    ''' <summary>
    ''' Selecting the matching radio button first makes the change callback write the color back
    ''' into the same slot it came from.
    ''' </summary>
    Public Sub UIModel_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        If e.PropertyName = "ForeColor" Then
            chkForeColor.IsChecked = True
            Me.CurrentColor = UIModel.ForeColor
        ElseIf e.PropertyName = "BackColor" Then
            chkBackColor.IsChecked = True
            Me.CurrentColor = UIModel.BackColor
        End If
    End Sub

    Public Sub ColorSelectorWindow_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles MyBase.Loaded
        ' mIsRgbHidden starts False, so this first call removes pnRGB and the panel starts
        ' hidden.
        ShowHideRgbPanel()
        ' Set before checking chkForeColor so that the Checked handler runs and loads ForeColor
        ' into CurrentColor.
        mInitialized = True
        chkForeColor.IsChecked = True
    End Sub

    Private Sub colorSelectorWindow_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseDown
        mEditing = True
    End Sub

    Private Sub colorSelectorWindow_MouseMove(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Me.MouseMove
        If mEditing Then
            colorWheel.NotifyMouseMove(e)
        Else
            DirectCast(Application.Current.MainWindow, MainWindow).NotifyMouseMove(e)
        End If
    End Sub

    Private Sub colorSelectorWindow_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseUp
        If mEditing Then
            mEditing = False
            colorWheel.NotifyMouseUp(e)
        Else
            DirectCast(Application.Current.MainWindow, MainWindow).NotifyMouseUp(e)
        End If
    End Sub

    Private Sub colorSelectorWindow_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        DirectCast(Application.Current.MainWindow, MainWindow).NotifyKeyDown(e)
    End Sub

    Private Sub colorSelectorWindow_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Me.MouseEnter
        ' A drag that ended outside the window left mEditing set; entering with the button
        ' released clears it.
        If e.LeftButton = Input.MouseButtonState.Released Then
            mEditing = False
        End If
    End Sub
End Class
