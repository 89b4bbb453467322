' On each click, opens a modal TextEditorWindow. When the dialog is accepted, it draws the
' dialog's text with its family, size, bold and italic settings in UIModel.ForeColor at the click
' point into a DrawingVisual. It then rasterises that visual at the editor's Width and Height at
' 96 DPI, and adds the resulting Image to Children before passing it to RenderToLayer.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Globalization
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Public Class TextEditor2
    Inherits EditorBase

#Region "Member variables"
    Private mOrigin As Point
#End Region

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim dialog As New TextEditorWindow()

        mOrigin = e.GetPosition(Me)

        ' ShowDialog returns a nullable Boolean; a cancelled dialog leaves the canvas unchanged.
        If dialog.ShowDialog() = True Then
            Dim drawVisual As DrawingVisual = New DrawingVisual()

            Using context As DrawingContext = drawVisual.RenderOpen()
                Dim font As FontFamily = dialog.TextFontFamily

                Dim style As FontStyle
                If dialog.IsItalic Then
                    style = FontStyles.Italic
                Else
                    style = FontStyles.Normal
                End If

                Dim weight As FontWeight
                If dialog.IsBold Then
                    weight = FontWeights.Bold
                Else
                    weight = FontWeights.Normal
                End If

                Dim stretch As FontStretch = FontStretches.Normal

                Dim culture As New CultureInfo("en-US")
                Dim fontface As New Typeface(font, style, weight, stretch)
                Dim ft As FormattedText = New FormattedText(dialog.Text, culture, FlowDirection.LeftToRight, fontface, dialog.TextFontSize, New SolidColorBrush(UIModel.ForeColor))
                ' The text is drawn in editor coordinates and the bitmap covers the whole editor,
                ' so the text lands at the clicked point.
                context.DrawText(ft, mOrigin)
            End Using

            ' Width and Height, not the actual sizes, set the bitmap size, so both need explicit
            ' values.
            Dim bitmap As RenderTargetBitmap = New RenderTargetBitmap(Me.Width, Me.Height, 96, 96, PixelFormats.[Default])
            bitmap.Render(drawVisual)

            Dim img As System.Windows.Controls.Image = New Image()
            img.Source = bitmap

            Me.Children.Add(img)
            Me.RenderToLayer(img)
        End If
    End Sub
End Class
