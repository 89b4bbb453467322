' Shared marquee behaviour for the selection tools. A press replaces any earlier marquee with a
' new half-transparent, zero-size shape at the origin. On release, a non-zero size is converted
' through OnCreateSelection into UIModel.CurrentSelector, while a zero size clears the selector.
' Clicking the finished marquee hands the selection to a new BlackCursorEditor, and Escape removes
' both the marquee and the selector.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Shapes
Imports System.Windows.Controls
Imports System.Windows.Media

Public MustInherit Class SelectionEditorBase
    Inherits SimpleShapeEditorBase
    Implements ISelectionEditor

    Protected MustOverride Function OnCreateSelection(ByVal shape As Shape) As SelectionBase

    Protected Sub New()
    End Sub

    Protected Overrides Function OnCanRender() As Boolean
        ' Selections work regardless of layer visibility or stroke mode.
        Return True
    End Function

    Public Sub ClearSelection() Implements ISelectionEditor.ClearSelection
        Children.Clear()
    End Sub

    Private Sub shape_MouseDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        ' If the marquee yields no selection, the previous CurrentSelector stays and is what the
        ' new editor receives.
        Dim selection As SelectionBase = OnCreateSelection(mShape)

        If selection IsNot Nothing Then
            UIModel.CurrentSelector = selection
        End If

        UIModel.CurrentEditor = New BlackCursorEditor
        DirectCast(UIModel.CurrentEditor, BlackCursorEditor).SetSelection(UIModel.CurrentSelector)
    End Sub

    ''' <summary>
    ''' Overridable so subclasses can adjust the press point, for example by clamping it to the
    ''' layer.
    ''' </summary>
    Protected Overridable Sub OnHandleMouseDown(ByVal e As MouseEventArgs)
        mOrigin = e.GetPosition(Me)
    End Sub

    Public Overrides Sub NotifyMouseDown(ByVal e As System.Windows.Input.MouseEventArgs)
        ' Si la forma existe en el lienzo la removemos y la borramos
        If Children.Contains(mShape) Then
            Children.Remove(mShape)
        End If

        ' Le notificamos que el usuario ha presionado el botón izquierdo del ratón sobre él
        mEditing = True

        ' Cambiamos el cursor
        Cursor = CType(FindResource("CursorPaintMouseDown"), TextBlock).Cursor

        OnHandleMouseDown(e)

        ' Subclasses supply the outline, such as a Rectangle or an Ellipse.
        mShape = OnCreateShape()
        mShape.Stroke = New SolidColorBrush(Colors.Black)
        mShape.Fill = New SolidColorBrush(Colors.PowderBlue)
        mShape.Opacity = 0.5

        mShape.SetValue(Canvas.LeftProperty, mOrigin.X)
        mShape.SetValue(Canvas.TopProperty, mOrigin.Y)

        mShape.Width = 0
        mShape.Height = 0

        ' Each new marquee gets its own handler, so clicking on it switches to moving the
        ' selection.
        AddHandler mShape.MouseDown, AddressOf shape_MouseDown

        Children.Add(mShape)
    End Sub

    Public Overrides Sub NotifyMouseUp(ByVal e As System.Windows.Input.MouseEventArgs)
        If mEditing Then
            Cursor = OnCreateCursor()
            HandleMouseUp()
        End If
    End Sub

    Public Overrides Sub NotifyMouseEnter(ByVal e As System.Windows.Input.MouseEventArgs)
        If mEditing And e.LeftButton = Input.MouseButtonState.Released And e.RightButton = Input.MouseButtonState.Released Then
            Cursor = OnCreateCursor()
            HandleMouseUp()
        End If
    End Sub

    Private Sub HandleMouseUp()
        ' Le notificamos que el usuario ha soltado el botón izquierdo del ratón,
        ' dejando de editar el objeto en el lienzo 
        mEditing = False

        ' A zero-size marquee comes from a plain click, which clears the selection.
        If (mShape.Width = 0) Or (mShape.Height = 0) Then
            UIModel.CurrentSelector = Nothing
        Else
            Dim selection As SelectionBase = OnCreateSelection(mShape)

            ' A Nothing result, which the ellipse tool returns when its box lies off the layer,
            ' keeps the previous selector.
            If selection IsNot Nothing Then
                UIModel.CurrentSelector = selection
            End If
        End If
    End Sub

    Public Overrides Sub NotifyKeyDown(ByVal e As System.Windows.Input.KeyEventArgs)
        ' The base handler runs first; only then does Escape remove the marquee.
        MyBase.NotifyKeyDown(e)

        If e.Key = Key.Escape AndAlso Children.Contains(mShape) Then
            Children.Clear()
            UIModel.CurrentSelector = Nothing
        End If
    End Sub

End Class
