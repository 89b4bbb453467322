Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Data

Public Class TextEditor
    Inherits EditorBase

#Region "Member variables"
    Private mEditing As Boolean
    Private mText As TextBox

    Private mX As Double
    Private mY As Double

    'Bindings
    Private mFontBinding As New Binding("Font")
    ''' <summary>
    ''' Because these bindings and converters are declared As Object, InitializeBindings configures
    ''' them through late-bound member access.
    ''' </summary>
    Private mFontSizeBinding As Object = New Binding("FontSize")
    Private mStrokeBinding As Object = New Binding("ForeColor")
    Private mBoldBinding As Object = New Binding("IsBold")
    Private mItalicBinding As Object = New Binding("IsItalic")
    Private mUnderlineBinding As Object = New Binding("IsUnderline")

    'Converters
    Private mStrokeConverter As Object = New ColorToBrushConverter
    Private mBoldConverter As Object = New BoldConverter
    Private mItalicConverter As Object = New ItalicConverter
    Private mUnderlineConverter As Object = New UnderlineConverter
#End Region

#Region "Input notifications"
    Protected Overrides Function OnGetBounds(ByVal shape As System.Windows.Media.Visual) As System.Windows.Int32Rect
        Dim box As TextBox = shape
        Dim x As Double = box.GetValue(Controls.Canvas.LeftProperty)
        Dim y As Double = box.GetValue(Controls.Canvas.TopProperty)

        ' ActualWidth and ActualHeight give the laid-out size, since the box's Width and Height
        ' are never set here.
        Dim rect As Rect = New Rect(x, y, box.ActualWidth, box.ActualHeight)

        Return UIModel.NormalizeBounds(rect)
    End Function


    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' A click while a box is open commits that box before starting the next one.
        If mEditing Then
            ApplyText()
        End If

        mEditing = True
        mX = Math.Floor(e.GetPosition(Me).X)
        mY = Math.Floor(e.GetPosition(Me).Y)

        CreateTextEditor(String.Empty, New Point(mX, mY))

        Me.Children.Add(mText)
        mText.Focus()
    End Sub

    Public Overrides Sub NotifyKeyDown(ByVal e As System.Windows.Input.KeyEventArgs)
        ' Modifiers must equal Control exactly, so Ctrl+Shift+B and similar combinations do not
        ' toggle anything.
        If Keyboard.Modifiers = ModifierKeys.Control And e.Key = Key.B Then
            UIModel.IsBold = Not (UIModel.IsBold)
        ElseIf Keyboard.Modifiers = ModifierKeys.Control And e.Key = Key.I Then
            UIModel.IsItalic = Not (UIModel.IsItalic)
        ElseIf Keyboard.Modifiers = ModifierKeys.Control And e.Key = Key.U Then
            UIModel.IsUnderline = Not (UIModel.IsUnderline)
        ElseIf e.Key = Key.Escape Then
            ApplyText()
        End If
    End Sub

    ''' <summary>
    ''' The open box is committed before the switch, and the switch is always allowed.
    ''' </summary>
    Public Overrides Function NotifyEditorChanging(ByVal nextEditor As EditorBase) As Boolean
        ApplyText()
        Return True
    End Function
#End Region

    Public Sub ApplyText()
        If mText Is Nothing Then Exit Sub

        ' An empty box is removed from Children instead of being rendered.
        If String.IsNullOrEmpty(mText.Text) Then
            Me.Children.Remove(mText)
            Exit Sub
        End If

        mEditing = False


        mText.Style = Me.FindResource("TextBoxControlStyleNoThumb")

        RenderToLayer(mText)
        ' The committed box is gone from the editor, so a later Escape or switch has none to apply.
        mText = Nothing
    End Sub
    Private Sub CreateTextEditor(ByVal text As String, ByVal position As Point)
        mText = New TextBox
        mText.Style = Me.FindResource("TextBoxControlStyle")
        mText.Background = Media.Brushes.Transparent
        mText.SetValue(Canvas.LeftProperty, position.X)
        mText.SetValue(Canvas.TopProperty, position.Y)
        mText.AcceptsReturn = True
        mText.TextWrapping = TextWrapping.Wrap

        mText.Text = text

        ' Every box this editor creates shares these same Binding objects.
        mText.SetBinding(Control.FontFamilyProperty, mFontBinding)
        mText.SetBinding(Control.FontSizeProperty, mFontSizeBinding)
        mText.SetBinding(Control.ForegroundProperty, mStrokeBinding)
        mText.SetBinding(Control.FontWeightProperty, mBoldBinding)
        mText.SetBinding(Control.FontStyleProperty, mItalicBinding)
        mText.SetBinding(TextBox.TextDecorationsProperty, mUnderlineBinding)
    End Sub
    Public Sub PasteText(ByVal pastedText As String)
        ' Any open box is removed here without being committed, and the pasted box is centred on
        ' the layer without flooring or focus.
        If Me.Children.Count > 0 Then
            Me.Children.Clear()
        End If

        mEditing = True
        mX = Me.Layer.Width / 2
        mY = Me.Layer.Height / 2

        CreateTextEditor(pastedText, New Point(mX, mY))

        Me.Children.Add(mText)
    End Sub
    ''' <summary>
    ''' This must run before the first box is bound, because WPF rejects changes to a Binding once
    ''' it is in use; the constructor calls it right after the base constructor.
    ''' </summary>
    Private Sub InitializeBindings()
        mFontBinding.Source = UIModel.Instance

        mFontSizeBinding.Source = UIModel.Instance

        mStrokeBinding.Source = UIModel.Instance
        mStrokeBinding.Converter = mStrokeConverter

        mBoldBinding.Source = UIModel.Instance
        mBoldBinding.Converter = mBoldConverter

        mItalicBinding.Source = UIModel.Instance
        mItalicBinding.Converter = mItalicConverter

        mUnderlineBinding.Source = UIModel.Instance
        mUnderlineBinding.Converter = mUnderlineConverter
    End Sub

    Public Sub New()

        MyBase.New()
        Me.Cursor = CType(Me.FindResource("CursorText"), TextBlock).Cursor
        InitializeBindings()
    End Sub
End Class
