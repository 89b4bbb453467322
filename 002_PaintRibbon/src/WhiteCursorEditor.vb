' Moves only the selection outline: it builds an AreaSelection from the selection's bounds and
' mask at its origin, touches no layer pixels, and removes it on Escape or when another editor
' takes over.
Imports System.Windows
Imports System.Windows.Controls

Public Class WhiteCursorEditor
    Inherits CursorEditorBase

    Protected Overrides Function OnCreateSelection(ByVal selection As SelectionBase) As FrameworkElement
        ' The mask is passed along unchanged, so the outline keeps the selection's shape.
        Dim sel As AreaSelection = _
            New AreaSelection(selection.X, selection.Y, selection.Width, selection.Height, selection.GetSelectionMask)

        Canvas.SetLeft(sel, selection.X)
        Canvas.SetTop(sel, selection.Y)
        Return sel
    End Function

    Protected Overrides Sub OnHandleEscape()
        Children.Remove(mShape)
        MyBase.OnHandleEscape()
    End Sub

    Public Overrides Sub NotifyEditorChanged(ByVal nextEditor As EditorBase)
        Children.Remove(mShape)
    End Sub

#Region " Constructors "

    Public Sub New()
        Cursor = CType(FindResource("CursorWhite"), TextBlock).Cursor
    End Sub

#End Region

End Class
