' Handles the ribbon, backstage and quick-access commands of the main paint window. Most tool
' buttons just put a fresh editor into UIModel.CurrentEditor. Image commands pass
' UIModel.CurrentDocument to UIModel.Transformer and assign the returned Document back, replacing
' the old one. Clipboard commands turn UIModel.CurrentSelector into an Int32Rect and move pixels
' of the selected layer through ClipboardService. On load the window creates the layer and colour
' tool windows and ties their visibility TwoWay to UIModel flags, then opens the command-line file
' or builds a blank document. Save, export, print and share handlers all read
' UIModel.CurrentDocument, so they rely on MainWindow_Loaded having set one.
Imports System.Drawing.Printing
Imports System.IO
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Microsoft.Win32
Imports System.Windows.Xps.Packaging
Imports System.Text
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports System.Collections.Generic
Imports System.Security.Cryptography
Imports System.Linq
Imports System.Windows.Data
Imports System.Windows.Media.Effects
Imports System.Windows.Input
Imports Fluent
Imports System.Drawing

Partial Public Class MainWindow
    Inherits Global.Fluent.RibbonWindow

    Private ExeAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
    ''' <summary>
    ''' Field initializers run in declaration order, so ExeAssembly is already set when this line
    ''' reads it.
    ''' </summary>
    Private MyNamespace As String = ExeAssembly.GetName().Name.ToString()
    Private webpath As String = "http://download.vendor.example/files/registertiny.png"
    Private mSeconds As Integer = 0
    Private IsWaiting As Boolean = False
    Private UpdatesFile As String = ""
    Private LicKey() As Byte = {&H5A, &H1C, &H93, &HE7, &H2F, &H64, &HB8, &HD1}
    Private IV() As Byte = {&H7E, &H21, &HC4, &H58, &H9B, &HD, &HF3, &H36}

    ''' <summary>
    ''' InitializeComponent has to run first so the named XAML elements used by the handlers below
    ''' exist before any event can reach them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' The subscription lasts for the life of the window, so every later replacement of the
        ' model's document is reported here.
        AddHandler UIModel.Instance.CurrentDocumentChanged, AddressOf UIModel_CurrentDocumentChanged
    End Sub

    ''' <summary>
    ''' Returns True only when the user confirms the dialog and Document.Save does not throw.
    ''' Cancelling the dialog or a failed save both return False, and the failure also shows the
    ''' exception message. Unlike the export handlers further down, this uses the Windows Forms
    ''' dialog and records the file in the recent list.
    ''' </summary>
    Private Function SaveDocumentAs() As Boolean
        Dim sfd As New System.Windows.Forms.SaveFileDialog
        ' The dialog opens with the current document's name, so re-saving starts from the existing
        ' path.
        sfd.FileName = UIModel.CurrentDocument.FileName
        sfd.Filter = PaintUtilities.SupportedFileExtensionFilter
        If sfd.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            Try
                Document.Save(UIModel.CurrentDocument, sfd.FileName)
                ' The recent entry is added only after the save has returned without throwing, so
                ' a failed save never appears in the list.
                UIModel.RecentDocuments.Add(New DocumentInfo(sfd.FileName))
                Return True
            Catch ex As Exception
                Dim sb As StringBuilder
                sb = New StringBuilder
                sb.Append(String.Format("Cannot save file {0}", sfd.FileName))
                sb.AppendLine()
                sb.Append(String.Format("Error message : {0}", ex.Message))
                MessageBox.Show(sb.ToString, "Error", MessageBoxButton.OK, MessageBoxImage.Error)
                Return False
            End Try
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Wraps the document image in a new Image element and prints that visual. A cancelled dialog
    ''' returns False or Nothing, and both skip printing.
    ''' </summary>
    Private Sub Print()
        Dim dlg As New System.Windows.Controls.PrintDialog
        Dim img As System.Windows.Controls.Image
        If dlg.ShowDialog Then
            img = New System.Windows.Controls.Image
            img.Source = UIModel.CurrentDocument.Image
            dlg.PrintVisual(img, "Print")
        End If
    End Sub

    ''' <summary>
    ''' Renders the image into a temporary XPS package and shows it modally in PrintPreviewWindow,
    ''' which is owned by this window.
    ''' </summary>
    Private Sub PrintPreview()
        Dim img As New System.Windows.Controls.Image
        img.Source = UIModel.CurrentDocument.Image
        ' GetTempFileName creates an empty file, so it is deleted straight away and XpsDocument
        ' can create a new package at that path.
        Dim tempFile As String = System.IO.Path.GetTempFileName()
        File.Delete(tempFile)
        Using xpsDoc As New XpsDocument(tempFile, FileAccess.ReadWrite)
            Dim previewWindow As PrintPreviewWindow
            Dim writer As System.Windows.Xps.XpsDocumentWriter = XpsDocument.CreateXpsDocumentWriter(xpsDoc)
            writer.Write(img)
            previewWindow = New PrintPreviewWindow
            previewWindow.Owner = Me
            previewWindow.Document = xpsDoc.GetFixedDocumentSequence()
            ' ShowDialog blocks, so the package stays open while the preview reads its fixed
            ' document sequence.
            previewWindow.ShowDialog()
        End Using
        ' The second delete runs after the Using block has disposed the package, because the file
        ' is held open until then.
        File.Delete(tempFile)
    End Sub

    ''' <summary>
    ''' Builds the two tool windows before choosing the startup document. The layer window sits at
    ''' half the screen height, with its right edge 10 pixels from the screen's right side. The
    ''' colour window sits at the same height, 10 pixels from the left.
    ''' </summary>
    Public Sub MainWindow_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        mLayerWindow = New LayerWindow
        mLayerWindow.Owner = Me
        mLayerWindow.Top = SystemParameters.FullPrimaryScreenHeight / 2
        mLayerWindow.Left = SystemParameters.FullPrimaryScreenWidth - mLayerWindow.Width - 10
        ' The window is shown before the binding is set, and only when the model flag asks for it.
        If UIModel.ShowLayerWindow Then
            mLayerWindow.Show()
        End If
        Dim args As String()
        Dim colorBinding As System.Windows.Data.Binding
        ' The TwoWay binding through BooleanToVisibilityConverter maps True to Visible and False
        ' to Collapsed, and writes back False when the window is hidden. Screenshot_Click relies
        ' on that write-back.
        Dim layerBinding As New System.Windows.Data.Binding("ShowLayerWindow")
        layerBinding.Source = UIModel.Instance
        layerBinding.Mode = BindingMode.TwoWay
        layerBinding.Converter = New BooleanToVisibilityConverter
        mLayerWindow.SetBinding(UIElement.VisibilityProperty, layerBinding)
        mColorWindow = New ColorSelectorWindow
        mColorWindow.Owner = Me
        mColorWindow.Top = SystemParameters.FullPrimaryScreenHeight / 2
        mColorWindow.Left = 10
        If UIModel.ShowColorWindow Then
            mColorWindow.Show()
        End If
        colorBinding = New System.Windows.Data.Binding("ShowColorWindow")
        colorBinding.Source = UIModel.Instance
        colorBinding.Mode = BindingMode.TwoWay
        colorBinding.Converter = New BooleanToVisibilityConverter
        mColorWindow.SetBinding(UIElement.VisibilityProperty, colorBinding)
        ' args(0) is the executable path, so a length above 1 means a file was named. Only the
        ' first extra argument is opened.
        args = Environment.GetCommandLineArgs()
        If args.Length > 1 Then
            OpenFileInCurrentWindow(args(1))
        Else
            Dim backgroundLayer As Layer
            ' Without a file the app starts with a 700 by 300 document holding a single layer
            ' named Background.
            Dim doc As New Document(700, 300)
            backgroundLayer = New Layer(doc.Width, doc.Height)
            backgroundLayer.Name = "Background"
            doc.AddLayer(backgroundLayer)
            UIModel.CurrentDocument = doc
        End If
        Me.Focus()
    End Sub

    ''' <summary>
    ''' The two debug handlers pass the fixed values 120 and -120 to drawingBoard's horizontal
    ''' scroll.
    ''' </summary>
    Private Sub btnDebug_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.drawingBoard.ScrollToHorizontalOffset(120)
    End Sub

    Private Sub btnDebug2_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.drawingBoard.ScrollToHorizontalOffset(-120)
    End Sub

    ''' <summary>
    ''' Replaces any current selector with a rectangle from (0,0) that spans the full document width
    ''' and height.
    ''' </summary>
    Private Sub SelectAll()
        UIModel.CurrentSelector = New RectangleSelection
        UIModel.CurrentSelector.X = 0
        UIModel.CurrentSelector.Y = 0
        UIModel.CurrentSelector.Width = UIModel.CurrentDocument.Width
        UIModel.CurrentSelector.Height = UIModel.CurrentDocument.Height
    End Sub

    ''' <summary>
    ''' Copies only the selected pixels of the selected layer. The selection mask from the current
    ''' selector is applied while reading, and the result goes to the clipboard as a bitmap.
    ''' </summary>
    Private Sub Copy()
        If UIModel.CurrentSelector Is Nothing Then Return
        Dim bmp As BitmapSource
        Dim selection As New Int32Rect(CType(UIModel.CurrentSelector.X, Integer), CType(UIModel.CurrentSelector.Y, Integer), CType(UIModel.CurrentSelector.Width, Integer), CType(UIModel.CurrentSelector.Height, Integer))
        ' GetBounds returns one Integer per pixel, so the array has to hold selection.Width times
        ' selection.Height entries for BitmapSource.Create to accept it.
        Dim pixels As Integer() = UIModel.CurrentDocument.SelectedLayer.GetBounds(selection, UIModel.CurrentSelector.GetSelectionMask())
        ' Pbgra32 uses 4 bytes per pixel, so the stride is the width times 4. For example, a
        ' 100-pixel-wide selection gives a stride of 400 bytes. 96 DPI keeps one pixel per
        ' device-independent unit.
        bmp = BitmapSource.Create(selection.Width, selection.Height, 96, 96, PixelFormats.Pbgra32, Nothing, pixels, selection.Width * 4)
        ClipboardService.SetImage(bmp)
    End Sub

    ''' <summary>
    ''' Overwrites the masked pixels of the selected layer with the transparent colour but copies
    ''' nothing, so CutRibbon_Click calls Copy first.
    ''' </summary>
    Private Sub Cut()
        If UIModel.CurrentSelector Is Nothing Then Return
        Dim selection As New Int32Rect(CType(UIModel.CurrentSelector.X, Integer), CType(UIModel.CurrentSelector.Y, Integer), CType(UIModel.CurrentSelector.Width, Integer), CType(UIModel.CurrentSelector.Height, Integer))
        UIModel.CurrentDocument.SelectedLayer.SetBounds(selection, PaintUtilities.TransparentColorValue, UIModel.CurrentSelector.GetSelectionMask())
        ' Only editors that implement ISelectionEditor can drop their on-screen selection. Other
        ' editors are left as they are.
        If TypeOf UIModel.CurrentEditor Is ISelectionEditor Then
            DirectCast(UIModel.CurrentEditor, ISelectionEditor).ClearSelection()
        End If
    End Sub

    ''' <summary>
    ''' When the clipboard holds both an image and text, the image wins.
    ''' </summary>
    Public Sub PasteFromClipboard(ByVal pasteToNewLayer As Boolean)
        If ClipboardService.ContainsImage() Then
            PasteImage(pasteToNewLayer)
        ElseIf ClipboardService.ContainsText() Then
            PasteText()
        End If
    End Sub

    ''' <summary>
    ''' Places the clipboard image into a BlackCursorEditor as a movable selection. With
    ''' pasteToNewLayer the image goes onto a new layer the size of the document, and that layer is
    ''' selected first. When the image exceeds the layer in either dimension, the user can grow the
    ''' canvas, keep it, or cancel.
    ''' </summary>
    Private Sub PasteImage(ByVal pasteToNewLayer As Boolean)
        Dim canvasHeight, canvasWidth As Integer
        Dim clipboardImage As BitmapSource
        Dim imageHeight, imageWidth As Integer
        If pasteToNewLayer Then
            Dim newLayer As New Layer(UIModel.CurrentDocument.Width, UIModel.CurrentDocument.Height)
            UIModel.CurrentDocument.AddLayer(newLayer)
            UIModel.CurrentDocument.SelectedLayer = newLayer
        End If
        Dim currentLayer As Layer = UIModel.CurrentDocument.SelectedLayer
        clipboardImage = ClipboardService.GetImage()
        ' BitmapSource.Width and Height are device-independent units, which equal pixels only for
        ' 96 DPI images.
        imageWidth = CInt(clipboardImage.Width)
        imageHeight = CInt(clipboardImage.Height)
        canvasWidth = currentLayer.Width
        canvasHeight = currentLayer.Height
        Dim pastedImage As System.Windows.Controls.Image
        If clipboardImage.Width > currentLayer.Width Or clipboardImage.Height > currentLayer.Height Then
            Dim result As MessageBoxResult = MessageBox.Show("The image being pasted is larger than the current canvas. Would you like to expand the canvas size to fit the image being pasted?", "Paste", MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
            If result = MessageBoxResult.Cancel Then
                If pasteToNewLayer Then
                    ' The index is taken before removal and points one below the new layer. For
                    ' example, a new layer at index 3 gives index 2, which is still the layer
                    ' below after removal. A new layer at index 0 gives -1, which is clamped to 0.
                    Dim index As Integer = UIModel.CurrentDocument.Layers.IndexOf(UIModel.CurrentDocument.SelectedLayer) - 1
                    UIModel.CurrentDocument.Layers.Remove(UIModel.CurrentDocument.SelectedLayer)
                    index = If(index < 0, 0, index)
                    UIModel.CurrentDocument.SelectedLayer = CType(UIModel.CurrentDocument.Layers(index), Layer)
                End If
                Return
            End If
            ' Yes resizes the whole document to exactly the image's size in both dimensions using
            ' Stretch.Fill. For example, a 700 by 300 canvas and an 800 by 200 image give an 800
            ' by 200 canvas.
            If result = MessageBoxResult.Yes Then
                imageWidth = CInt(clipboardImage.Width)
                imageHeight = CInt(clipboardImage.Height)
                canvasWidth = CInt(clipboardImage.Width)
                canvasHeight = CInt(clipboardImage.Height)
                UIModel.CurrentDocument = UIModel.Transformer.Resize(UIModel.CurrentDocument, canvasWidth, canvasHeight, Media.Stretch.Fill)
            ElseIf result = MessageBoxResult.No Then
                canvasWidth = currentLayer.Width
                canvasHeight = currentLayer.Height
            End If
        End If
        pastedImage = New System.Windows.Controls.Image
        pastedImage.Stretch = Media.Stretch.Fill
        pastedImage.Width = imageWidth
        pastedImage.Height = imageHeight
        pastedImage.Source = clipboardImage
        ' Checking the button raises BlackCursor_Checked, which creates an editor holding the old
        ' selector. The next line replaces it, so the editor holding the pasted image is the one
        ' that remains.
        Me.BlackCursor.IsChecked = True
        UIModel.CurrentEditor = New BlackCursorEditor
        DirectCast(UIModel.CurrentEditor, BlackCursorEditor).SetSelection(pastedImage)
    End Sub

    ''' <summary>
    ''' A fresh TextEditor receives the clipboard text. Any editor that was active is simply
    ''' replaced.
    ''' </summary>
    Private Sub PasteText()
        UIModel.CurrentEditor = New TextEditor
        DirectCast(UIModel.CurrentEditor, TextEditor).PasteText(ClipboardService.GetText())
    End Sub

    ''' <summary>
    ''' Each tool handler builds a new editor instance, so any state held by the previous tool is
    ''' discarded on every switch.
    ''' </summary>
    Private Sub Select_Checked(ByVal sender As Object, ByVal e As System.EventArgs) Handles [Select].Checked
        UIModel.CurrentEditor = New RectangleSelectionEditor
    End Sub

    Private Sub MagicWand_Checked(ByVal sender As Object, ByVal e As System.EventArgs) Handles MagicWand.Checked
        UIModel.CurrentEditor = New MagicWandEditor
    End Sub

    Private Sub CircleSelect_Checked(ByVal sender As Object, ByVal e As System.EventArgs) Handles CircleSelect.Checked
        UIModel.CurrentEditor = New EllipseSelectionEditor
    End Sub

    Private Sub WhiteCursor_Checked(ByVal sender As Object, ByVal e As System.EventArgs) Handles WhiteCursor.Checked
        ' The current selector is handed to the new cursor editor, so a selection made with a
        ' selection tool can then be moved. It may be Nothing when there is no selection.
        UIModel.CurrentEditor = New WhiteCursorEditor
        DirectCast(UIModel.CurrentEditor, WhiteCursorEditor).SetSelection(UIModel.CurrentSelector)
    End Sub

    Private Sub BlackCursor_Checked(ByVal sender As Object, ByVal e As System.EventArgs) Handles BlackCursor.Checked
        ' Same hand-over as WhiteCursor_Checked. PasteImage also checks this button and then
        ' replaces the editor it creates.
        UIModel.CurrentEditor = New BlackCursorEditor
        DirectCast(UIModel.CurrentEditor, BlackCursorEditor).SetSelection(UIModel.CurrentSelector)
    End Sub

    Private Sub Paste_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Paste.Click
        Me.PasteFromClipboard(False)
    End Sub

    Private Sub Screenshot_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Screenshot.Click
        ' The main and tool windows are hidden so they do not appear in the capture. Because their
        ' visibility is bound TwoWay, hiding them also clears ShowColorWindow and ShowLayerWindow,
        ' so the flags are kept here and put back, which shows only the windows shown before.
        Dim showColorWindow As Boolean = UIModel.ShowColorWindow
        ' Saving both flags before any Hide matters, because each Hide immediately writes False
        ' back through the binding.
        Dim showLayerWindow As Boolean = UIModel.ShowLayerWindow
        Me.Hide()
        Me.mColorWindow.Hide()
        Me.mLayerWindow.Hide()
        ' The first one-second wait gives the hidden windows time to disappear from the screen
        ' before the key press.
        Dim Delay As Long = 1000
        Sleep(Delay)
        ' A key-down then key-up of VK_Snapshot, the Print Screen key, asks Windows to place a
        ' screen capture on the clipboard.
        keyboardevent(VK_Snapshot, 0, KeyEventF_Keydown, 0)
        keyboardevent(VK_Snapshot, 0, KeyEventF_Keyup, 0)
        Me.Show()
        UIModel.ShowColorWindow = showColorWindow
        UIModel.ShowLayerWindow = showLayerWindow
        ' The second wait runs after the windows are back, giving the clipboard time to receive
        ' the capture before it is pasted onto a new layer.
        Sleep(Delay)
        If ClipboardService.ContainsImage() Then PasteImage(True)
    End Sub

    ''' <summary>
    ''' Copy must run before Cut, because Cut overwrites the selected pixels with transparency and
    ''' clears the selection.
    ''' </summary>
    Private Sub CutRibbon_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CutRibbon.Click
        Me.Copy()
        Me.Cut()
    End Sub

    Private Sub CopyRibbon_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CopyRibbon.Click
        Me.Copy()
    End Sub

    Private Sub Pan_Checked(ByVal sender As Object, ByVal e As System.EventArgs) Handles Pan.Checked
        UIModel.CurrentEditor = New PanEditor
    End Sub

    Private Sub Fill_Checked(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fill.Checked
        UIModel.CurrentEditor = New FillBucketEditor
    End Sub

    ''' <summary>
    ''' Leaving the text tab while it is visible collapses and disables it. Disabling fires
    ''' TextTab_IsEnabledChanged, which switches back to rectangle selection.
    ''' </summary>
    Private Sub MainRibbon_SelectedTabChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MainRibbon.SelectedTabChanged
        If Me.TextTab.IsSelected = False Then
            If Me.TextTab.Visibility = Windows.Visibility.Visible Then
                Me.TextTab.Visibility = Windows.Visibility.Collapsed
                Me.TextTab.IsEnabled = False
                Me.textGroup.Visibility = Windows.Visibility.Hidden
            End If
        End If
    End Sub

    ''' <summary>
    ''' IsSelected is set to True before IsEnabled, so a SelectedTabChanged raised by selecting the
    ''' tab sees the text tab as selected and does not hide it again.
    ''' </summary>
    Private Sub Text_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Text.Click
        Me.TextTab.Visibility = Windows.Visibility.Visible
        Me.TextTab.IsSelected = True
        Me.TextTab.IsEnabled = True
        Me.textGroup.Visibility = Windows.Visibility.Visible
        UIModel.CurrentEditor = New TextEditor
    End Sub

    Private Sub Eraser_Checked(ByVal sender As Object, ByVal e As System.EventArgs) Handles Eraser.Checked
        UIModel.CurrentEditor = New EraserEditor
    End Sub

    Private Sub Picker_Checked(ByVal sender As Object, ByVal e As System.EventArgs) Handles Picker.Checked
        UIModel.CurrentEditor = New ColourPickerEditor
    End Sub

    Private Sub Magnify_Checked(ByVal sender As Object, ByVal e As System.EventArgs) Handles Magnify.Checked
        UIModel.CurrentEditor = New MagnifierEditor
    End Sub

    ''' <summary>
    ''' Clamps the selector rectangle to the document before cropping. The origin is clamped first,
    ''' then the far edge. For example, in a 700 by 300 document, X=650, Y=280, W=100, H=50 becomes
    ''' W=50, H=20. A negative X becomes 0 but keeps its original width.
    ''' </summary>
    Private Sub Crop_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Crop.Click
        If UIModel.CurrentSelector Is Nothing Then Return
        Dim selection As New Int32Rect(CType(UIModel.CurrentSelector.X, Integer), CType(UIModel.CurrentSelector.Y, Integer), CType(UIModel.CurrentSelector.Width, Integer), CType(UIModel.CurrentSelector.Height, Integer))
        selection.X = If(selection.X < 0, 0, selection.X)
        selection.Y = If(selection.Y < 0, 0, selection.Y)
        selection.Width = If(selection.X + selection.Width > UIModel.CurrentDocument.Width, UIModel.CurrentDocument.Width - selection.X, selection.Width)
        selection.Height = If(selection.Y + selection.Height > UIModel.CurrentDocument.Height, UIModel.CurrentDocument.Height - selection.Y, selection.Height)

        Dim doc As Document = UIModel.Transformer.Crop(UIModel.CurrentDocument, selection)
        UIModel.CurrentDocument = doc
    End Sub

    ''' <summary>
    ''' Resize Image and Resize Canvas differ only in the stretch mode passed to Transformer.Resize:
    ''' Fill here, None in the canvas handler.
    ''' </summary>
    Private Sub ResizeImage_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ResizeImage.Click
        Dim wdw As New ResizeWindow("Resize Image")
        If wdw.ShowDialog Then
            Dim doc As Document = UIModel.Transformer.Resize(UIModel.CurrentDocument, wdw.ResizedWidth, wdw.ResizedHeight, Media.Stretch.Fill)
            UIModel.CurrentDocument = doc
        End If
    End Sub

    Private Sub ResizeCanvas_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ResizeCanvas.Click
        Dim wdw As New ResizeWindow("Resize Canvas")
        If wdw.ShowDialog Then
            Dim doc As Document = UIModel.Transformer.Resize(UIModel.CurrentDocument, wdw.ResizedWidth, wdw.ResizedHeight, Media.Stretch.None)
            UIModel.CurrentDocument = doc
        End If
    End Sub

    ''' <summary>
    ''' The three rotation handlers pass 180, 90 and -90. Each returns a new Document that replaces
    ''' the current one.
    ''' </summary>
    Private Sub Rotate180_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Rotate180.Click
        Dim doc As Document = UIModel.Transformer.Rotate(UIModel.CurrentDocument, 180)
        UIModel.CurrentDocument = doc
    End Sub

    Private Sub RotateRight90_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RotateRight90.Click
        Dim doc As Document = UIModel.Transformer.Rotate(UIModel.CurrentDocument, 90)
        UIModel.CurrentDocument = doc
    End Sub

    Private Sub RotateLeft90_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RotateLeft90.Click
        Dim doc As Document = UIModel.Transformer.Rotate(UIModel.CurrentDocument, -90)
        UIModel.CurrentDocument = doc
    End Sub

    ''' <summary>
    ''' Both flip handlers go through Transformer.Flip and swap in the returned document, just as
    ''' the rotations do.
    ''' </summary>
    Private Sub RotateFlipHorizontal_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RotateFlipHorizontal.Click
        Dim doc As Document = UIModel.Transformer.Flip(UIModel.CurrentDocument, FlipOrientation.Horizontal)
        UIModel.CurrentDocument = doc
    End Sub

    Private Sub RotateFlipVertical_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RotateFlipVertical.Click
        Dim doc As Document = UIModel.Transformer.Flip(UIModel.CurrentDocument, FlipOrientation.Vertical)
        UIModel.CurrentDocument = doc
    End Sub

    Private Sub StraightLine_Checked(ByVal sender As Object, ByVal e As System.EventArgs) Handles StraightLine.Checked
        UIModel.CurrentEditor = New LineEditor
    End Sub

    Private Sub ScribbleLine_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ScribbleLine.Click
        UIModel.CurrentEditor = New ScribbleEditor
    End Sub

    Private Sub Square_Checked(ByVal sender As Object, ByVal e As System.EventArgs) Handles Square.Checked
        UIModel.CurrentEditor = New RectangleEditor
    End Sub

    Private Sub Circle_Checked(ByVal sender As Object, ByVal e As System.EventArgs) Handles Circle.Checked
        UIModel.CurrentEditor = New EllipseEditor
    End Sub

    Private Sub Triangle_Checked(ByVal sender As Object, ByVal e As System.EventArgs) Handles Triangle.Checked
        UIModel.CurrentEditor = New TriangleEditor
    End Sub

    Private Sub Star_Checked(ByVal sender As Object, ByVal e As System.EventArgs) Handles Star.Checked
        UIModel.CurrentEditor = New StarEditor
    End Sub

    Private Sub LineArrow_Checked(ByVal sender As Object, ByVal e As System.EventArgs) Handles LineArrow.Checked
        UIModel.CurrentEditor = New LineArrowEditor
    End Sub

    Private Sub BlockArrow_Checked(ByVal sender As Object, ByVal e As System.EventArgs) Handles BlockArrow.Checked
        UIModel.CurrentEditor = New BlockArrowEditor
    End Sub

    ''' <summary>
    ''' Undo and Redo are passed straight to the shared UndoService, which holds the history pushed
    ''' by handlers such as the filters.
    ''' </summary>
    Private Sub Undo_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Undo.Click
        UndoService.Undo()
    End Sub

    Private Sub Redo_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Redo.Click
        UndoService.Redo()
    End Sub

    ''' <summary>
    ''' Steps the zoom slider down by 1. A value already at or below Minimum is pinned to Minimum. A
    ''' value less than 1 above it, such as 1.5 with Minimum 1, drops to 0.5 and is coerced back to
    ''' 1 by the slider.
    ''' </summary>
    Private Sub ZoomOut_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ZoomOut.Click
        If Me.statusBar.zoomSlider.Value <= Me.statusBar.zoomSlider.Minimum Then
            Me.statusBar.zoomSlider.Value = Me.statusBar.zoomSlider.Minimum
        Else
            Me.statusBar.zoomSlider.Value -= 1
        End If
    End Sub

    ''' <summary>
    ''' Mirror of ZoomOut_Click: steps up by 1 and pins the value at Maximum.
    ''' </summary>
    Private Sub ZoomIn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ZoomIn.Click
        If Me.statusBar.zoomSlider.Value >= Me.statusBar.zoomSlider.Maximum Then
            Me.statusBar.zoomSlider.Value = Me.statusBar.zoomSlider.Maximum
        Else
            Me.statusBar.zoomSlider.Value += 1
        End If
    End Sub

    ''' <summary>
    ''' Sets the board's Scale directly instead of going through the zoom slider.
    ''' </summary>
    Private Sub Zoom100_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Zoom100.Click
        Me.drawingBoard.Scale = 1
    End Sub

    Private Sub FullScreen_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles FullScreen.Click
        Me.ShowFullScreen()
    End Sub

    Private Sub ZoomFitToWindow_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ZoomFitToWindow.Click
        Me.drawingBoard.FitToWindow()
    End Sub

    ''' <summary>
    ''' The layer is pushed onto the undo stack before the filter runs. Only the selected layer is
    ''' passed to both calls.
    ''' </summary>
    Private Sub Greyscale_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Greyscale.Click
        UndoService.PushUndo(UIModel.CurrentDocument.SelectedLayer)
        UIModel.ApplyGrayscaleFilter(UIModel.CurrentDocument.SelectedLayer)
    End Sub

    Private Sub Sepia_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Sepia.Click
        ' The layer is pushed before the filter runs, so Undo restores the pixels as they were
        ' before sepia.
        UndoService.PushUndo(UIModel.CurrentDocument.SelectedLayer)
        UIModel.ApplySepiaFilter(UIModel.CurrentDocument.SelectedLayer)
    End Sub

    ''' <summary>
    ''' Does nothing without a selection. After inverting, the white cursor editor takes the
    ''' inverted selector so it can be moved straight away.
    ''' </summary>
    Private Sub InvertSelection_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles InvertSelection.Click
        If UIModel.CurrentSelector Is Nothing Then Return
        UIModel.InvertSelection()
        UIModel.CurrentEditor = New WhiteCursorEditor
        DirectCast(UIModel.CurrentEditor, WhiteCursorEditor).SetSelection(UIModel.CurrentSelector)
    End Sub

    ''' <summary>
    ''' Every wallpaper handler passes the document's file path, not the in-memory image. The five
    ''' handlers differ only in WallpaperStyle.
    ''' </summary>
    Private Sub DesktopFill_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles DesktopFill.Click
        SetAsDesktopBackGround(UIModel.CurrentDocument.FileName, WallpaperStyle.Fill)
    End Sub

    Private Sub DesktopFit_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles DesktopFit.Click
        SetAsDesktopBackGround(UIModel.CurrentDocument.FileName, WallpaperStyle.Fit)
    End Sub

    Private Sub DesktopCentre_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles DesktopCentre.Click
        SetAsDesktopBackGround(UIModel.CurrentDocument.FileName, WallpaperStyle.Center)
    End Sub

    Private Sub DesktopTile_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles DesktopTile.Click
        SetAsDesktopBackGround(UIModel.CurrentDocument.FileName, WallpaperStyle.Tile)
    End Sub

    Private Sub DesktopStretch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles DesktopStretch.Click
        SetAsDesktopBackGround(UIModel.CurrentDocument.FileName, WallpaperStyle.Stretch)
    End Sub

    Private Sub Email_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Email.Click
        SendEmail()
    End Sub
    Private Sub NewBackstage_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles NewBackstage.Click
        NewDocument()
    End Sub

    ''' <summary>
    ''' TryCast yields Nothing when no item is selected or the item is not a DocumentInfo, and the
    ''' handler then returns. The backstage is closed before the document opens.
    ''' </summary>
    Private Sub RecentDocument_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim info As DocumentInfo = TryCast(CType(sender, ListBox).SelectedItem, DocumentInfo)
        If info Is Nothing Then Return
        MainRibbon.IsBackstageOpen = False
        OpenDocument(info.FileName)
    End Sub

    Private Sub OpenBackstage_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles OpenBackstage.Click
        OpenDocument()
    End Sub

    Private Sub SaveBackstage_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles SaveBackstage.Click
        SaveDocument()
    End Sub

    ''' <summary>
    ''' Environment.Exit ends the process at once with code 0, so window Closing handlers do not
    ''' run.
    ''' </summary>
    Private Sub ExitButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ExitButton.Click
        Environment.Exit(0)
    End Sub

    ''' <summary>
    ''' The five export handlers differ only in the dialog filter. Document.Save receives just the
    ''' chosen path. Failures show the exception message, and unlike SaveDocumentAs no recent entry
    ''' is added.
    ''' </summary>
    Private Sub PNGImage_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles PNGImage.MouseLeftButtonDown
        Dim sfd As New Microsoft.Win32.SaveFileDialog
        sfd.Filter = "PNG Image (*.png)|*.png|All files|*.*"
        ' ShowDialog returns a nullable Boolean, and both False and Nothing skip the save.
        If sfd.ShowDialog Then
            Try
                Document.Save(UIModel.CurrentDocument, sfd.FileName)
            Catch ex As Exception
                MessageBox.Show(String.Format("Cannot save file {0}", sfd.FileName) & vbCrLf & String.Format("Error message : {0}", ex.Message), "Error", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the PNG export, with the BMP filter.
    ''' </summary>
    Private Sub BMPImage_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles BMPImage.MouseLeftButtonDown
        Dim sfd As New Microsoft.Win32.SaveFileDialog
        sfd.Filter = "BMP Image (*.bmp)|*.bmp|All files|*.*"
        If sfd.ShowDialog Then
            Try
                Document.Save(UIModel.CurrentDocument, sfd.FileName)
            Catch ex As Exception
                MessageBox.Show(String.Format("Cannot save file {0}", sfd.FileName) & vbCrLf & String.Format("Error message : {0}", ex.Message), "Error", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the PNG export, with the JPEG filter.
    ''' </summary>
    Private Sub JPEGImage_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles JPGImage.MouseLeftButtonDown
        Dim sfd As New Microsoft.Win32.SaveFileDialog
        sfd.Filter = "JPEG Image (*.jpg)|*.jpg|All files|*.*"
        If sfd.ShowDialog Then
            Try
                Document.Save(UIModel.CurrentDocument, sfd.FileName)
            Catch ex As Exception
                MessageBox.Show(String.Format("Cannot save file {0}", sfd.FileName) & vbCrLf & String.Format("Error message : {0}", ex.Message), "Error", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the PNG export, with the TIFF filter.
    ''' </summary>
    Private Sub TIFFImage_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles TIFFImage.MouseLeftButtonDown
        Dim sfd As New Microsoft.Win32.SaveFileDialog
        sfd.Filter = "TIFF Image (*.tif)|*.tif|All files|*.*"
        If sfd.ShowDialog Then
            Try
                Document.Save(UIModel.CurrentDocument, sfd.FileName)
            Catch ex As Exception
                MessageBox.Show(String.Format("Cannot save file {0}", sfd.FileName) & vbCrLf & String.Format("Error message : {0}", ex.Message), "Error", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the PNG export, with the filter for the .pnt extension.
    ''' </summary>
    Private Sub PRBImage_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles PRBImage.MouseLeftButtonDown
        Dim sfd As New Microsoft.Win32.SaveFileDialog
        sfd.Filter = "PRB Image (*.pnt)|*.pnt|All files|*.*"
        If sfd.ShowDialog Then
            Try
                Document.Save(UIModel.CurrentDocument, sfd.FileName)
            Catch ex As Exception
                MessageBox.Show(String.Format("Cannot save file {0}", sfd.FileName) & vbCrLf & String.Format("Error message : {0}", ex.Message), "Error", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' A confirmed properties dialog resizes the document with Stretch.Fill. CInt rounds the
    ''' window's Size values to whole pixels.
    ''' </summary>
    Private Sub Properties_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Properties.Click
        Dim myPropertiesWindow As New PropertiesWindow
        If myPropertiesWindow.ShowDialog Then
            Dim doc As Document = UIModel.Transformer.Resize(UIModel.CurrentDocument, CInt(myPropertiesWindow.Size.Width), CInt(myPropertiesWindow.Size.Height), Media.Stretch.Fill)
            UIModel.CurrentDocument = doc
        End If
    End Sub

    ''' <summary>
    ''' The print button opens the preview window rather than printing directly.
    ''' </summary>
    Private Sub PrintButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles PrintButton.Click
        PrintPreview()
    End Sub

    Private Sub AdButton_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles AdButton.MouseDown
        Dim url As String = "http://www.vendor.example/paintribbonadredirect"
        System.Diagnostics.Process.Start(url)
    End Sub

    Private Sub RegisterLink_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles RegisterLink.MouseUp
        Dim url As String = "http://www.vendor.example/paintribbon"
        System.Diagnostics.Process.Start(url)
    End Sub

    ''' <summary>
    ''' Each share handler only requires the document's file to exist on disk, then opens the
    ''' service's upload page in the default browser. Nothing is uploaded by this code.
    ''' </summary>
    Private Sub Facebook_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Facebook.Click
        If File.Exists(UIModel.CurrentDocument.FileName) Then
            Dim url As String = "http://www.facebook.com/albums/create.php?"
            System.Diagnostics.Process.Start(url)
        Else
            MessageBox.Show("The image must be saved before sharing online.")
        End If
    End Sub

    ''' <summary>
    ''' Same saved-file check as Facebook_Click, then opens this service's page.
    ''' </summary>
    Private Sub Twitter_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Twitter.Click
        If File.Exists(UIModel.CurrentDocument.FileName) Then
            Dim url As String = "http://twitpic.com/session/new"
            System.Diagnostics.Process.Start(url)
        Else
            MessageBox.Show("The image must be saved before sharing online.")
        End If
    End Sub

    ''' <summary>
    ''' Same saved-file check as Facebook_Click, then opens this service's page.
    ''' </summary>
    Private Sub Flickr_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Flickr.Click
        If File.Exists(UIModel.CurrentDocument.FileName) Then
            Dim url As String = "http://www.flickr.com/photos/upload/"
            System.Diagnostics.Process.Start(url)
        Else
            MessageBox.Show("The image must be saved before sharing online.")
        End If
    End Sub

    ''' <summary>
    ''' Same saved-file check as Facebook_Click, then opens this service's page.
    ''' </summary>
    Private Sub ImageShack_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ImageShack.Click
        If File.Exists(UIModel.CurrentDocument.FileName) Then
            Dim url As String = "http://imageshack.us/"
            System.Diagnostics.Process.Start(url)
        Else
            MessageBox.Show("The image must be saved before sharing online.")
        End If
    End Sub

    ''' <summary>
    ''' Same saved-file check as Facebook_Click, then opens this service's page.
    ''' </summary>
    Private Sub TinyPic_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TinyPic.Click
        If File.Exists(UIModel.CurrentDocument.FileName) Then
            Dim url As String = "http://tinypic.com/"
            System.Diagnostics.Process.Start(url)
        Else
            MessageBox.Show("The image must be saved before sharing online.")
        End If
    End Sub

    ''' <summary>
    ''' Same saved-file check as Facebook_Click, then opens this service's page.
    ''' </summary>
    Private Sub PhotoBucket_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles PhotoBucket.Click
        If File.Exists(UIModel.CurrentDocument.FileName) Then
            Dim url As String = "http://photobucket.com/"
            System.Diagnostics.Process.Start(url)
        Else
            MessageBox.Show("The image must be saved before sharing online.")
        End If
    End Sub

    ''' <summary>
    ''' Same saved-file check as Facebook_Click, then opens this service's page.
    ''' </summary>
    Private Sub Dribbble_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Dribbble.Click
        If File.Exists(UIModel.CurrentDocument.FileName) Then
            Dim url As String = "http://dribbble.com/session/new"
            System.Diagnostics.Process.Start(url)
        Else
            MessageBox.Show("The image must be saved before sharing online.")
        End If
    End Sub

    Private Sub SydezaForum_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles SydezaForum.MouseUp
        Dim url As String = "http://www.getsatisfaction.com/examplevendor"
        System.Diagnostics.Process.Start(url)
    End Sub

    Private Sub ForgotRegistrationLink_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles ForgotRegistrationLink.MouseUp
        Dim url As String = "http://www.vendor.example/support"
        System.Diagnostics.Process.Start(url)
    End Sub

    ''' <summary>
    ''' Runs only when the text tab is disabled. Checking Select also raises Select_Checked, which
    ''' sets a second fresh RectangleSelectionEditor.
    ''' </summary>
    Private Sub TextTab_IsEnabledChanged(ByVal sender As System.Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles TextTab.IsEnabledChanged
        If Not Me.TextTab.IsEnabled Then
            UIModel.CurrentEditor = New RectangleSelectionEditor
            Me.[Select].IsChecked = True
        End If
    End Sub

    ''' <summary>
    ''' Rectangle selection is the default tool once the drawing board has loaded.
    ''' </summary>
    Private Sub drawingBoard_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles drawingBoard.Loaded
        UIModel.CurrentEditor = New RectangleSelectionEditor
    End Sub

    Private Sub FeedbackButton_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles FeedbackButton.MouseUp
        Dim url As String = "http://www.getsatisfaction.com/examplevendor"
        System.Diagnostics.Process.Start(url)
    End Sub

    ''' <summary>
    ''' The quick-access save button shares SaveDocument with the backstage save.
    ''' </summary>
    Private Sub SaveQuickAccess_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles SaveQuickAccess.Click
        SaveDocument()
    End Sub

End Class
