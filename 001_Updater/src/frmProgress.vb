''' <summary>
''' Shows how far the update run has got. While IsUpdating is True the user cannot close it.
''' </summary>
Public Class frmProgress

    ''' <summary>
    ''' Set from the worker thread, so it only holds the flag and touches no control.
    ''' </summary>
    Public Property IsUpdating As Boolean

    Public Sub SetPercent(ByVal Percent As Integer)
        pbProgress.Value = Percent
    End Sub

    Private Sub frmProgress_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If IsUpdating AndAlso e.CloseReason = CloseReason.UserClosing Then e.Cancel = True
    End Sub

End Class
