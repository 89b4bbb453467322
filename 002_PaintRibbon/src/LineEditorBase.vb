''' <summary>
''' Stroke tools may draw only on a visible layer whose stroke mode is not NoLine.
''' </summary>
Public Class LineEditorBase
    Inherits EditorBase

    Protected Overrides Function OnCanRender() As Boolean
        If Me.Layer.Visible = False Then
            Return False
        End If

        Return UIModel.StrokeMode <> StrokeMode.NoLine
    End Function

End Class
