''' <summary>
''' Every pixel of its box is selected.
''' </summary>
Public Class RectangleSelection
    Inherits SelectionBase

    Protected Overrides Function IsSelected(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer) As Boolean
        Return True
    End Function
End Class
