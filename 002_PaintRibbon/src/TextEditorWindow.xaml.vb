Imports System.Windows
Imports System.Windows.Media

''' <summary>
''' Asks for the text to draw and its font, starting from the font settings of the Text tab.
''' </summary>
Public Class TextEditorWindow

    Public Sub New()
        InitializeComponent()
        ' Families are listed in order of their Source name. The one whose Source matches the Text
        ' tab's font is preselected, and with no match the first family of the sorted list is
        ' chosen.
        cboFont.ItemsSource = Fonts.SystemFontFamilies.OrderBy(Function(family) family.Source).ToList()
        cboFont.SelectedItem = Fonts.SystemFontFamilies.FirstOrDefault(Function(family) family.Source = UIModel.Font.Source)
        If cboFont.SelectedItem Is Nothing Then cboFont.SelectedIndex = 0
        cboSize.ItemsSource = UIModel.FontSizes
        cboSize.SelectedItem = UIModel.FontSize
        ' When the Text tab's size is not among UIModel.FontSizes, 12 is selected instead.
        If cboSize.SelectedItem Is Nothing Then cboSize.SelectedItem = 12.0
        chkBold.IsChecked = UIModel.IsBold
        chkItalic.IsChecked = UIModel.IsItalic
    End Sub

    Public ReadOnly Property Text() As String
        Get
            Return txtText.Text
        End Get
    End Property

    Public ReadOnly Property TextFontFamily() As FontFamily
        Get
            Return CType(cboFont.SelectedItem, FontFamily)
        End Get
    End Property

    Public ReadOnly Property TextFontSize() As Double
        Get
            Return CDbl(cboSize.SelectedItem)
        End Get
    End Property

    Public ReadOnly Property IsBold() As Boolean
        Get
            ' IsChecked is a nullable Boolean, so only a checked box reads as True; unchecked and
            ' indeterminate both give False.
            Return chkBold.IsChecked = True
        End Get
    End Property

    Public ReadOnly Property IsItalic() As Boolean
        Get
            Return chkItalic.IsChecked = True
        End Get
    End Property

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnOK.Click
        ' Empty text keeps the dialog open with a warning. Any other text, even spaces only,
        ' closes it as accepted so the caller can read Text and the font properties.
        If txtText.Text.Length = 0 Then
            MessageBox.Show("Type the text to add.", Title, MessageBoxButton.OK, MessageBoxImage.Warning)
            Return
        End If
        DialogResult = True
    End Sub

End Class
