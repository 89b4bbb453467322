Imports System.Windows

''' <summary>
''' Shows the current document's file facts and size. Size is read back after OK; OK with the size
''' unchanged closes as Cancel, so the image is not resampled for nothing.
''' </summary>
Public Class PropertiesWindow

    Public Property Size As Size

    Public Sub New()
        InitializeComponent()
        DataContext = UIModel.CurrentDocument
        Size = New Size(UIModel.CurrentDocument.Width, UIModel.CurrentDocument.Height)
        txtWidth.Text = CStr(UIModel.CurrentDocument.Width)
        txtHeight.Text = CStr(UIModel.CurrentDocument.Height)
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnOK.Click
        Dim width, height As Integer
        If Not Integer.TryParse(txtWidth.Text, width) OrElse Not Integer.TryParse(txtHeight.Text, height) OrElse width <= 0 OrElse height <= 0 Then
            MessageBox.Show("Width and height must be whole numbers greater than 0.", Title, MessageBoxButton.OK, MessageBoxImage.Warning)
            Return
        End If
        Dim changed As Boolean = (width <> Size.Width OrElse height <> Size.Height)
        Size = New Size(width, height)
        DialogResult = changed
    End Sub

End Class
