Imports System.Windows.Controls

''' <summary>
''' A text box that keeps digits only, at most three, so its text is empty or a whole number.
''' </summary>
Public Class NumericTextBox
    Inherits TextBox

    Public Sub New()
        MaxLength = 3
    End Sub

    ''' <summary>
    ''' Any other character is dropped at once, and TextChanged is raised for the cleaned text only.
    ''' </summary>
    Protected Overrides Sub OnTextChanged(ByVal e As TextChangedEventArgs)
        Dim digits As String = New String(Text.Where(Function(c) c >= "0"c AndAlso c <= "9"c).ToArray())
        If digits = Text Then
            MyBase.OnTextChanged(e)
        Else
            Text = digits
        End If
    End Sub
End Class
