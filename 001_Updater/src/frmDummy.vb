''' <summary>
''' Hidden, taskbar-free form that gives Main's Application.Run a message loop without a window.
''' </summary>
Public Class frmDummy

    Private Sub frmDummy_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Activate()
        Me.Visible = False
        Me.ShowInTaskbar = False
    End Sub

End Class
