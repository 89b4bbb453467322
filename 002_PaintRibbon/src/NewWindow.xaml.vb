Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Asks for the size of a new image. Size is in pixels; the boxes show it in the chosen unit.
''' </summary>
Public Class NewWindow

    ''' <summary>
    ''' The unit the boxes are showing, so a change of unit can read them before converting.
    ''' </summary>
    Private mUnit As RadioButton

    Public Property Size As Size = New Size(800, 600)

    Private Sub NewWindow_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        ' Bound here, after the caller has had the chance to preset Size.
        mUnit = rbPixels
        DataContext = Me
        AddHandler rbPixels.Checked, AddressOf Unit_Checked
        AddHandler rbInches.Checked, AddressOf Unit_Checked
        AddHandler rbCentimetres.Checked, AddressOf Unit_Checked
    End Sub

    Private Sub Unit_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim width, height As Integer
        If ReadPixels(width, height) Then Size = New Size(width, height)
        mUnit = CType(sender, RadioButton)
        txtWidth.Text = FromPixels(CInt(Size.Width)).ToString()
        txtHeight.Text = FromPixels(CInt(Size.Height)).ToString()
    End Sub

    Private Function FromPixels(ByVal pixel As Integer) As Double
        If mUnit Is rbInches Then Return Math.Round(PaintUtilities.ConvertFromPixelToInch(pixel), 2)
        If mUnit Is rbCentimetres Then Return Math.Round(PaintUtilities.ConvertFromPixelToCentimetres(pixel), 2)
        Return pixel
    End Function

    Private Function ToPixels(ByVal value As Double) As Integer
        If mUnit Is rbInches Then Return PaintUtilities.ConvertFromInchToPixel(value)
        If mUnit Is rbCentimetres Then Return PaintUtilities.ConvertFromCentimetresToPixel(value)
        Return CInt(value)
    End Function

    ''' <summary>
    ''' False unless both boxes hold numbers that come to at least one pixel.
    ''' </summary>
    Private Function ReadPixels(ByRef width As Integer, ByRef height As Integer) As Boolean
        Dim widthValue, heightValue As Double
        If Not Double.TryParse(txtWidth.Text, widthValue) OrElse Not Double.TryParse(txtHeight.Text, heightValue) Then Return False
        If widthValue <= 0 OrElse heightValue <= 0 OrElse widthValue > Integer.MaxValue OrElse heightValue > Integer.MaxValue Then Return False
        width = ToPixels(widthValue)
        height = ToPixels(heightValue)
        Return width > 0 AndAlso height > 0
    End Function

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnOK.Click
        Dim width, height As Integer
        If Not ReadPixels(width, height) Then
            MessageBox.Show("Width and height must be greater than 0.", Title, MessageBoxButton.OK, MessageBoxImage.Warning)
            Return
        End If
        Size = New Size(width, height)
        DialogResult = True
    End Sub

End Class
