Imports System.Windows

''' <summary>
''' Asks for a new image or canvas size in pixels, starting from the current document's size.
''' </summary>
Public Class ResizeWindow

    ''' <summary>
    ''' Both start at the current document's width and height and change only when OK passes
    ''' validation, so a cancelled dialog leaves the document's size.
    ''' </summary>
    Public Property ResizedWidth As Integer
    Public Property ResizedHeight As Integer

    Public Sub New(ByVal title As String)
        InitializeComponent()
        Me.Title = title
        ResizedWidth = UIModel.CurrentDocument.Width
        ResizedHeight = UIModel.CurrentDocument.Height
        txtWidth.Text = CStr(ResizedWidth)
        txtHeight.Text = CStr(ResizedHeight)
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnOK.Click
        Dim width, height As Integer
        ' Decimals, letters and numbers beyond Integer range fail TryParse, and zero or negatives
        ' fail the check after it; for example "0" shows the warning and keeps the dialog open.
        If Not Integer.TryParse(txtWidth.Text, width) OrElse Not Integer.TryParse(txtHeight.Text, height) OrElse width <= 0 OrElse height <= 0 Then
            MessageBox.Show("Width and height must be whole numbers greater than 0.", Title, MessageBoxButton.OK, MessageBoxImage.Warning)
            Return
        End If
        ResizedWidth = width
        ResizedHeight = height
        DialogResult = True
    End Sub

End Class
