' Builds a palette of colour swatches and reports which one the user presses. PopulateItems
' creates 96 ColorPaletteItem controls in six groups of sixteen. It wires each swatch's MouseDown
' to item_MouseDown, which copies the swatch colour into the SelectedColor dependency property and
' then raises ColorChanged. The Loaded handler fixes the control's size and calls PopulateItems
' only while root is empty. ColorChanged carries no colour in its arguments, so listeners read
' SelectedColor.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Partial Public Class ColorPalette
    Inherits UserControl

    Private Const RECT_SIZE As Double = 12
    ''' <summary>
    ''' Each group is two fixed swatches plus ITEMS_PER_ROW hue swatches, so 16 swatches; at
    ''' RECT_SIZE 12 that is 192 wide, the width set in Loaded, and six groups of 12 give the 72
    ''' height.
    ''' </summary>
    Private Const ITEMS_PER_ROW As Double = 14

    ''' <summary>
    ''' Registered without a default value, so SelectedColor holds the default Color value until a
    ''' swatch is pressed or a caller sets it; the callback forwards changes to the instance method.
    ''' </summary>
    Public Shared ReadOnly SelectedColorProperty As DependencyProperty = DependencyProperty.Register("SelectedColor", GetType(Color), GetType(ColorPalette), New PropertyMetadata(New PropertyChangedCallback(AddressOf SelectedColorPropertyChanged)))

    Public Property SelectedColor() As Color
        Get
            Return GetValue(SelectedColorProperty)
        End Get
        Set(ByVal value As Color)
            SetValue(SelectedColorProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Hook for subclasses; the base does nothing, and it runs only when the stored value really
    ''' changes.
    ''' </summary>
    Protected Overridable Sub OnSelectedColorChanged(ByVal e As DependencyPropertyChangedEventArgs)

    End Sub

    Private Shared Sub SelectedColorPropertyChanged(ByVal target As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        ' The cast holds because ColorPalette is the owner type given when the property was
        ' registered.
        Dim palette As ColorPalette = DirectCast(target, ColorPalette)
        palette.OnSelectedColorChanged(e)
    End Sub

    ''' <summary>
    ''' Raised after every swatch press, even when the pressed colour equals SelectedColor and no
    ''' property change happens.
    ''' </summary>
    Public Event ColorChanged As EventHandler

    ''' <summary>
    ''' Public so it can be attached to each swatch; sender is the swatch whose handler runs.
    ''' SelectedColor is set before the event is raised, so handlers already see the new colour.
    ''' </summary>
    Public Sub item_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim paletteItem As ColorPaletteItem = DirectCast(sender, ColorPaletteItem)
        SelectedColor = paletteItem.Color
        RaiseEvent ColorChanged(Me, EventArgs.Empty)
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' Presses that reach the palette, including those bubbling up from swatches after
        ' item_MouseDown has run, are marked handled, so ordinary MouseDown handlers on elements
        ' above the palette do not run for them.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Swatches are appended to root in call order, so the order below is the visual order. Adding
    ''' or removing one changes the 16-per-group count that the 192 by 72 size relies on. A second
    ''' call would add a second full set, which the Loaded check prevents.
    ''' </summary>
    Public Sub PopulateItems()
        Dim item As ColorPaletteItem
        'BLACK
        item = New ColorPaletteItem
        item.Width = RECT_SIZE
        item.Height = RECT_SIZE
        ' In HSL, saturation 0 makes hue irrelevant, so the fixed swatches differ only by
        ' lightness: 0, 0.25, 0.5 and 1 run from black through greys to white.
        item.Color = HslColor.ToColor(New HslColor(0, 0, 0))
        AddHandler item.MouseDown, AddressOf item_MouseDown
        Me.root.Children.Add(item)

        item = New ColorPaletteItem
        item.Width = RECT_SIZE
        item.Height = RECT_SIZE
        item.Color = HslColor.ToColor(New HslColor(0, 0, 0.25))
        AddHandler item.MouseDown, AddressOf item_MouseDown
        Me.root.Children.Add(item)

        ' The counter runs 0 to 13 inclusive, so fourteen hues 25.71 degrees apart cover 0 to
        ' 334.3 and never repeat red at 360.
        For i As Double = 0 To ITEMS_PER_ROW - 1
            item = New ColorPaletteItem
            item.Width = RECT_SIZE
            item.Height = RECT_SIZE
            AddHandler item.MouseDown, AddressOf item_MouseDown

            Dim hue As Double = i * (360 / ITEMS_PER_ROW)
            ' Full saturation at lightness 0.5 is the strongest form of each hue. The later groups
            ' reuse the same 14 hues with lightness 0.25 (darker) or saturation 0.5 (duller).
            Dim hsl As New HslColor(hue, 1, 0.5)

            item.Color = HslColor.ToColor(hsl)
            Me.root.Children.Add(item)
        Next

        'WHITE
        item = New ColorPaletteItem
        item.Width = RECT_SIZE
        item.Height = RECT_SIZE
        item.Color = HslColor.ToColor(New HslColor(0, 0, 1))
        AddHandler item.MouseDown, AddressOf item_MouseDown
        Me.root.Children.Add(item)

        item = New ColorPaletteItem
        item.Width = RECT_SIZE
        item.Height = RECT_SIZE
        item.Color = HslColor.ToColor(New HslColor(0, 0, 0.5))
        AddHandler item.MouseDown, AddressOf item_MouseDown
        Me.root.Children.Add(item)

        For i As Double = 0 To ITEMS_PER_ROW - 1
            item = New ColorPaletteItem
            item.Width = RECT_SIZE
            item.Height = RECT_SIZE
            AddHandler item.MouseDown, AddressOf item_MouseDown

            Dim hue As Double = i * (360 / ITEMS_PER_ROW)
            Dim hsl As New HslColor(hue, 1, 0.25)

            item.Color = HslColor.ToColor(hsl)
            Me.root.Children.Add(item)
        Next

        item = New ColorPaletteItem
        item.Width = RECT_SIZE
        item.Height = RECT_SIZE
        item.Color = HslColor.ToColor(New HslColor(0, 0, 0.62))
        AddHandler item.MouseDown, AddressOf item_MouseDown
        Me.root.Children.Add(item)

        item = New ColorPaletteItem
        item.Width = RECT_SIZE
        item.Height = RECT_SIZE
        item.Color = HslColor.ToColor(New HslColor(0, 0, 0.18))
        AddHandler item.MouseDown, AddressOf item_MouseDown
        Me.root.Children.Add(item)

        For i As Double = 0 To ITEMS_PER_ROW - 1
            item = New ColorPaletteItem
            item.Width = RECT_SIZE
            item.Height = RECT_SIZE
            AddHandler item.MouseDown, AddressOf item_MouseDown

            Dim hue As Double = i * (360 / ITEMS_PER_ROW)
            Dim hsl As New HslColor(hue, 0.5, 0.5)

            item.Color = HslColor.ToColor(hsl)
            Me.root.Children.Add(item)
        Next

        item = New ColorPaletteItem
        item.Width = RECT_SIZE
        item.Height = RECT_SIZE
        item.Color = HslColor.ToColor(New HslColor(0, 0, 0.75))
        AddHandler item.MouseDown, AddressOf item_MouseDown
        Me.root.Children.Add(item)

        item = New ColorPaletteItem
        item.Width = RECT_SIZE
        item.Height = RECT_SIZE
        item.Color = HslColor.ToColor(New HslColor(0, 0, 0.37))
        AddHandler item.MouseDown, AddressOf item_MouseDown
        Me.root.Children.Add(item)

        For i As Double = 0 To ITEMS_PER_ROW - 1
            item = New ColorPaletteItem
            item.Width = RECT_SIZE
            item.Height = RECT_SIZE
            AddHandler item.MouseDown, AddressOf item_MouseDown

            Dim hue As Double = i * (360 / ITEMS_PER_ROW)
            Dim hsl As New HslColor(hue, 0.5, 0.25)

            item.Color = HslColor.ToColor(hsl)
            Me.root.Children.Add(item)
        Next

        'BLACK ALPHA
        item = New ColorPaletteItem
        item.Width = RECT_SIZE
        item.Height = RECT_SIZE
        ' Color is a structure, so alphaColor is a local copy whose A can be changed before it is
        ' stored in the swatch.
        Dim alphaColor As Color = HslColor.ToColor(New HslColor(0, 0, 0))
        ' An alpha of 128 out of 255 makes this swatch about half transparent. The last two groups
        ' repeat the colours of the first two groups with only this alpha changed.
        alphaColor.A = 128
        item.Color = alphaColor
        AddHandler item.MouseDown, AddressOf item_MouseDown
        Me.root.Children.Add(item)

        '(ALPHA)
        item = New ColorPaletteItem
        item.Width = RECT_SIZE
        item.Height = RECT_SIZE
        alphaColor = HslColor.ToColor(New HslColor(0, 0, 0.25))
        alphaColor.A = 128
        item.Color = alphaColor
        AddHandler item.MouseDown, AddressOf item_MouseDown
        Me.root.Children.Add(item)

        For i As Double = 0 To ITEMS_PER_ROW - 1
            item = New ColorPaletteItem
            item.Width = RECT_SIZE
            item.Height = RECT_SIZE
            AddHandler item.MouseDown, AddressOf item_MouseDown

            Dim hue As Double = i * (360 / ITEMS_PER_ROW)
            Dim hsl As New HslColor(hue, 1, 0.5)

            alphaColor = HslColor.ToColor(hsl)
            alphaColor.A = 128
            item.Color = alphaColor

            Me.root.Children.Add(item)
        Next

        'WHITE ALPHA
        item = New ColorPaletteItem
        item.Width = RECT_SIZE
        item.Height = RECT_SIZE
        alphaColor = HslColor.ToColor(New HslColor(0, 0, 1))
        alphaColor.A = 128
        item.Color = alphaColor
        AddHandler item.MouseDown, AddressOf item_MouseDown
        Me.root.Children.Add(item)

        '(ALPHA)
        item = New ColorPaletteItem
        item.Width = RECT_SIZE
        item.Height = RECT_SIZE
        alphaColor = HslColor.ToColor(New HslColor(0, 0, 0.5))
        alphaColor.A = 128
        item.Color = alphaColor
        AddHandler item.MouseDown, AddressOf item_MouseDown
        Me.root.Children.Add(item)

        For i As Double = 0 To ITEMS_PER_ROW - 1
            item = New ColorPaletteItem
            item.Width = RECT_SIZE
            item.Height = RECT_SIZE
            AddHandler item.MouseDown, AddressOf item_MouseDown

            Dim hue As Double = i * (360 / ITEMS_PER_ROW)
            Dim hsl As New HslColor(hue, 1, 0.25)

            Dim tempColor As Color = HslColor.ToColor(hsl)
            tempColor.A = 128
            item.Color = tempColor
            Me.root.Children.Add(item)
        Next
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub ColorPalette_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Assigned on every Loaded, replacing any size the caller set.
        Me.Width = 192
        Me.Height = 72
        ' Loaded is raised again each time the palette is shown anew; the swatches are made once.
        If Me.root.Children.Count = 0 Then PopulateItems()
    End Sub
End Class
