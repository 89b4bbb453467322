' Routes keyboard and mouse input for the paint window, keeps the five update-interval checkboxes
' acting as a one-of-five group, and runs the document, settings and fullscreen commands. Key
' presses arrive through OnPreviewKeyDown or NotifyKeyDown and meet in HandleKeyDown, which either
' runs a shortcut or passes the key on to drawingBoard, while mouse events go straight to
' drawingBoard. New, open and exit guard the current document the same way: if it is not saved the
' user picks save, discard or cancel, and a False result from SaveDocument stops the action.
' ShowFullScreen and ShowNormalScreen work as a pair, since the first stores the window state,
' tool window flags and mIsInFullscreenMode that the second restores.
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Windows
Imports System.Windows.Annotations
Imports System.Windows.Automation.Peers
Imports System.Windows.Controls
Imports System.Windows.Ink
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Resources
Imports System.Windows.Xps
Imports Microsoft.Win32

Partial Public Class MainWindow
    Inherits Fluent.RibbonWindow

#Region "declaration"
    '//////////////////////////////////////////////////////////////////////////////////////
    ' Private Variables
    '//////////////////////////////////////////////////////////////////////////////////////

#End Region

#Region "Update Interval windows startup"
    ''' <summary>
    ''' Windows OnStartUp checkbox was checked or clicked
    ''' </summary>
    Private Sub chkOnStartUp_Click(sender As Object, e As RoutedEventArgs) Handles chkOnStartUp.Click
        ' Checking a box unchecks the other four, so at most one interval stays selected; e.g.
        ' clicking On start-up while Weekly is checked leaves only On start-up checked.
        If chkOnStartUp.IsChecked = True Then
            chkDaily.IsChecked = False
            chkWeekly.IsChecked = False
            chkMonthly.IsChecked = False
            chkNever.IsChecked = False
        Else
            ' At least one other checkbox in the group must be checked
            If (chkDaily.IsChecked OrElse chkWeekly.IsChecked OrElse chkMonthly.IsChecked _
                OrElse chkNever.IsChecked) = False Then
                ' Unchecking the only checked box is undone here, and Exit Sub skips
                ' UpdateInterval because the selection is back where it was.
                chkOnStartUp.IsChecked = True
                Exit Sub
            End If
        End If

        ' UpdateInterval runs only when IsPopulating is False, so a click made while that flag is
        ' set changes the boxes without applying an interval.
        If Not IsPopulating Then UpdateInterval()
    End Sub

    ''' <summary>
    ''' Windows Daily checkbox was checked or clicked
    ''' </summary>
    Private Sub chkDaily_Click(sender As Object, e As RoutedEventArgs) Handles chkDaily.Click
        ' Same group rule as the start-up box: Daily checked clears the other four.
        If chkDaily.IsChecked = True Then
            chkOnStartUp.IsChecked = False
            chkWeekly.IsChecked = False
            chkMonthly.IsChecked = False
            chkNever.IsChecked = False
        Else
            ' At least one other checkbox in the group must be checked
            If (chkOnStartUp.IsChecked OrElse chkWeekly.IsChecked OrElse chkMonthly.IsChecked _
                OrElse chkNever.IsChecked) = False Then
                ' Daily cannot be left as the last box unchecked; it is set back and nothing is
                ' applied.
                chkDaily.IsChecked = True
                Exit Sub
            End If
        End If

        ' Applied only outside IsPopulating, as in the start-up handler.
        If Not IsPopulating Then UpdateInterval()
    End Sub

    ''' <summary>
    ''' Windows Weekly checkbox was checked or clicked
    ''' </summary>
    Private Sub chkWeekly_Click(sender As Object, e As RoutedEventArgs) Handles chkWeekly.Click
        ' Weekly checked clears the other four boxes.
        If chkWeekly.IsChecked = True Then
            chkOnStartUp.IsChecked = False
            chkDaily.IsChecked = False
            chkMonthly.IsChecked = False
            chkNever.IsChecked = False
        Else
            ' At least one other checkbox in the group must be checked
            If (chkOnStartUp.IsChecked OrElse chkDaily.IsChecked OrElse chkMonthly.IsChecked _
                OrElse chkNever.IsChecked) = False Then
                ' Unchecking Weekly when no other box is checked is reverted without calling
                ' UpdateInterval.
                chkWeekly.IsChecked = True
                Exit Sub
            End If
        End If

        If Not IsPopulating Then UpdateInterval()
    End Sub

    ''' <summary>
    ''' Windows Monthly checkbox was checked or clicked
    ''' </summary>
    Private Sub chkMonthly_Click(sender As Object, e As RoutedEventArgs) Handles chkMonthly.Click
        ' Monthly checked clears the other four boxes.
        If chkMonthly.IsChecked = True Then
            chkOnStartUp.IsChecked = False
            chkDaily.IsChecked = False
            chkWeekly.IsChecked = False
            chkNever.IsChecked = False
        Else
            ' At least one other checkbox in the group must be checked
            If (chkOnStartUp.IsChecked OrElse chkDaily.IsChecked OrElse chkWeekly.IsChecked _
                OrElse chkNever.IsChecked) = False Then
                ' Monthly is put back if it was the only checked box, and the interval is not
                ' reapplied.
                chkMonthly.IsChecked = True
                Exit Sub
            End If
        End If

        If Not IsPopulating Then UpdateInterval()
    End Sub

    ''' <summary>
    ''' Windows Never checkbox was checked or clicked
    ''' </summary>
    Private Sub chkNever_Click(sender As Object, e As RoutedEventArgs) Handles chkNever.Click
        ' Never checked clears the other four boxes.
        If chkNever.IsChecked = True Then
            chkOnStartUp.IsChecked = False
            chkDaily.IsChecked = False
            chkWeekly.IsChecked = False
            chkMonthly.IsChecked = False
        Else
            ' At least one other checkbox in the group must be checked
            If (chkOnStartUp.IsChecked OrElse chkDaily.IsChecked OrElse chkWeekly.IsChecked _
                OrElse chkMonthly.IsChecked) = False Then
                ' Never is put back if it was the only checked box, so the group always ends with
                ' one box checked.
                chkNever.IsChecked = True
                Exit Sub
            End If
        End If

        If Not IsPopulating Then UpdateInterval()
    End Sub
#End Region

#Region "Scroll using mouse"

    ''' <summary>
    ''' The wheel delta is handed to drawingBoard unchanged (one notch is usually 120 units); the
    ''' base implementation is not called.
    ''' </summary>
    Protected Overrides Sub OnMouseWheel(ByVal e As MouseWheelEventArgs)
        drawingBoard.NotifyScroll(e.Delta)
    End Sub

    ''' <summary>
    ''' Public pass-throughs hand mouse events straight to drawingBoard without any shortcut
    ''' handling.
    ''' </summary>
    Public Sub NotifyMouseDown(ByVal e As MouseEventArgs)
        drawingBoard.NotifyMouseDown(e)
    End Sub

    Public Sub NotifyMouseMove(ByVal e As MouseEventArgs)
        drawingBoard.NotifyMouseMove(e)
    End Sub

    Public Sub NotifyMouseUp(ByVal e As MouseEventArgs)
        drawingBoard.NotifyMouseUp(e)
    End Sub

    ''' <summary>
    ''' Goes through HandleKeyDown rather than drawingBoard, so forwarded keys get the same
    ''' shortcuts as keys pressed in this window.
    ''' </summary>
    Public Sub NotifyKeyDown(ByVal e As KeyEventArgs)
        HandleKeyDown(e)
    End Sub

#End Region
#Region "Handle Scroll Mouse"

    ''' <summary>
    ''' Mouse moves over the window reach drawingBoard here as well as through NotifyMouseMove.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        drawingBoard.NotifyMouseMove(e)
    End Sub

    Private Sub HandleKeyDown(ByVal e As KeyEventArgs)
        ' In fullscreen only Escape does anything; every other key is dropped rather than passed
        ' to drawingBoard.
        If mIsInFullscreenMode = True Then
            If e.Key = Key.Escape Then
                ShowNormalScreen()
            End If
        Else
            ' Branches are tested in order and the first match wins. In VB "=" binds tighter than
            ' "And", so each test is (Modifiers = Control) And (Key = ...), and Control must be
            ' the only modifier held: Ctrl+Shift+Z matches no branch and falls through to
            ' drawingBoard.
            If Keyboard.Modifiers = ModifierKeys.Control And e.Key = Key.Z Then
                UndoService.Undo()
            ElseIf Keyboard.Modifiers = ModifierKeys.Control And e.Key = Key.Y Then
                UndoService.Redo()
            ElseIf Keyboard.Modifiers = ModifierKeys.Control And e.Key = Key.A Then
                SelectAll()
            ElseIf Keyboard.Modifiers = ModifierKeys.Control And e.Key = Key.C Then
                Copy()
            ElseIf Keyboard.Modifiers = ModifierKeys.Control And e.Key = Key.X Then
                ' Ctrl+X is made of Copy followed by Cut, so the clipboard receives the selection
                ' before Cut runs.
                Copy()
                Cut()
            ElseIf Keyboard.Modifiers = ModifierKeys.Control And e.Key = Key.V Then
                PasteFromClipboard(False)
            ElseIf Keyboard.Modifiers = ModifierKeys.Control And e.Key = Key.N Then
                NewDocument()
            ElseIf Keyboard.Modifiers = ModifierKeys.Control And e.Key = Key.O Then
                OpenDocument()
            ElseIf e.Key = Key.F12 Then
                SaveDocumentAs()
            ElseIf Keyboard.Modifiers = ModifierKeys.Control And e.Key = Key.P Then
                PrintPreview()
            ElseIf e.Key = Key.F7 Then
                ' F7 and F8 flip the model flags for the layer and color windows, so pressing
                ' twice returns to the starting state.
                UIModel.ShowLayerWindow = Not UIModel.ShowLayerWindow
            ElseIf e.Key = Key.F8 Then
                UIModel.ShowColorWindow = Not UIModel.ShowColorWindow
            ElseIf e.Key = Key.F11 Then
                ShowFullScreen()
            ElseIf Keyboard.Modifiers = ModifierKeys.Control And e.Key = Key.Prior Then
                drawingBoard.Scale *= 2
            ElseIf Keyboard.Modifiers = ModifierKeys.Control And e.Key = Key.Next Then
                drawingBoard.Scale /= 2
            ElseIf e.Key = Key.Delete Then
                ' remove selected shape if delete key is pressed
                If TypeOf UIModel.CurrentEditor Is ISelectionEditor Then
                    ' Delete acts only when the current editor is a selection editor and a
                    ' selector exists; otherwise the key is consumed with no effect.
                    If UIModel.CurrentSelector IsNot Nothing Then
                        ' The layer is pushed to the undo service before it changes, so Ctrl+Z can
                        ' bring back the erased pixels.
                        UndoService.PushUndo(UIModel.CurrentDocument.SelectedLayer)
                        ' Width and Height go through CInt, which rounds to the nearest integer
                        ' with halves going to even, e.g. 10.5 becomes 10 and 11.5 becomes 12.
                        Dim bounds As New Int32Rect(UIModel.CurrentSelector.X,
                                                    UIModel.CurrentSelector.Y,
                                                    CInt(UIModel.CurrentSelector.Width),
                                                    CInt(UIModel.CurrentSelector.Height))
                        ' The selector rectangle and its mask are passed to SetBounds with the
                        ' transparent color value, filling the selected area of the layer with
                        ' that value.
                        UIModel.CurrentDocument.SelectedLayer.SetBounds(bounds, PaintUtilities.TransparentColorValue, UIModel.CurrentSelector.GetSelectionMask)
                        ' Clearing the selection and dropping the selector means a second Delete
                        ' finds nothing to erase.
                        DirectCast(UIModel.CurrentEditor, ISelectionEditor).ClearSelection()
                        UIModel.CurrentSelector = Nothing
                    End If
                End If
            Else
                ' Keys not taken as shortcuts, including ones held with extra modifiers, are
                ' passed to drawingBoard.
                drawingBoard.NotifyKeyDown(e)
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Any swap of the current document resets the editor and status text through PrepareUI.
    ''' </summary>
    Private Sub UIModel_CurrentDocumentChanged(ByVal oldDocument As Document, ByVal newDocument As Document)
        PrepareUI()
    End Sub

#Region "Menu application handlers"

    ''' <summary>
    ''' ShowDialog returns a nullable Boolean, and a closed or cancelled dialog leaves every setting
    ''' unchanged.
    ''' </summary>
    Private Sub mnuLoadSettings_Click(sender As Object, e As RoutedEventArgs)
        Dim dialog As New Microsoft.Win32.OpenFileDialog
        dialog.Filter = PaintUtilities.ConfigFileExtensionFilter
        If dialog.ShowDialog Then
            ' The file is loaded first because the lines after it read the values from Setting and
            ' copy them into UIModel.
            Setting.LoadSettings(dialog.FileName)
            UIModel.ForeColor = Setting.ForeColor
            UIModel.BackColor = Setting.BackColor
            UIModel.StrokeThickness = Setting.LineWidth
            UIModel.BrushMode = Setting.BrushMode
            UIModel.StrokeMode = Setting.StrokeMode
            UIModel.ShowStatusBar = Setting.ShowStatusBar
            UIModel.ShowLayerWindow = Setting.ShowLayerWindow
            UIModel.ShowColorWindow = Setting.ShowColorWindow
        End If
    End Sub

    Private Sub mnuSaveSettings_Click(sender As Object, e As RoutedEventArgs)
        Dim dialog As New Microsoft.Win32.SaveFileDialog
        dialog.Filter = PaintUtilities.ConfigFileExtensionFilter
        ' Default name offered in the save dialog; the user may change it.
        dialog.FileName = "Setting.ini"
        If dialog.ShowDialog Then
            ' Values are copied into Setting before SaveSettings so the file holds the current
            ' model state; StrokeThickness is rounded by CInt, e.g. 2.5 is stored as 2.
            Setting.ForeColor = UIModel.ForeColor
            Setting.BackColor = UIModel.BackColor
            Setting.LineWidth = CInt(UIModel.StrokeThickness)
            Setting.BrushMode = UIModel.BrushMode
            Setting.StrokeMode = UIModel.StrokeMode
            Setting.ShowStatusBar = UIModel.ShowStatusBar
            Setting.ShowLayerWindow = UIModel.ShowLayerWindow
            Setting.ShowColorWindow = UIModel.ShowColorWindow

            Setting.SaveSettings(dialog.FileName)
        End If
    End Sub

    Public Sub SetAsDesktopBackGround(ByVal filePath As String, ByVal wallpaperStyle As WallpaperStyle)
        ' The wallpaper needs a file on disk; when the path does not exist only a message is
        ' shown.
        If IO.File.Exists(filePath) Then
            WallpaperService.SetWallpaper(filePath, wallpaperStyle)
        Else
            MessageBox.Show("The image must be saved before setting as your desktop wallpaper.")
        End If
    End Sub

#End Region

#Region "Brush handlers"

    ''' <summary>
    ''' Every key goes through HandleKeyDown in the preview phase, before controls inside the window
    ''' see it; the base implementation is not called.
    ''' </summary>
    Protected Overrides Sub OnPreviewKeyDown(ByVal e As KeyEventArgs)
        HandleKeyDown(e)
    End Sub

    ''' <summary>
    ''' Key releases skip HandleKeyDown and go straight to drawingBoard.
    ''' </summary>
    Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
        drawingBoard.NotifyKeyUp(e)
    End Sub

#End Region

    ''' <summary>
    ''' Shared handler for the thickness radio buttons: e.OriginalSource must be a RadioButton for
    ''' DirectCast, and its Content must convert with CDbl, e.g. "3" gives 3.0, or an
    ''' InvalidCastException is thrown.
    ''' </summary>
    Public Sub pnStrokeThickness_Checked(sender As Object, e As RoutedEventArgs)
        Dim rb As RadioButton = DirectCast(e.OriginalSource, RadioButton)
        UIModel.StrokeThickness = CDbl(rb.Content)
    End Sub

#Region "Email"
    ''' <summary>
    ''' Send Email Popup
    ''' </summary>
    Private Sub SendEmail()
        Dim lclEmail As New Email
        ' The current document's FileName is attached, and the popup opens with two empty strings.
        lclEmail.AddAttachment(UIModel.CurrentDocument.FileName)
        lclEmail.SendMailPopup(String.Empty, String.Empty)
    End Sub
#End Region

#Region "Fullscreen"
#End Region

#Region "Fullscreen highlight"

    ''' <summary>
    ''' Set the application to fullscreen mode.
    ''' </summary>
    Public Sub ShowFullScreen()
        ' Setting this flag first makes HandleKeyDown ignore everything but Escape from now on.
        mIsInFullscreenMode = True
        ' Both tool windows must already exist here. Hiding them clears their shown flags through
        ' the bindings, so ShowNormalScreen puts back the flags and window state kept here.
        mShowColorWindow = UIModel.ShowColorWindow
        mShowLayerWindow = UIModel.ShowLayerWindow
        ' Saved because fullscreen forces Maximized, and ShowNormalScreen puts this state back.
        mWindowState = Me.WindowState
        mColorWindow.Visibility = Visibility.Hidden
        mLayerWindow.Visibility = Visibility.Hidden

        ' Get the screen width and height
        Dim screenWidth As Double = SystemParameters.WorkArea.Width
        Dim screenHeight As Double = SystemParameters.WorkArea.Height

        Dim left As Double
        Dim width As Double
        Dim top As Double
        Dim height As Double

        '1. Screen have width/height bigger than image
        If UIModel.CurrentDocument.Width <= screenWidth And UIModel.CurrentDocument.Height <= screenHeight Then
            ' The image fits, so it is centred at its own size; e.g. 800x600 on a 1600x900 work
            ' area gives left 400 and top 150.
            left = screenWidth / 2 - UIModel.CurrentDocument.Width / 2
            width = UIModel.CurrentDocument.Width
            top = screenHeight / 2 - UIModel.CurrentDocument.Height / 2
            height = UIModel.CurrentDocument.Height

            '2.  image bigger than screen on w/h
        Else
            ' Dividing both sides by the larger ratio shrinks the image until both fit and keeps
            ' its aspect ratio; e.g. 2000x1000 on 1600x900 gives ratios 1.11 and 1.25, divisor
            ' 1.25, size 1600x800 at left 0 and top 50.
            Dim scaleDivisor = Math.Max(UIModel.CurrentDocument.Height / screenHeight, UIModel.CurrentDocument.Width / screenWidth)
            height = UIModel.CurrentDocument.Height / scaleDivisor
            top = screenHeight / 2 - height / 2
            width = UIModel.CurrentDocument.Width / scaleDivisor
            left = screenWidth / 2 - width / 2
        End If

        ' Resize the image to fit the screen
        Dim fullScreenCanvas As New Canvas()
        ' The black canvas fills the screen around the image, and the white canvas sits behind the
        ' image so transparent pixels show white.
        fullScreenCanvas.Background = New SolidColorBrush(Colors.Black)
        Dim imageCanvas As New Canvas()
        imageCanvas.Width = width
        imageCanvas.Height = height
        imageCanvas.Background = New SolidColorBrush(Colors.White)
        Dim show_image As New Image
        show_image.Width = width
        show_image.Height = height
        show_image.Stretch = Stretch.Fill
        ' Only the document's Image is shown, with no editing surface; Stretch.Fill matches it to
        ' the computed size.
        show_image.Source = UIModel.CurrentDocument.Image
        imageCanvas.Children.Add(show_image)
        fullScreenCanvas.Children.Add(imageCanvas)
        Canvas.SetLeft(imageCanvas, left)
        Canvas.SetTop(imageCanvas, top)

        ' Swapping Content detaches the ribbon Grid. ShowNormalScreen puts it back from the Grid
        ' field.
        Me.Content = fullScreenCanvas
        ' No border plus Maximized lets the black canvas cover the whole window.
        Me.WindowStyle = Windows.WindowStyle.None
        Me.WindowState = Windows.WindowState.Maximized
        ' Focus is taken so key presses reach this window and Escape can end fullscreen.
        Me.Focus()

    End Sub

    ''' <summary>
    ''' Re-set the normal screen
    ''' </summary>
    Public Sub ShowNormalScreen()
        ' Cleared first so HandleKeyDown goes back to the normal shortcuts.
        mIsInFullscreenMode = False
        ' Writes back the flags captured in ShowFullScreen, so only the tool windows that were
        ' open before are asked for again.
        UIModel.ShowColorWindow = mShowColorWindow
        UIModel.ShowLayerWindow = mShowLayerWindow
        ' Grid is the ribbon layout that was detached when the fullscreen canvas took its place.
        Me.Content = Grid
        Me.WindowStyle = Windows.WindowStyle.SingleBorderWindow
        ' The state saved in ShowFullScreen comes back, e.g. a Normal window returns as Normal
        ' rather than Maximized.
        Me.WindowState = mWindowState
        Me.Focus()
    End Sub
#End Region

#Region "FileCommand"

    ''' <summary>
    ''' Prepare user interface when a new document was created or existing document was opened
    ''' </summary>
    Private Sub PrepareUI()
        ' Clearing the editor drops any tool or selection state tied to the previous document.
        UIModel.CurrentEditor = Nothing
        UIModel.StatusMessage = String.Empty
    End Sub

    ''' <summary>
    ''' Create new document with specific width and height 
    ''' </summary>
    Private Sub NewDocument()
        Dim newWindow As New NewWindow()

        ' Allow user to copy from the clipboard and paste into new document
        If ClipboardService.ContainsImage() Then
            ' A clipboard image pre-fills the dialog with its own size, so a later paste fits the
            ' new canvas exactly.
            newWindow.Size = New Size(ClipboardService.GetImage().Width, ClipboardService.GetImage().Height)
        End If

        ' Cancelling the size dialog leaves the current document untouched.
        If newWindow.ShowDialog Then
            If UIModel.CurrentDocument.IsSaved Then
                ' The dialog size is rounded with CInt before the document is built.
                NewDocument(CInt(newWindow.Size.Width), CInt(newWindow.Size.Height))
            Else
                Dim response = MessageBox.Show("The current image has changes that have not been saved. Would you like to save the image?",
                                               "PaintRibbon",
                                               MessageBoxButton.YesNoCancel,
                                               MessageBoxImage.Question)
                ' Yes creates the document only if saving succeeded; No discards the changes;
                ' Cancel does nothing.
                If response = MessageBoxResult.Yes Then
                    If SaveDocument() Then NewDocument(CInt(newWindow.Size.Width), CInt(newWindow.Size.Height))
                ElseIf response = MessageBoxResult.No Then
                    NewDocument(CInt(newWindow.Size.Width), CInt(newWindow.Size.Height))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Create new document with specific width and height
    ''' </summary>
    ''' <param name="width">Width of the document</param>
    ''' <param name="height">Height of the document</param>
    Private Sub NewDocument(ByVal width As Integer, ByVal height As Integer)
        ' Every new document starts with one layer named Background, sized to the document.
        Dim document = New Document(width, height)
        Dim layer = New Layer(document.Width, document.Height) With {.Name = "Background"}
        document.AddLayer(layer)
        ' Assigned last, after the layer is added, so the document is complete when it becomes
        ' current.
        UIModel.CurrentDocument = document
    End Sub

    ''' <summary>
    ''' Show open file dialog to allow user to choose file
    ''' </summary>
    Private Sub OpenDocument()
        ' This is the Windows Forms dialog; any result other than DialogResult.OK opens nothing.
        Dim openFileDialog As New System.Windows.Forms.OpenFileDialog
        openFileDialog.Filter = PaintUtilities.SupportedFileExtensionFilter
        If openFileDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then OpenDocument(openFileDialog.FileName)
    End Sub

    ''' <summary>
    ''' Open file with input file path
    ''' </summary>
    ''' <param name="filePath">File path to open</param>
    Private Sub OpenDocument(ByVal filePath As String)
        ' we check if we currently have an unsaved image.  If so, we spawn
        ' a new window, unless the user chooses to save their changes.

        If UIModel.CurrentDocument.IsSaved Then
            OpenFileInCurrentWindow(filePath)
        Else
            ' With unsaved changes, Yes opens the file in a new process and keeps this document,
            ' No leads to the save prompt, and Cancel opens nothing.
            Dim response As MessageBoxResult = MessageBox.Show("Do you want to open this image in a new window?", _
                                                                "Opening Image", MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
            If response = MessageBoxResult.Yes Then
                OpenFileInAnotherWindow(filePath)
            ElseIf response = MessageBoxResult.No Then
                If UIModel.CurrentDocument.IsSaved Then
                    OpenFileInCurrentWindow(filePath)
                Else
                    Dim result = MessageBox.Show("The current image has changes that have not been saved. Would you like to save the image?",
                                                 "PaintRibbon",
                                                 MessageBoxButton.YesNoCancel,
                                                 MessageBoxImage.Question)
                    If result = MessageBoxResult.Yes Then
                        ' The file replaces the current document only if saving succeeded.
                        If SaveDocument() Then
                            OpenFileInCurrentWindow(filePath)
                        End If
                    ElseIf result = MessageBoxResult.No Then
                        OpenFileInCurrentWindow(filePath)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Open file in current window
    ''' </summary>
    ''' <param name="filePath">File path to open</param>
    ''' <returns>True if file open sucessful</returns>
    Private Function OpenFileInCurrentWindow(ByVal filePath As String) As Boolean
        Try
            ' Document.Open runs before any state changes, so a file that fails to open leaves the
            ' current document in place.
            Dim document As Document = Document.Open(filePath)
            UIModel.CurrentDocument = document
            ' The recent list records the opened document's own FileName.
            UIModel.RecentDocuments.Add(New DocumentInfo(document.FileName))
            Return True
        Catch ex As Exception
            ' Any exception is reported with the path and the exception message, and False is
            ' returned.
            Dim sb = New StringBuilder
            sb.Append(String.Format("Cannot open file {0}", filePath))
            sb.AppendLine()
            sb.Append(String.Format("Error message : {0}", ex.Message))
            MessageBox.Show(sb.ToString(), "Error", MessageBoxButton.OK, MessageBoxImage.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Open file in another window
    ''' </summary>
    ''' <param name="filePath">File path to open</param>
    Private Sub OpenFileInAnotherWindow(ByVal filePath As String)
        Dim processExecute As New Process()
        processExecute.StartInfo.RedirectStandardOutput = False
        processExecute.StartInfo.UseShellExecute = False
        ' Starts this executable again with the path wrapped in double quotes, so a path
        ' containing spaces arrives as one argument.
        Process.Start(Assembly.GetExecutingAssembly.Location, String.Format("""{0}""", filePath))
        processExecute.Dispose()
    End Sub

    ''' <summary>
    ''' Exit the application
    ''' </summary>
    ''' <returns>True if the application completely exited</returns>
    Private Function ExitApp() As Boolean
        ' True means Shutdown was called; False means the user cancelled or saving failed, and the
        ' document is kept.
        If UIModel.CurrentDocument.IsSaved Then
            Application.Current.Shutdown()
            Return True
        Else
            Dim result = MessageBox.Show("The current image has changes that have not been saved. Would you like to save the image?", "PaintRibbon",
                                         MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
            If result = MessageBoxResult.Yes Then
                If SaveDocument() Then
                    Application.Current.Shutdown()
                    Return True
                Else
                    Return False
                End If
            ElseIf result = MessageBoxResult.No Then
                Application.Current.Shutdown()
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Closing is cancelled whenever ExitApp returns False, so unsaved work is not lost by closing
    ''' the window.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As CancelEventArgs)
        ' try to save the image before exiting.
        e.Cancel = Not ExitApp()
    End Sub

    Private Function SaveDocument() As Boolean
        ' If the current document has no filename (meaning it 
        ' is brand new and has never been saved), we should
        ' prompt the user for a file path and save it there.
        ' Otherwise we save the file to the assigned filename.

        If UIModel.CurrentDocument.IsNew Then
            ' The result of SaveDocumentAs is passed through, so a cancelled Save As also stops
            ' the calling action.
            Return SaveDocumentAs()
        Else
            Try
                ' Overwrites the file at the document's existing FileName.
                Document.Save(UIModel.CurrentDocument, UIModel.CurrentDocument.FileName)
                Return True
            Catch ex As Exception
                ' A failed save shows the file name and exception message and returns False, so
                ' callers abort what they were doing.
                Dim sb As StringBuilder = New StringBuilder()
                sb.Append(String.Format("Cannot save file {0}", UIModel.CurrentDocument.FileName))
                sb.AppendLine()
                sb.Append(String.Format("Error message : {0}", ex.Message))
                MessageBox.Show(sb.ToString(), "Error", MessageBoxButton.OK, MessageBoxImage.Error)
                Return False
            End Try
        End If
    End Function

#End Region
End Class
